' Reads the application's per-user settings from HKEY_CURRENT_USER (display flags, last server,
' project and user, working folders, server and project history), writes the recent project list
' and a project's last open views, reads project files for summary data, and runs background
' watcher threads. The registry getters open the key again on each call and turn any failure,
' including a missing key, into False, an empty string or a placeholder. WatchProjectInstances
' stores each watcher and its thread in two collections under one shared key. StopWatching uses
' that key, or the position, to abort the thread and drop both entries, and Dispose stops all that
' remain. LastError holds the message of the latest exception caught by the members that record
' one.
Option Explicit On

Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.IO
Imports System.Configuration.Install
Imports System.ComponentModel

Public Class clscRM_Environment

    ''' <summary>
    ''' Set only by ProjectHistory_Add, ProjectQuickInfo and ProjectInfo and never cleared here, so
    ''' it can still hold a message from an earlier call.
    ''' </summary>
    Public LastError As String

#Region "Start-/Environment"
    Public ReadOnly Property ResidesInTray As Boolean
        Get
            Try
                ' OpenSubKey returns Nothing when the Settings key is absent, so the GetValue call
                ' throws and the catch gives False; an absent value reaches CBool as Nothing,
                ' which also converts to False.
                Return CBool(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("ShowTrayIcon"))
            Catch
                Return False
            End Try

        End Get
    End Property
    Public ReadOnly Property HidesWhenMinimized As Boolean
        Get
            Try
                Return CBool(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("HideWhenMinimized"))
            Catch
                Return False
            End Try
        End Get
    End Property
    Public ReadOnly Property LastSQLServer() As String
        Get
            Try
                ' A missing Settings key ends in the catch and returns an empty string, but a
                ' missing DBServer value passes Nothing through CStr, so callers can get Nothing
                ' rather than an empty string.
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("DBServer"))
            Catch
                Return ""
            End Try
        End Get
    End Property
    Public ReadOnly Property SQLServerHistory() As String
        Get
            Dim sRet As String = String.Empty
            Dim sServer As String
            Dim iCount As Integer = 0
            Try
                Dim objKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings\UIDlgDAConnect\History")
                ' Reads DBServer0, DBServer1 and so on in order and stops at the first missing or
                ' empty value, so a gap hides every later entry. Each server is prefixed with "|",
                ' so DBServer0 = "A" and DBServer1 = "B" with no DBServer2 give "|A|B"; a missing
                ' History key ends in the catch and gives an empty string.
                Do
                    sServer = CStr(objKey.GetValue("DBServer" & iCount.ToString))
                    If sServer Is Nothing Then sServer = ""
                    If sServer.Length > 0 Then
                        sRet = sRet & "|" & sServer
                        iCount += 1
                    End If
                Loop While sServer.Length <> 0
            Catch
                sRet = ""
            End Try

            Return sRet
        End Get
    End Property

    Public ReadOnly Property LastProject() As String
        Get
            Try
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("LastProject"))
            Catch
                Return CStr("")
            End Try

        End Get
    End Property

    Public ReadOnly Property ProjectHistory() As String()
        Get
            Dim bEnty As Boolean
            Dim sFile As String
            ' Stays Nothing when the key exists but holds no non-empty entries, so callers then
            ' get Nothing rather than an array.
            Dim sList() As String = Nothing
            Dim objKey As RegistryKey
            Dim iEntyIndex As Int32 = 0
            Dim iListIndex As Int32 = 0
            Try
                objKey = Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Recent File List")
                ' Always checks File0 to File9 and goes past File9 only while entries keep being
                ' found; empty or missing slots are skipped, so the array is compact. Example:
                ' only File0 = "a" and File2 = "b" gives {"a", "b"} after checking File0 to File9.
                Do
                    bEnty = False
                    sFile = ""
                    sFile = CStr(objKey.GetValue("File" & iEntyIndex.ToString))
                    If Not sFile Is Nothing AndAlso sFile.Length > 0 Then
                        If iListIndex = 0 Then
                            ReDim sList(iListIndex)
                        Else
                            ReDim Preserve sList(iListIndex)
                        End If

                        sList(iListIndex) = sFile
                        bEnty = True
                        iListIndex += 1
                    End If
                    iEntyIndex += 1
                Loop Until (Not bEnty And iEntyIndex > 9)
            Catch
                ' A missing Recent File List key lands here and yields a one-element array holding
                ' a German "no projects found" text instead of a path.
                ReDim sList(0)
                sList(0) = "(keine Projekte gefunden)"
            End Try

            Return sList
        End Get
    End Property
    Public Function ProjectHistory_Add(ByVal ProjectPath As String) As Boolean
        Dim bRet As Boolean = False
        Dim bNeighbour As Boolean
        Dim sItem As String
        Dim iIndex As Integer = 0
        Dim iIndexFree As Integer = -1
        ' CreateSubKey opens the key for writing and creates it when missing, so the first add
        ' also works on a fresh profile.
        Dim objKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\combit\combit Relationship Manager\Recent File List")

        ' Checks at least File0 to File99 and goes on past that while slots stay filled;
        ' iIndexFree keeps the first empty slot, and a case-insensitive match with ProjectPath
        ' sets it to -2 and stops the scan so nothing is written. Example: File0 = "a", File1
        ' missing, File2 = "b" puts ProjectPath into File1; with File0 to File99 all filled it
        ' goes to the first empty slot after them.
        Do
            bNeighbour = False
            sItem = CStr(objKey.GetValue("File" & iIndex.ToString))
            If sItem Is Nothing Then sItem = ""
            If sItem.Length > 0 Then
                If sItem.ToUpper = ProjectPath.ToUpper Then
                    iIndexFree = -2
                    Exit Do
                End If

                bNeighbour = True
            Else
                If iIndexFree = -1 Then iIndexFree = iIndex
            End If

            iIndex += 1
        Loop Until (Not bNeighbour And iIndex > 99)


        If iIndexFree > -1 Then

            ' A failed write stores the message in LastError and hands the exception to
            ' objLogger.Write along with the current managed thread id.
            Try
                objKey.SetValue("File" & iIndexFree.ToString, ProjectPath)

            Catch eX As Exception
                LastError = eX.Message
                objLogger.Write(eX, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            End Try


        End If

        Return bRet
    End Function

    Public Function LastViews_Reset(ByVal ProjectName As String, Optional ByVal NextActiveViews As String = "") As Boolean
        Dim bRet As Boolean = False

        Try
            ' Opens the project's Properties key for writing; for an unknown project OpenSubKey
            ' returns Nothing, the next call throws and the method returns False without writing
            ' anything.
            Dim objKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Projects\" & ProjectName & "\Properties", True)

            ' Cleared first so that an empty NextActiveViews leaves no earlier view list behind.
            objKey.SetValue("LastOpenViews", "")

            ' NextActiveViews is ";"-separated and needs at least one ";", because LastActiveView
            ' takes the text before the first one: "A;B;" stores "A", tab, "B", tab as
            ' LastOpenViews and "A" as LastActiveView. Without any ";" Substring gets a length of
            ' -1 and throws, the catch swallows it, and False comes back with LastOpenViews
            ' already rewritten.
            If NextActiveViews.Length > 0 Then
                objKey.SetValue("LastOpenViews", NextActiveViews.Replace(";", Microsoft.VisualBasic.vbTab))
                objKey.SetValue("LastActiveView", NextActiveViews.Substring(0, NextActiveViews.IndexOf(";")))
            End If

            objKey = Nothing
            bRet = True

        Catch
        Finally

        End Try

        Return bRet
    End Function

    Public ReadOnly Property LastUser() As String
        Get
            Try
                ' LastUser and the folder properties below share one pattern: each opens the
                ' Settings key afresh and returns an empty string when the key is missing.
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("User"))
            Catch
                Return ""
            End Try

        End Get
    End Property

    Public ReadOnly Property DocumentDir() As String
        Get
            Try
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("DocumentDir"))
            Catch
                Return ""
            End Try

        End Get
    End Property

    Public ReadOnly Property PictureDir() As String
        Get
            Try
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("PictureDir"))
            Catch
                Return ""
            End Try

        End Get
    End Property

    Public ReadOnly Property PrintDir() As String
        Get
            Try
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("PrintDir"))
            Catch
                Return ""
            End Try

        End Get
    End Property

    Public ReadOnly Property ScriptDir() As String
        Get
            Try
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("ScriptDir"))
            Catch
                Return ""
            End Try
        End Get
    End Property

    Public ReadOnly Property XferDir() As String
        Get
            Try
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("XferDir"))
            Catch
                Return ""
            End Try
        End Get
    End Property

    Public ReadOnly Property ZIPDataDir() As String
        Get
            Try
                ' Reads the value named ZIPData, not ZIPDataDir.
                Return CStr(Registry.CurrentUser.OpenSubKey("Software\combit\combit Relationship Manager\Settings").GetValue("ZIPData"))
            Catch
                Return ""
            End Try
        End Get
    End Property
