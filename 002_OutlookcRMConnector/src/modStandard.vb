Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Reflection
Imports UNI_Logger.Log
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Text.Encoding
Imports System.Threading
Imports UNI_Logger

Friend Module modStandard

#Region "Globale Variablen deklarieren"

    Private strUser As String = String.Empty
    Friend strLogPath As String = String.Empty
    Private strLogFilePath As String = String.Empty
    ''' <summary>
    ''' Fallback name returned by App_User when Windows yields no user name.
    ''' </summary>
    Friend strUserSubst As String = String.Empty

    Public objLogger As New Log
#End Region

#Region "Enumerationen"
    ''' <summary>
    ''' LNK and URL shortcuts are created through WScript.Shell with a .lnk or .url extension.
    ''' APPREF is written directly as a .appref-ms text file.
    ''' </summary>
    Friend Enum SHORTCUT_TYPE

        LNK
        URL
        APPREF

    End Enum

#End Region

#Region "Standard-Funktionen und -Prozeduren"

    ''' <summary>
    ''' Empty or whitespace-only input is returned unchanged. Otherwise exactly one trailing
    ''' backslash is ensured, so "C:\x" becomes "C:\x\" and "C:\x\" stays as it is.
    ''' </summary>
    Friend Function AddSlash(ByVal Path As String) As String

        If Path.Trim.Length > 0 Then
            If Not Path.EndsWith("\") Then
                Path = Path & "\"
            End If
        End If

        Return Path

    End Function

    ''' <summary>
    ''' Releases a COM reference and always clears the caller's variable through ByRef. The
    ''' exception message is compared with two localized texts: a match for "001074" falls back to a
    ''' late-bound Dispose, a match for "001180" is ignored, and any other error is logged.
    ''' </summary>
    Friend Sub DisposeObject(ByRef ObjectToDispose As Object)

        Try
            ReleaseComObject(ObjectToDispose)
        Catch ex As SystemException
            If ex.Message.Contains(GetCultureString("001074")) Then
                ' Solution to "An outstanding reference to a COM+ object is holding it in its context."
                Try
                    ObjectToDispose.Dispose()
                Catch
                End Try
            ElseIf Not ex.Message.Contains(GetCultureString("001180")) Then
                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        Finally
            ObjectToDispose = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Run this last. The helpers in this module write to objLogger without checking it for
    ''' Nothing.
    ''' </summary>
    Friend Sub App_Dispose()
        ' Logger freigeben
        If Not objLogger Is Nothing Then
            objLogger.Dispose()
            objLogger = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Uses the assembly title when one is set. Otherwise it falls back to the assembly name
    ''' without its extension.
    ''' </summary>
    Friend Function App_Title() As String
        If My.Application.Info.Title <> "" Then
            Return My.Application.Info.Title
        Else
            Return Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
    End Function

    ''' <summary>
    ''' The name is cached in strUser after the first successful lookup. Only an empty result is
    ''' looked up again on the next call.
    ''' </summary>
    Public ReadOnly Property App_User() As String
        Get
            Dim xPos As Integer = -1

            ' Wenn Username noch nicht ermittelt wurde, feststellen
            If strUser.Length = 0 Then
                With My.User
                    ' Wenn noch nicht geschehen, Username des aktuell angemeldeten Users feststellen
                    If .Name.Length = 0 Then
                        .InitializeWithWindowsUser()
                    End If
                End With

                ' Username zwischenspeichern
                strUser = My.User.Name

                ' Führenden Domainnamen ggfs. entfernen
                xPos = strUser.LastIndexOf("\")

                If xPos >= 0 Then
                    ' Strips a leading domain, so "DOMAIN\jdoe" becomes "jdoe".
                    strUser = strUser.Substring(xPos + 1)
                End If

                ' Wenn kein Username feststellbar, Substitut nehmen
                If strUser.Length = 0 Then
                    strUser = strUserSubst
                End If
            End If

            ' Ergebnis "verkaufen" ;)
            Return strUser
        End Get
    End Property

    ''' <summary>
    ''' Treats DBNull like Nothing, so values read from a database can be defaulted in one call.
    ''' </summary>
    Friend Function IsNullOrNothing(ByVal Item As Object, ByVal DefaultValue As Object) As Object

        If Item Is Nothing OrElse Item Is DBNull.Value Then
            Return DefaultValue
        Else
            Return Item
        End If

    End Function

    Friend Function EmptyGuid(ByVal ID As Guid) As Boolean

        ' True only for Guid.Empty, whose string form is all zeros.
        Return CBool(ID.ToString = "00000000-0000-0000-0000-000000000000")

    End Function

    Friend Function Check_MailAddress(ByVal MailAddress As String) As Boolean

        Return System.Text.RegularExpressions.Regex.IsMatch(MailAddress, "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,}|[0-9]{1,3})(\]?)$")

    End Function

    ''' <summary>
    ''' Returns True only after the link file has been written. Missing arguments or a folder that
    ''' cannot be created are logged and yield False.
    ''' </summary>
    Friend Function CreateLinkFile(ByVal TargetFolder As String, ByVal LinkName As String, ByVal LinkType As SHORTCUT_TYPE, ByVal LinkCommand As String, Optional ByVal CmdArguments As String = "", Optional ByVal ShowMode As Integer = 0, Optional ByVal Description As String = "", Optional ByVal IconSource As String = "", Optional ByVal HotKey As String = "") As Boolean

        Dim shell As Object = Nothing,
            shortlink As Object = Nothing,
            blnResult As Boolean = False

        If TargetFolder.Length > 0 And LinkName.Length > 0 Then
            ' Verzeichnis anlegen, falls nicht vorhanden
            If EnsureDirectory(TargetFolder) Then
                ' Verknüpfung (je nach Typ) erstellen
                If LinkType = SHORTCUT_TYPE.APPREF Then
                    ' Appref-Verknüpfung als Textdatei schreiben
                    My.Computer.FileSystem.WriteAllText(AddSlash(TargetFolder) & LinkName & ".appref-ms", LinkCommand, False)
                    blnResult = True
                Else
                    Try
                        ' Verknüpfung via WScript-Objekt erstellen
                        shell = CreateObject("WScript.Shell")
                        ' The file extension is chosen by the link type: ".url" for URL and ".lnk"
                        ' for everything else reaching this branch.
                        shortlink = shell.CreateShortcut(AddSlash(TargetFolder) & LinkName & IIf(LinkType = SHORTCUT_TYPE.URL, ".url", ".lnk"))

                        With shortlink
                            .TargetPath = LinkCommand
                            .Arguments = CmdArguments
                            ' Optional properties are set only when they differ from their
                            ' defaults. A ShowMode of 0 leaves the window style as the shortcut
                            ' already has it.
                            If ShowMode <> 0 Then .WindowStyle = ShowMode
                            If IconSource.Length > 0 Then .IconLocation = IconSource
                            If HotKey.Length > 0 Then .Hotkey = HotKey
                            If Description.Length > 0 Then .Description = Description

                            .Save()
                        End With

                        blnResult = True
                    Catch ex As Exception
                        objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString())
                    Finally
                        ' The Finally block releases both COM objects even when CreateShortcut or
                        ' Save fails. DisposeObject tolerates the Nothing they start as.
                        DisposeObject(shortlink)
                        DisposeObject(shell)
                    End Try
                End If
            Else
                objLogger.Write("Ziel-Verzeichnis '" & TargetFolder & "' konnte nicht erstellt werden.", UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        Else
            objLogger.Write("Ungültige Parameterübergabe für 'TargetFolder' und/oder 'LinkName'", UNILOG_MSGLEVEL.UNILOG_ERROR, MethodBase.GetCurrentMethod.DeclaringType.Name, MethodBase.GetCurrentMethod.Name, Thread.CurrentThread.ManagedThreadId.ToString())
        End If

        Return blnResult

    End Function

    Friend Function Crypting_GetINIKey() As String

        Return CType(New Byte(31) {}, Byte()).ToString

    End Function

    ''' <summary>
    ''' True if the folder already exists or could be created. Any exception during creation yields
    ''' False.
    ''' </summary>
    Friend Function EnsureDirectory(ByVal Path As String) As Boolean

        Dim blnResult As Boolean = True

        If Not My.Computer.FileSystem.DirectoryExists(Path) Then
            Try
                My.Computer.FileSystem.CreateDirectory(Path)
            Catch
                blnResult = False
            End Try
        End If

        Return blnResult

    End Function

    ''' <summary>
    ''' Reads the whole file purely to prove it can be opened and read; the text is discarded. A
    ''' missing file or a read error gives False.
    ''' </summary>
    Friend Function FileAccessible(ByVal FilePath As String) As Boolean

        ' Rückgabewert initialisieren
        Dim blnResult As Boolean = False
        Dim strResult As String = String.Empty

        Try
            With My.Computer.FileSystem
                ' Nur lesen, wenn die Datei auch existiert
                If .FileExists(FilePath) Then
                    ' Dateiinhalt lesend öffnen
                    strResult = .ReadAllText(FilePath)

                    ' Erfolgsstatus setzen
                    blnResult = True
                End If
            End With
        Catch
            blnResult = False
        Finally
        End Try

        Return blnResult

    End Function

    ''' <summary>
    ''' Worked example: "C:\data\CON.lnk" keeps its drive colon, yields the file name "CON.lnk" at
    ''' offset 8, and the reserved base name "CON" turns the path into "C:\data\File_CON.lnk".
    ''' </summary>
    Friend Function Normalize_Path(ByVal FilePath As String, Optional ByVal ReplaceChar As String = "_") As String

        Dim intLoop As Integer = 0,
            intOffs As Integer,
            blnColon As Boolean = False,
            strIllegal As String = "<>/|?*" & Chr(34) ' + Chr(34) = "
        Dim strFname As String = String.Empty

        ' Weitere unzulässige Zeichen für Dateinamen (ASCII-Steuerzeichen) hinzufügen
        For intLoop = 0 To 31
            strIllegal = strIllegal & Chr(intLoop)
        Next
        ' Unter Mono ist "/" der Verzeichnistrenner
        strIllegal = strIllegal.Replace(IO.Path.DirectorySeparatorChar, "")

        ' The long-path prefix is removed first. Otherwise its "?" would be replaced like any
        ' other illegal character; it is added back at the end when needed.
        If Mid(FilePath, 1, 4) = "\\?\" Then
            FilePath = Mid(FilePath, 5)
        End If

        ' Im gesamten Pfad unzulässige Zeichen tauschen
        For intLoop = 0 To strIllegal.Length - 1
            FilePath = FilePath.Replace(strIllegal.Substring(intLoop, 1), ReplaceChar)
        Next

        ' Verzeichnis und Dateiname getrennt behandeln, da
        ' Doppelpunkt im Dateinamen nicht zulässig ist.
        '
        ' Falls der zweite Buchstabe des Pfads ein ":" ist
        ' (bspw. "C:") wird dieser nachher wieder eingesetzt
        If Mid(FilePath, 2, 1) = ":" Then
            ' The drive colon is masked so that the Replace below turns only the other colons into
            ' ReplaceChar, then it is restored.
            Mid(FilePath, 2, 1) = "_"
            blnColon = True
        End If

        ' Doppelpunkt wenn nötig wieder herstellen
        ' (siehe oben)
        FilePath = Replace(FilePath, ":", ReplaceChar)

        If blnColon Then Mid(FilePath, 2, 1) = ":"

        ' Dateinamen extrahieren
        strFname = My.Computer.FileSystem.GetName(FilePath)

        If strFname.Length > 0 Then
            ' Offset bestimmen
            intOffs = FilePath.Length - strFname.Length

            ' Dateinamen OHNE Extension isolieren (zur
            ' Untersuchung dieses WERTS NACHSTEHEND)...
            intLoop = strFname.LastIndexOf(".")

            ' Only names with an extension and a non-empty base are checked. A bare "CON" or
            ' ".lnk" passes unchanged.
            If intLoop > 0 Then
                strFname = strFname.Substring(0, intLoop)

                ' Zur Windows-Namenskonvention:
                ' Bestimmte Namen sind nicht als Dateiname zulässig,
                ' daher muss nun sichergestellt werden, dass
                ' eine Verknüpfung nicht in unzulässiger Weise so
                ' genannt wird (also  bspw. "CON.lnk").
                ' Hierzu wird im Falle eines unzulässigen Wertes dieser
                ' mit "File_" ergänzt...
                Select Case strFname.ToUpper
                    Case "CON", "PRN", "AUX", "NUL", "COM1", "COM2", _
                         "COM3", "COM4", "COM5", "COM6", "COM7", "COM8", _
                         "COM9", "LPT1", "LPT2", "LPT3", "LPT4", "LPT5", _
                         "LPT6", "LPT7", "LPT8", "LPT9"

                        If intOffs > 0 Then
                            FilePath = FilePath.Substring(0, intOffs) & "File_" & Mid(FilePath, intOffs + 1)
                        Else
                            ' With no folder part, every occurrence of the base name in the path
                            ' is prefixed.
                            FilePath = Replace(FilePath, strFname, "File_" & strFname)
                        End If
                End Select
            End If
        End If

        ' Pfad schlussendlich normalisieren und ggfs.
        ' entsprechend der Kenntnmis im Umgang mit dem Windows-
        ' Dateisystem auf ein längeres Namensformat erweitern
        If FilePath.Length >= 260 Then FilePath = "\\?\" & FilePath

        Return FilePath
    End Function

    ''' <summary>
    ''' Keeps digits only, dropping spaces, signs and brackets. "+49 (0)30-123" becomes "49030123".
    ''' </summary>
    Friend Function Normalize_PhoneNumber(ByVal PhoneNumber As String) As String

        Dim intCount As Integer,
            strFound As String = String.Empty

        For intCount = 1 To PhoneNumber.Length
            Dim strBuffer As String = Mid(PhoneNumber, intCount, 1)

            If InStr("0123456789", strBuffer, CompareMethod.Text) > 0 Then
                strFound = strFound & strBuffer
            End If
        Next

        Return strFound.Trim

    End Function

    Friend Function Normalize_URL(ByVal URL As String) As String

        Dim strBuffer As String

        ' Prüfen, ob "http://" vorhanden ist... wenn nicht,
        ' Schablone hinzufügen, was vorne fehlt - "www." ggfs.
        ' einfügen...
        strBuffer = URL.ToLower()

        If Not strBuffer.StartsWith("http://") AndAlso Not strBuffer.StartsWith("https://") Then
            If Not strBuffer.StartsWith("www.") Then
                strBuffer = "http://www." & URL
            Else
                strBuffer = "http://" & URL
            End If
        End If

        Return strBuffer.Trim().ToLower()

    End Function

    ''' <summary>
    ''' Keeps the trailing backslash, so "C:\a\b.txt" gives "C:\a\". A path without a backslash is
    ''' returned whole.
    ''' </summary>
    Friend Function PathFromFilePath(ByVal FilePath As String) As String

        Dim intFlag As Integer = FilePath.LastIndexOf("\"),
            strResult As String

        If intFlag >= 0 Then
            strResult = FilePath.Substring(0, intFlag + 1)
        Else
            strResult = FilePath
        End If

        Return strResult

    End Function

    ''' <summary>
    ''' "C:\a\b.txt" gives "b.txt". A path ending in a backslash gives "".
    ''' </summary>
    Friend Function FileNameFromFilePath(ByVal FilePath As String) As String

        Dim intFlag As Integer = FilePath.LastIndexOf("\"),
            strResult As String

        If intFlag >= 0 Then
            strResult = FilePath.Substring(intFlag + 1)
        Else
            strResult = FilePath
        End If

        Return strResult

    End Function

    ''' <summary>
    ''' Cuts the text to at most MaxLength characters. A negative MaxLength makes Substring throw an
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Friend Function String_RestrictLength(ByVal Data As String, ByVal MaxLength As Integer) As String

        If Data.Length > MaxLength Then
            Data = Data.Substring(0, MaxLength)
        End If

        Return Data

    End Function

#End Region

End Module
