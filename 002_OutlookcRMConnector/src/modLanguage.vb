Option Strict On
Option Explicit On

Imports System.Reflection
Imports System.Threading

Imports System.Collections.Generic
Imports System.Resources
Imports System.Globalization

Friend Module modLanguage

    ''' <summary>
    ''' SetCulture raises this only when the culture string actually differs from the active one, so
    ''' handlers can reload their texts without checking.
    ''' </summary>
    Public Event LanguageChanged()

    ''' <summary>
    ''' Pairs a culture key such as "de-DE" with its native display name. ToString returns the name,
    ''' so a list or combo box bound to these entries shows the readable text.
    ''' </summary>
    Public Class CultureEntry

        Public Key As String = String.Empty
        Public Name As String = String.Empty

        Public Sub New(ByVal CultureKey As String, ByVal CultureName As String)
            Key = CultureKey
            Name = CultureName
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Private strCurrentLanguage As String = String.Empty
    Private strResourcesPath As String = App_CommonPath(AppDataPath.Languages)
    Private objCultureInfo As CultureInfo = Nothing
    ''' <summary>
    ''' A file-based manager with base name "lng" looks in the languages folder for files named
    ''' lng.&lt;culture&gt;.resources.
    ''' </summary>
    Private objResMan As ResourceManager = ResourceManager.CreateFileBasedResourceManager("lng", strResourcesPath, Nothing)

    Public ReadOnly Property SystemLanguage() As String
        Get
            Return System.Globalization.CultureInfo.CurrentUICulture.Name
        End Get
    End Property

    Public ReadOnly Property ActiveLanguage() As String
        Get
            Return strCurrentLanguage
        End Get
    End Property

    Public Sub SetCulture(ByVal strCulture As String)
        ' The language string is stored before the CultureInfo is built. An unknown culture name
        ' therefore throws from the constructor, and the new name is already recorded.
        If strCulture <> strCurrentLanguage Then

            ' Aktuell gesetzte Sprache speichern
            strCurrentLanguage = strCulture

            ' CultureInfo neu setzen
            objCultureInfo = New CultureInfo(strCulture)

            ' LanguageChanged-Event auslösen
            RaiseEvent LanguageChanged()
        End If
    End Sub

    ''' <summary>
    ''' Returns "" for an empty ID or when no language has been set yet. If objResMan is Nothing,
    ''' the variable is never assigned and Nothing is returned.
    ''' </summary>
    Public Function GetCultureString(ByVal ID As String) As String
        Dim strCultureString As String

        If ID.Length > 0 Then
            If strCurrentLanguage.Length > 0 Then
                If Not objResMan Is Nothing Then
                    Try
                        ' Mittels aktueller Sprache die benötigte Zeichenfolge lesen und das "@vbLf" gegen vbLf tauschen
                        Thread.CurrentThread.CurrentCulture = objCultureInfo
                        ' The current thread's cultures are switched on every call so that the
                        ' ResourceManager resolves the active language. The switch stays in effect
                        ' after the call returns.
                        Thread.CurrentThread.CurrentUICulture = objCultureInfo

                        Dim strReadString As String = objResMan.GetString(ID)
                        ' A missing ID makes GetString return Nothing, so Replace throws. The
                        ' Catch then logs the error and yields "".
                        strCultureString = strReadString.Replace("@vbLf", vbLf)
                    Catch ex As Exception
                        objLogger.Write(ex, "Failed to read culture string with ID = " & ID & ".", Thread.CurrentThread.ManagedThreadId.ToString())
                        strCultureString = ""
                    End Try
                End If
            Else
                strCultureString = ""
            End If
        Else
            strCultureString = ""
        End If

        Return strCultureString

    End Function

    ''' <summary>
    ''' Lists one entry per resource file whose name carries a known culture. The list is empty when
    ''' the folder is missing or empty.
    ''' </summary>
    Public Function GetAvailableLanguages() As List(Of CultureEntry)
        Dim colFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim aryLangs() As String
        Dim lstCulture As New List(Of CultureEntry)
        Dim CultureTo As String
        Dim CultureName As String

        With My.Computer.FileSystem
            If .DirectoryExists(strResourcesPath) Then
                colFiles = .GetFiles(strResourcesPath)

                If colFiles.Count > 0 Then
                    For Each File As String In colFiles
                        aryLangs = File.Split(CChar("."))

                        If aryLangs.GetUpperBound(0) > 0 Then
                            Try
                                ' The second-to-last dot segment of the full path is taken as the
                                ' culture. For "...\lng.de-DE.resources" this is "de-DE", which
                                ' shows as "Deutsch (Deutschland)". Segments that are not a known
                                ' culture throw and are skipped by the empty Catch.
                                CultureTo = aryLangs(aryLangs.GetUpperBound(0) - 1)
                                CultureName = CultureInfo.GetCultureInfo(CultureTo).NativeName
                                lstCulture.Add(New CultureEntry(CultureTo, CultureName))
                            Catch
                            End Try
                        End If
                    Next
                End If
            End If
        End With

        Return lstCulture

    End Function

End Module