#End Region


#Region "Objects Read from Configurationfiles"
    ''' <summary>
    ''' Scans the project file as plain text and builds no DOM, so it finds only items written
    ''' exactly as &lt;item name="X"&gt;. A missing file, empty content or any exception returns the
    ''' object with its empty defaults for every field not yet filled.
    ''' </summary>
    Public Function ProjectQuickInfo(ByVal ProjectPath As String) As clscRM_QuickInfo
        Dim objRet As New clscRM_QuickInfo
        Dim sContent As String = String.Empty
        Dim sToken As String = String.Empty

        If My.Computer.FileSystem.FileExists(ProjectPath) Then
            Try
                sContent = My.Computer.FileSystem.ReadAllText(ProjectPath)
                If sContent.Length > 0 Then
                    ' Each pass sets sToken to one of four item names and searches for its opening
                    ' tag. It then cuts the text up to the next </item>. The first three values go
                    ' to ID, DBName and Name, and the fourth goes through the path resolution
                    ' below.
                    For iIndex As Integer = 1 To 4

                        Select Case iIndex
                            Case 1
                                sToken = "ID"
                            Case 2
                                sToken = "DBName"
                            Case 3
                                sToken = "Name"
                            Case 4
                                sToken = "UrlInfoCenter"
                        End Select

                        Dim iPos As Integer = sContent.IndexOf("<item name=" & Chr(34) & sToken & Chr(34) & ">", 0)
                        ' The > 0 test also treats a match at offset 0 as not found.
                        If iPos > 0 Then
                            ' 14 is the length of <item name=" plus the closing ">, so adding the
                            ' name length skips the whole opening tag: for "ID" the tag is 16
                            ' characters and sToken starts at the value. The rest runs to the end
                            ' of the file, so the next IndexOf finds this item's own </item>.
                            sToken = sContent.Substring(iPos + 14 + sToken.Length)
                            iPos = sToken.IndexOf("</item>", 0)
                            If iPos > 0 Then
                                Select Case iIndex
                                    Case 1
                                        objRet.ID = sToken.Substring(0, iPos)

                                        Continue For
                                    Case 2
                                        objRet.DBName = sToken.Substring(0, iPos)

                                        Continue For
                                    Case 3
                                        objRet.Name = sToken.Substring(0, iPos)

                                        Continue For
                                    Case 4
                                        'UrlInfoCenter
                                    Case Else
                                        Continue For
                                End Select

                                'Problem: im Config-files wird der Pfad nur via Formula oder Relativ angegeben
                                'Also holen wir ihn oder modifizieren ihn
                                sToken = sToken.Substring(0, iPos) _
                                                .Replace("«", "").Replace("»", "").Replace("&quot;", "")

                                ' Both prefixes resolve to the folder that contains the project
                                ' file. "cRM.Project.Path" has 16 characters and
                                ' "cRM.Application.Path" has 20. For example, ProjectPath
                                ' "C:\P\x.crm" with «cRM.Project.Path» + &quot;\info\a.htm&quot;
                                ' gives "C:\P\info\a.htm".
                                If sToken.StartsWith("cRM.Project.Path") Then
                                    sToken = ProjectPath.Substring(0, ProjectPath.LastIndexOf("\")) & sToken.Substring(16).Replace("+", "").Trim.Replace(Chr(34), "")
                                ElseIf sToken.StartsWith("cRM.Application.Path") Then
                                    sToken = ProjectPath.Substring(0, ProjectPath.LastIndexOf("\")) & sToken.Substring(20).Replace("+", "").Trim.Replace(Chr(34), "")
                                End If

                                ' A value with neither prefix is stored as it is, minus the
                                ' removed marker characters.
                                objRet.UrlInfoCenter = sToken
                            End If
                        End If
                    Next
                End If

            Catch eX As Exception
                LastError = eX.Message
                objLogger.Write(eX, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If

        Return objRet
    End Function
    Public Function ProjectInfo( _
    ByVal ProjectPath As String) _
    As clscRM_cRMFile
        ' Stays Nothing when the file is absent or the constructor throws; otherwise any reader
        ' error is also copied into this class's LastError.
        Dim objRet As clscRM_cRMFile = Nothing

        If My.Computer.FileSystem.FileExists(ProjectPath) Then
            Try
                objRet = New clscRM_cRMFile(ProjectPath)

                If Not objRet Is Nothing Then
                    If objRet.LastError.Length > 0 Then
                        LastError = objRet.LastError
                    End If
                End If

            Catch eX As Exception
                LastError = eX.Message
                objLogger.Write(eX, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If

        Return objRet
    End Function
#End Region

#Region "Watcher"
    ''' <summary>
    ''' Incremented for each new watcher and never decremented here, so keys are not reused after
    ''' StopWatching.
    ''' </summary>
    Public WatchDogCount As Int32 = 0
    ''' <summary>
    ''' Both collections hold one entry per running watcher under the same "WatchDog_n" key, the
    ''' watcher object here and its thread in the other; StopWatching removes from both so they stay
    ''' aligned by key and by position.
    ''' </summary>
    Private ProjectWatchDogs As New Collection
    Private ProjectWatchDogThreads As New Collection

    Public Function WatchProjectInstances( _
    ByVal ProjectName As String, _
    ByVal CallbackProcedure As cRM_WatchDogEvent, _
    Optional ByVal Interval As Integer = 500) As String

        ' ProjectName becomes a fixed title text, " - ", the project name and " (", and that
        ' string is what the ProjectWatchDog receives.
        ProjectName = "combit Relationship Manager - " & ProjectName & " ("
        WatchDogCount += 1
        Dim sKey As String = "WatchDog_" & WatchDogCount.ToString
        Dim objWD As New ProjectWatchDog(ProjectName, sKey, Interval, CallbackProcedure)
        Dim objTH As New System.Threading.Thread(AddressOf objWD.Watch)

        ' Runs objWD.Watch in a single-threaded apartment on a background thread, so a watcher
        ' that is never stopped does not keep the process alive at exit.
        objTH.SetApartmentState(System.Threading.ApartmentState.STA)
        objTH.IsBackground = True
        objTH.Start()

        ProjectWatchDogs.Add(objWD, sKey)
        ProjectWatchDogThreads.Add(objTH, sKey)

        objTH = Nothing
        objWD = Nothing

        ' This key is the one StopWatching(Key) expects.
        Return sKey
    End Function

    Public Sub StopWatching(ByVal Key As String)

        ' A key that is not in the collection makes the Collection lookup throw rather than return
        ' Nothing.
        Dim objTH As System.Threading.Thread = ProjectWatchDogThreads(Key)
        If Not objTH Is Nothing Then
            ' Repeats Abort with a one-second Join until the state shows Aborted, Stopped or
            ' Unstarted, so the call blocks until the thread has ended; the flags are tested
            ' bitwise because ThreadState can combine values such as Background.
            Do While Not ((objTH.ThreadState And Threading.ThreadState.Aborted) <> 0 OrElse (objTH.ThreadState And Threading.ThreadState.Stopped) <> 0 OrElse (objTH.ThreadState And Threading.ThreadState.Unstarted) <> 0)
                objTH.Priority = System.Threading.ThreadPriority.Normal
                objTH.Abort()
                objTH.Join(1000)
            Loop

            ProjectWatchDogThreads.Remove(Key)
            ProjectWatchDogs.Remove(Key)
        End If

    End Sub

    ''' <summary>
    ''' Index is the 1-based position in the VB Collection; removing an entry shifts all later
    ''' watchers down by one.
    ''' </summary>
    Public Sub StopWatching(ByVal Index As Integer)
        Dim objTH As System.Threading.Thread = ProjectWatchDogThreads(Index)
        If Not objTH Is Nothing Then
            Do While Not ((objTH.ThreadState And Threading.ThreadState.Aborted) <> 0 OrElse (objTH.ThreadState And Threading.ThreadState.Stopped) <> 0 OrElse (objTH.ThreadState And Threading.ThreadState.Unstarted) <> 0)
                objTH.Priority = System.Threading.ThreadPriority.Normal
                objTH.Abort()
                objTH.Join(1000)
            Loop

            ProjectWatchDogThreads.Remove(Index)
            ProjectWatchDogs.Remove(Index)
        End If
    End Sub

    Public Sub Dispose()

        ' Counts down from the last position so each removal leaves the lower positions still to
        ' be visited unchanged.
        For i As Integer = ProjectWatchDogs.Count To 1 Step -1
            StopWatching(i)
        Next

    End Sub
#End Region

End Class

#Region "Einfache Objekte"
''' <summary>
''' Fields start as empty strings, so any item ProjectQuickInfo does not find reads as empty rather
''' than Nothing.
''' </summary>
Public Class clscRM_QuickInfo
    Public ID As String = String.Empty
    Public DBName As String = String.Empty
    Public Name As String = String.Empty
    Public UrlInfoCenter As String = String.Empty
End Class
#End Region
