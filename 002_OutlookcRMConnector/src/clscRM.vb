' Connects to the cRM application through late-bound COM automation, either by attaching to a
' running instance or by starting one, and then exposes its project, active view, recordset,
' record and users. Connect stores the application object in Application, and Project is filled
' either from the attached instance or by Project_Load. Nearly every other member reads through
' those two shared fields and returns an empty string, Nothing or False when they are unset or a
' call fails. Errors are mostly recorded in LastError and logged through objLogger rather than
' thrown, so callers must check return values. Quit releases both fields, and Connect calls it
' before every new attach.
Imports System.Runtime.InteropServices

''' <summary>
''' Marked ComVisible so that COM clients can create and call the class as well as .NET code.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class clscRM
#Region "Startmode-Enum"
    ''' <summary>
    ''' Chooses how Connect obtains the application object; Connect also compares Mode against the
    ''' literal 0, so PreferRunningInstance must keep that value.
    ''' </summary>
    Public Enum cRM_STARTMODE
        PreferRunningInstance = 0
        RunningInstanceOnly = 1
        AlwaysNewInstance = 2
    End Enum
#End Region
#Region "Klassenvariablen deklarieren"
    ' Allgemein
    Public LastError As String
    ''' <summary>
    ''' Late-bound application object, set by Connect and released by Quit; members test it against
    ''' Nothing before use.
    ''' </summary>
    Public Application As Object
    ''' <summary>
    ''' Late-bound project object, taken from a running instance in Connect or returned by Login in
    ''' Project_Load; all project, view, record and user members depend on it.
    ''' </summary>
    Public Project As Object
#End Region
#Region "Item Menüleiste"
    ''' <summary>
    ''' Command identifiers for the main menu, each named after its menu path.
    ''' </summary>
    Private Const MainMenu_Project_New = &HE100
    Private Const MainMenu_Project_Open = &HE101
    Private Const MainMenu_Project_Save = &HE103
    Private Const MainMenu_Project_SaveAs = &HE104
    Private Const MainMenu_Project_Close = &HE141
    Private Const MainMenu_Views_New = &H8020
    Private Const MainMenu_Views_Open = &H81A2
    Private Const MainMenu_Views_Properties = &H8021
    Private Const MainMenu_Views_Delete = &H8022
    Private Const MainMenu_Views_InfoCenter = &H816B
    Private Const MainMenu_Views_ApptsAndTasks = &H8143
    Private Const MainMenu_Views_Calls = &H8167
    Private Const MainMenu_MDI_Toolbars__Projekt = &HE800
    Private Const MainMenu_MDI_Toolbars_State = &HE801
    Private Const MainMenu_MDI_Toolbars_Customize = &H817F
    Private Const MainMenu_MDI_Navigation = &HE878
    Private Const MainMenu_MDI_Doublettes = &HE879
    Private Const MainMenu_MDI_MDITabs = &H8139
    Private Const MainMenu_MDI_Overlap = &HE132
    Private Const MainMenu_MDI_Stack = &HE133
    Private Const MainMenu_MDI_AlignSymbols = &HE131
    Private Const MainMenu_MDI_CloseAll = &H817C
    Private Const MainMenu_MDI_Window = &H80A5
    Private Const MainMenu_Configuration_General = &H8093
    Private Const MainMenu_Configuration_Project_Properties = &H8089
    Private Const MainMenu_Configuration_Project_Events = &H80DB
    Private Const MainMenu_Configuration_Project_NavStructure = &H814C
    Private Const MainMenu_Configuration_Project_CompanyData = &H8169
    Private Const MainMenu_Configuration_Sounds = &H8092
    Private Const MainMenu_Configuration_Database_Connection = &H8083
    Private Const MainMenu_Configuration_Database_Model = &H80F8
    Private Const MainMenu_Configuration_Admin_Users = &H8025
    Private Const MainMenu_Configuration_Admin_AutoCounter = &H8081
    Private Const MainMenu_Configuration_ChangePassword = &H80A9
    Private Const MainMenu_Configuration_DMS_LoginInfo = &H8112
    Private Const MainMenu_Help_Themes = &HE142
    Private Const MainMenu_Help_OnlineRegistration = &H80AA
    Private Const MainMenu_Help_OnlineSupport_Knowledgebase = &H80AE
    Private Const MainMenu_Help_OnlineSupport_Newsgroups = &H80AD
    Private Const MainMenu_Help_OnlineSupport_SupportArea = &H80AC
    Private Const MainMenu_Help_OnlineSupport_WebUpdateCheck = &H80AB
    Private Const MainMenu_Help_Aboutbox = &HE140
#End Region
#Region "View Menüleiste"
    ''' <summary>
    ''' Command identifiers for the view menu, each named after its menu path.
    ''' </summary>
    Private Const ViewMenu_Record_New = &H800D
    Private Const ViewMenu_Record_Edit = &H8027
    Private Const ViewMenu_Record_Edit_NewWindow = &H81B2
    Private Const ViewMenu_Record_Save = &H8026
    Private Const ViewMenu_Record_SaveAndClose = &H818B
    Private Const ViewMenu_Record_DiscardChanges = &H817E
    Private Const ViewMenu_Record_Delete = &H8006
    Private Const ViewMenu_Record_DeleteAll = &H8080
    Private Const ViewMenu_Record_Clone = &H8029
    Private Const ViewMenu_Record_Join = &H8172
    Private Const ViewMenu_Record_Navigation_Start = &H8013
    Private Const ViewMenu_Record_Navigation_Next = &H8015
    Private Const ViewMenu_Record_Navigation_Previous = &H8014
    Private Const ViewMenu_Record_Navigation_Last = &H8016
    Private Const ViewMenu_Record_Link_SendTo = &H8060
    Private Const ViewMenu_Record_Link_SaveAs = &H8061
    Private Const ViewMenu_Record_Link_ToClipboard = &H8062
    Private Const ViewMenu_Record_Link_ToFavorites = &H8154
    Private Const ViewMenu_Edit_Undo = &HE12B
    Private Const ViewMenu_Edit_Cut = &HE123
    Private Const ViewMenu_Edit_Copy = &HE122
    Private Const ViewMenu_Edit_Paste = &HE125
    Private Const ViewMenu_Search_Quick = &H80B5
    Private Const ViewMenu_Search_Standard = &H802A
    Private Const ViewMenu_Search_PhoneOrMail = &H8199
    Private Const ViewMenu_Search_PhoneList_ByCurrentRecord = &H8030
    Private Const ViewMenu_Search_PhoneList_ManualTransfer = &H8031
    Private Const ViewMenu_Search_Routeplanning_CurrentRecordAsStart = &H8120
    Private Const ViewMenu_Search_Routeplanning_CurrentRecordAsStopOver = &H8121
    Private Const ViewMenu_Search_Routeplanning_CurrentRecordAsTarget = &H8122
    Private Const ViewMenu_Search_Routeplanning_SelectedRecordsAsWayPoints = &H812D
    Private Const ViewMenu_Search_Routeplanning_DeleteAllWayPoints = &H8124
    Private Const ViewMenu_Search_Routeplanning_Plan = &H8123
    Private Const ViewMenu_Search_Routeplanning_ForCurrentRecord = &H8125
    Private Const ViewMenu_Search_Replace = &H8035
    Private Const ViewMenu_Organisation_Sortings = &H8039
    Private Const ViewMenu_Organisation_Filter_General = &H803D
    Private Const ViewMenu_Organisation_Filter_FullText = &H8040
    Private Const ViewMenu_Organisation_Filter_QBE = &H8048
    Private Const ViewMenu_Organisation_Filter_SQLQuery = &H80DC
    Private Const ViewMenu_Organisation_Filter_Manual_Compose = &H8141
    Private Const ViewMenu_Organisation_Filter_Manual_Activation = &H815A
    Private Const ViewMenu_Organisation_Filter_Manual_IncludeRecord = &H807C
    Private Const ViewMenu_Organisation_Filter_Manual_ExcludeRecord = &H807D
    Private Const ViewMenu_Organisation_Filter_Manual_IncludeAllRecords = &H807E
    Private Const ViewMenu_Organisation_Filter_Manual_ExcludeAllRecords = &H807F
    Private Const ViewMenu_Organisation_Filter_Manual_Load = &H8175
    Private Const ViewMenu_Organisation_Filter_Manual_SaveAs = &H8177
    Private Const ViewMenu_Organisation_Filter_Manual_Reset = &H814A
    Private Const ViewMenu_Organisation_Filter_Doublettes = &H803F
    Private Const ViewMenu_Organisation_Filter_Execute = &H8077
    Private Const ViewMenu_Organisation_Filter_Management = &H8078
    Private Const ViewMenu_Organisation_Filter_ActivateLast = &H8037
    Private Const ViewMenu_Organisation_Filter_Undo = &H8038
    Private Const ViewMenu_Organisation_Filter_Invert = &H8174
    Private Const ViewMenu_Organisation_Filter_ToPhoneManager = &H8082
    Private Const ViewMenu_Organisation_Filter_SaveAsManual = &H819A
    Private Const ViewMenu_Organisation_Import = &H8034
    Private Const ViewMenu_Organisation_Export = &H803E
    Private Const ViewMenu_Organisation_EnrichFromDirectory = &H8076
    Private Const ViewMenu_Organisation_Sync = &H80AF
    Private Const ViewMenu_Organisation_Replace = &H802E
    Private Const ViewMenu_Organisation_RelationalCompletion_General = &H8084
    Private Const ViewMenu_Organisation_RelationalCompletion_ExecTemplate = &H816E
    Private Const ViewMenu_Organisation_RelationalCompletion_ManageTemplates = &H8170
    Private Const ViewMenu_Output_SingleTransfer = &H8033
    Private Const ViewMenu_Output_SingleMail = &H802B
    Private Const ViewMenu_Output_SingleLetter_Direct = &H809D
    Private Const ViewMenu_Output_SingleLetter_Word = &H80B1
    Private Const ViewMenu_Output_SinglePrint_Label = &H8018
    Private Const ViewMenu_Output_SinglePrint_Card = &H8019
    Private Const ViewMenu_Output_SinglePrint_List = &H8098
    Private Const ViewMenu_Output_SerialMail = &H802C
    Private Const ViewMenu_Output_SerialLetter_Direct = &H809B
    Private Const ViewMenu_Output_SerialLetter_Word = &H80A2
    Private Const ViewMenu_Output_SerialPrint_Label = &H801A
    Private Const ViewMenu_Output_SerialPrint_Card = &H801B
    Private Const ViewMenu_Output_SerialPrint_List = &H801C
    Private Const ViewMenu_Output_Statistics = &H808A
    Private Const ViewMenu_Appointment_NewToRecord = &H8041
    Private Const ViewMenu_Appointment_ShowRecordAppts = &H80A3
    Private Const ViewMenu_Appointment_Overview = &H8043
    Private Const ViewMenu_Appointment_NewTaskToRecord = &H8042
    Private Const ViewMenu_Appointment_ShowRecordTasks = &H80A4
    Private Const ViewMenu_Appointment_TaskOverview = &H8044
    Private Const ViewMenu_Appointment_ShowAll = &H8050
    Private Const ViewMenu_View_List = &H800E
    Private Const ViewMenu_View_InputForm = &H800F
    Private Const ViewMenu_View_Web = &H80DD
    Private Const ViewMenu_View_Toolbars_Standard = &HE86C
    Private Const ViewMenu_View_Toolbars_Clipboard = &HE871
    Private Const ViewMenu_View_Toolbars_Navigation = &HE86D
    Private Const ViewMenu_View_Toolbars_Sorting = &HE86E
    Private Const ViewMenu_View_Toolbars_Routeplanning = &HE876
    Private Const ViewMenu_View_Toolbars_ManualFilter = &HE870
    Private Const ViewMenu_View_Toolbars_AlphaFilter = &HE880
    Private Const ViewMenu_View_Toolbars_StateBar = &HE801
    Private Const ViewMenu_View_Toolbars_Customize = &H8180
    Private Const ViewMenu_View_Update = &H8010
    Private Const ViewMenu_Extras_Script_Execute = &H80A6
    Private Const ViewMenu_Extras_Script_Edit = &H80A7
    Private Const ViewMenu_Extras_Script_New = &H80A8
    Private Const ViewMenu_Extras_Script_Encrypt = &H8165
    Private Const ViewMenu_Extras_Workflow_Execute = &H8196
    Private Const ViewMenu_Extras_Workflow_Edit = &H8197
    Private Const ViewMenu_Extras_Workflow_New = &H8198
    Private Const ViewMenuConfiguration_View = &H8184
    Private Const ViewMenuConfiguration_Inputform = &H8011
    Private Const ViewMenuConfiguration_InputForm_Web = &H81B8
    Private Const ViewMenuConfiguration_TransferMask_Select = &H809C
    Private Const ViewMenuConfiguration_TransferMask_Edit = &H805F
    Private Const ViewMenuConfiguration_MailTemplate = &H802D
    Private Const ViewMenuConfiguration_PhoneDirRouteplanning = &H8032
    Private Const ViewMenuConfiguration_Print_Labels = &H8095
    Private Const ViewMenuConfiguration_Print_Cards = &H8096
    Private Const ViewMenuConfiguration_Print_Lists = &H8097
    Private Const ViewMenuConfiguration_Print_DirectLetter = &H8099
#End Region
#Region "Klassen-Initialisierung"
    ''' <summary>
    ''' Starts disconnected, so every property returns its empty result until Connect succeeds.
    ''' LastError is otherwise only ever assigned error text, so it keeps the most recent failure
    ''' until a later one replaces it.
    ''' </summary>
    Public Sub New()
        ' Allgemein
        LastError = String.Empty
        Application = Nothing
        Project = Nothing

    End Sub
#End Region

#Region "0 - cRM Applikation - Verbindung herstellen"
    ''' <summary>
    ''' Returns True when an application object is held afterwards, whether attached or newly
    ''' created. A project may still be missing, so callers may need Project_Load next. ProjectName
    ''' only matters when attaching to a running instance.
    ''' </summary>
    Public Function Connect(Optional ByVal Visible As Boolean = True, Optional ByVal Mode As cRM_STARTMODE = cRM_STARTMODE.PreferRunningInstance, Optional ByVal ProjectName As String = "") As Boolean
        Connect = False
        Dim Created As Boolean = False

        ' Releases any Project and Application from an earlier connection before attaching again,
        ' so repeated Connect calls do not stack references.
        Me.Quit()

        Threading.Thread.Sleep(100)

        ' AlwaysNewInstance never looks for a running instance; a failed CreateObject is logged,
        ' and the result then depends on whether Application is Nothing.
        If Mode = cRM_STARTMODE.AlwaysNewInstance Then
            ' imer neue Instanz öffnen!
            Try
                Application = CreateObject("cRM.Application")
                Created = True
            Catch ex As Exception
                LastError = ex.Message
                objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End Try
        Else
            ' versuchen Laufende Instanz zu referenzieren!
            Try
                ' GetObject with no path attaches to a registered running instance and throws when
                ' none exists, which sends control to the outer Catch.
                Application = GetObject(, "cRM.Application")
                ' aktuelles Projekt abrufen
                Try
                    ' Fails or returns Nothing when the running instance has no open project;
                    ' Project is then Nothing and must be supplied by Project_Load.
                    Project = Application.CurrentProject
                Catch
                    Project = Nothing
                End Try
                ' ggf. noch prüfen, ob das derzeit offene Projekt das gewünschte ist
                If (Not Project Is Nothing) AndAlso ProjectName.Length > 0 Then
                    If UCase(Project.Name) <> ProjectName.ToUpper Then
                        ' falsches Projekt !!!
                        Me.Quit()

                        ' The raised error jumps into the outer Catch below, so a running instance
                        ' with the wrong project leads to creating a new instance when Mode is
                        ' PreferRunningInstance.
                        Err.Raise(vbObjectError + 513)
                    End If
                End If
                
            Catch
                ' laufende Instanz konnte nicht referenziert werden, somit ggf. neue Instanz öffnen!
                Try
                    ' 0 is PreferRunningInstance. With RunningInstanceOnly nothing is created
                    ' here, and a failed attach sets no LastError.
                    If Mode = 0 Then
                        ' wenn die neue Instanz bei Bedarf gestartet werden soll

                        ' neue Instanz öffnen
                        Application = CreateObject("cRM.Application")
                        Created = True
                    End If
                Catch ex As Exception
                    LastError = ex.Message
                    objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try
            End Try
        End If

        ' Visibility is changed only on an instance this call created, so an attached running
        ' instance keeps its own window state.
        If Not Application Is Nothing Then
            Connect = True

            If Created Then
                Application.Visible = Visible
            End If
        End If
    End Function
#End Region
#Region "1- Applikation"
    ''' <summary>
    ''' Formats the numeric Application.Version as major.minor with a three-digit minor part;
    ''' returns empty when not connected.
    ''' </summary>
    Public ReadOnly Property [Version] As String
        Get
            [Version] = String.Empty

            If Not Application Is Nothing Then
                Try
                    ' VB's Mod takes the sign of the dividend, so for a positive version the
                    ' divisor -65536 yields the same low part as 65536.
                    [Version] = (Application.Version Mod -65536).ToString

                    ' Example: a version of 131077 gives the low part 5 and the major part 131077
                    ' \ 65535 = 2, so the result is "2.005". A low part of 1000 or more has four
                    ' digits and produces "???".
                    Select Case [Version].Length
                        Case 1 To 3
                            [Version] = CStr(Application.Version \ 65535) & "." & Right("000" & [Version], 3)

                        Case Else
                            [Version] = "???"
                    End Select
                Catch ex As Exception

                    LastError = ex.Message
                    objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try
            End If
        End Get
    End Property
    ''' <summary>
    ''' Releases the project reference before the application reference, both through DisposeObject.
    ''' It does nothing when no application is held, even if Project is still set.
    ''' </summary>
    Public Sub Quit()
        If Not Application Is Nothing Then
            If Not Me.Project Is Nothing Then
                ' jetzt wird das gewählte cRM-Projekt im Hintergrund geöffnet (ggf. wenn eine Instanz bereits läuft!), daher auch ggf. wieder abmelden (Instanz läuft dann weiter)!
                DisposeObject(Project)
            End If

            ' alle noch gehaltenen Verweise auf cRM-Objekte aufheben
            ' ggf. Applikation stoppen oder nur abmelden
            DisposeObject(Application)
        End If
    End Sub
    ''' <summary>
    ''' Returns the application's AppDir as text. It is empty when not connected, or when the read
    ''' fails, in which case the error is logged.
    ''' </summary>
    Public ReadOnly Property App_Path As String
        Get
            App_Path = String.Empty

            If Not Application Is Nothing Then
                Try
                    ' abrufen
                    App_Path = Application.AppDir.ToString
                Catch ex As Exception

                    LastError = ex.Message
                    objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try
            End If
        End Get
    End Property
#End Region
#Region "2- Projekte"
    ''' <summary>
    ''' Requires a prior Connect. If the file does not exist, it returns False without setting
    ''' LastError. A failed login is logged and clears Project, so later members behave as if no
    ''' project is loaded. By default it logs in as Administrator with an empty password.
    ''' </summary>
    Public Function Project_Load(ByVal ProjectPath As String, Optional ByVal UserName As String = "Administrator", Optional ByVal Password As String = "") As Boolean
        Project_Load = False

        If My.Computer.FileSystem.FileExists(ProjectPath) Then
            Try
                Me.Project = Application.Login(ProjectPath, UserName, Password)

                Project_Load = True
            Catch ex As Exception
                LastError = ex.Message
                objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                Project = Nothing
            End Try
        End If
    End Function
    ''' <summary>
    ''' Cuts FilePath at its last backslash, e.g. "C:\Data\Sales.prj" gives "C:\Data". A path with
    ''' no backslash makes Substring(0, -1) throw, which is logged, and the result is empty.
    ''' </summary>
    Public ReadOnly Property Project_Path As String
        Get
            Project_Path = String.Empty

            If Not Project Is Nothing Then
                Try
                    ' abrufen
                    Project_Path = Project.FilePath.ToString.Substring(0, Project.FilePath.ToString.LastIndexOf("\"))

                Catch ex As Exception
                    LastError = ex.Message
                    objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try
            End If
        End Get
    End Property
    ''' <summary>
    ''' Brings the cRM process to the front whose main window title contains the project name,
    ''' compared case-insensitively. Requires Project to be set: the late-bound Name call runs
    ''' outside any Try, so with no project the exception reaches the caller.
    ''' </summary>
    Public Sub Project_ToFront()
        Me.ForeignForm_OnTop(, , Project.Name.ToString, , "cRM")
    End Sub
    ''' <summary>
    ''' Resolves a process ID when none is given, then activates that process with AppActivate. The
    ''' search uses the window handle first, then the window title, and then the process name alone.
    ''' When nothing matches, ProcessID stays 0 and nothing is activated.
    ''' </summary>
    Private Sub ForeignForm_OnTop(Optional ByVal WindowHandle As Int32 = 0, Optional ByVal ProcessID As Int32 = 0, Optional ByVal WindowTitle As String = "", Optional ByVal Title_ExactMatch As Boolean = False, Optional ByVal AppName As String = "")
        ' wenn keine ProzessID gegeben ist, dann muss diese erst ermittelt werden
        If ProcessID = 0 Then
            Dim intLoop As Integer
            Dim aProzesse() As Process

            ' alle Prozesse abrufen, inkl. Filter auf Anwendungs-Name ?
            If AppName.Length > 0 Then
                aProzesse = System.Diagnostics.Process.GetProcessesByName(AppName)
            Else
                aProzesse = System.Diagnostics.Process.GetProcesses()
            End If

            If aProzesse.Length > 0 Then
                Try
                    With aProzesse
                        ' The first matching process ends the loop, so with several matches the
                        ' order of the returned process list decides which one is used.
                        For intLoop = 0 To .GetUpperBound(0)
                            With aProzesse(intLoop)
                                ' wenn nach einem WindowHandle gesucht wird
                                If WindowHandle <> 0 Then
                                    ' The given value is compared with both the process handle and
                                    ' the main window handle.
                                    If (.Handle = WindowHandle) Or (.MainWindowHandle = WindowHandle) Then
                                        ProcessID = .Id
                                        Exit For
                                    End If
                                Else
                                    ' wenn nach dem Anwendungs-Titel gesucht wird!
                                    If WindowTitle.Length > 0 Then
                                        ' Both sides are upper-cased, so even the exact match
                                        ' ignores case. The other branch is a substring test, e.g.
                                        ' "Sales" matches a title of "cRM - SALES".
                                        If Title_ExactMatch = True Then
                                            If .MainWindowTitle.ToUpper = WindowTitle.ToUpper Then
                                                ProcessID = .Id
                                                Exit For
                                            End If
                                        Else
                                            If InStr(1, .MainWindowTitle.ToUpper, WindowTitle.ToUpper, CompareMethod.Text) > 0 Then
                                                ProcessID = .Id
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        ' nach Anwendungs-Namen anmelden, da kein WindowHandle und Title gegeben sind
                                        If AppName.Length > 0 Then
                                            ProcessID = .Id
                                            Exit For
                                        End If
                                    End If
                                End If
                            End With
                        Next
                    End With
                Finally
                    aProzesse = Nothing
                End Try
            End If
        End If

        ' die Anwendung per ProzessID in den Vordergrund bringen
        If ProcessID > 0 Then AppActivate(ProcessID)

    End Sub
#End Region
#Region "3- Userprofil"
    ''' <summary>
    ''' Returns the login name of the project's current user; empty when no project is loaded or the
    ''' read fails.
    ''' </summary>
    Public ReadOnly Property Current_UserName As String
        Get
            Current_UserName = String.Empty

            If Not Project Is Nothing Then
                Try
                    ' abrufen
                    Current_UserName = Project.CurrentUser

                Catch ex As Exception
                    LastError = ex.Message
                    objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try
            End If
        End Get
    End Property
#End Region
#Region "4- Sichten"
    ''' <summary>
    ''' This and the following object properties catch errors silently, without LastError or
    ''' logging. Nothing can therefore mean no project, no active view, or a failed call.
    ''' </summary>
    Public ReadOnly Property Current_View As Object
        Get
            Current_View = Nothing

            If Not Project Is Nothing Then
                Try
                    ' abrufen
                    Current_View = Project.ActiveViews.ActiveView
                Catch
                End Try
            End If
        End Get
    End Property
#End Region
#Region "5- Rubriken"
    ''' <summary>
    ''' Returns the active view's CurrentInputform(2); the argument 2 is passed as given.
    ''' </summary>
    Public ReadOnly Property Current_InputForm As Object
        Get
            Current_InputForm = Nothing

            If Not Project Is Nothing Then
                Try
                    ' abrufen
                    Current_InputForm = Project.ActiveViews.ActiveView.CurrentInputform(2)
                Catch
                End Try
            End If
        End Get
    End Property
#End Region
#Region "6- Datensatzquellen"
    ''' <summary>
    ''' The mail functions fall back to this recordset when no recordset is passed to them.
    ''' </summary>
    Public ReadOnly Property Current_Recordset As Object
        Get
            Current_Recordset = Nothing

            If Not Project Is Nothing Then
                Try
                    ' abrufen
                    Current_Recordset = Project.ActiveViews.ActiveView.CurrentRecordset
                Catch
                End Try
            End If
        End Get
    End Property
#End Region
#Region "7- Datensätze"
    ''' <summary>
    ''' Walks the whole chain again on every read, so two reads can return different records if the
    ''' active view or position changes in between.
    ''' </summary>
    Public ReadOnly Property Current_Record As Object
        Get
            Current_Record = Nothing

            If Not Project Is Nothing Then
                Try
                    ' abrufen
                    Current_Record = Project.ActiveViews.ActiveView.CurrentRecordset.CurrentRecord
                Catch
                End Try
            End If
        End Get
    End Property
#End Region
#Region "8- Benutzergruppen"
    ''' <summary>
    ''' A login name that is empty or only whitespace, e.g. "  ", is replaced by the project's
    ''' current user. Returns the GroupNames of the user found by that name; empty on failure, which
    ''' is logged.
    ''' </summary>
    Public ReadOnly Property User_GroupNames(Optional ByVal LoginName As String = "") As String
        Get
            User_GroupNames = String.Empty

            If Not Project Is Nothing Then
                If Len(Trim(LoginName)) = 0 Then
                    LoginName = Project.CurrentUser
                End If

                Try
                    ' Benutzergruppen des gewünschten Benutzers anhand des Login-Namens abrufen
                    User_GroupNames = Project.Users.ItemByName(LoginName).GroupNames
                Catch ex As Exception
                    LastError = ex.Message
                    objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try
            End If
        End Get
    End Property
    ''' <summary>
    ''' Uses the same name lookup as User_GroupNames but returns the user object itself, or Nothing
    ''' on failure.
    ''' </summary>
    Public ReadOnly Property User_GetObject(Optional ByVal LoginName As String = "") As Object
        Get
            User_GetObject = Nothing

            If Not Project Is Nothing Then
                If Len(Trim(LoginName)) = 0 Then
                    LoginName = Project.CurrentUser
                End If

                Try
                    ' Benutzer anhand des Login-Namens abrufen
                    User_GetObject = Project.Users.ItemByName(LoginName)
                Catch ex As Exception
                    LastError = ex.Message
                    objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End Try
            End If
        End Get
    End Property
#End Region
#Region "Mail-Funtkionen"
    ''' <summary>
    ''' Sends a mail through the recordset's SendMailDirect, either for the current record only or
    ''' for every record in turn. Returns False on any exception, including a recordset that is
    ''' still Nothing, because the late-bound calls then throw.
    ''' </summary>
    Public Function Mail_SendDirect(ByVal Receiver As String, _
                                    ByVal Subject As String, _
                                    ByVal Body As String, _
                                    Optional ByVal AttachmentPath As String = "", _
                                    Optional ByVal Recordset As Object = Nothing, _
                                    Optional ByVal SingleMail As Boolean = True) As Boolean

        Mail_SendDirect = False

        Try
            ' With no recordset given, the active view's recordset is used.
            If Recordset Is Nothing Then Recordset = Me.Current_Recordset
            With Recordset
                ' Single mode sends once for the current position without moving the recordset.
                If SingleMail Then
                    Mail_SendDirect = .SendMailDirect(Receiver, Subject, Body, AttachmentPath)
                Else
                    ' flag ob langes versenden abgebrochen wurde ...
                    Dim FlagFailed As Boolean = False

                    ' Bulk mode sends once per record, from MoveFirst through MoveNext, and keeps
                    ' going after a failed send. An empty recordset, where MoveFirst returns
                    ' False, yields True because nothing failed.
                    If .MoveFirst Then
                        Do
                            If Not .SendMailDirect(Receiver, Subject, Body, AttachmentPath) Then
                                FlagFailed = True
                            End If
                        Loop While (.MoveNext)
                    End If

                    ' Example: with three records where the second send fails, all three sends are
                    ' attempted and the result is False.
                    Mail_SendDirect = Not (FlagFailed)
                End If
            End With
        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())

        End Try
    End Function
    ''' <summary>
    ''' Same structure as Mail_SendDirect, but uses SendMAPIMail. AttachmentPaths is passed as one
    ''' string, and ShowDialog is passed on every send in bulk mode.
    ''' </summary>
    Public Function Mail_SendByMAPI(ByVal Receiver As String, _
                                    ByVal Subject As String, _
                                    ByVal Body As String, _
                                    Optional ByVal AttachmentPaths As String = "", _
                                    Optional ByVal ShowDialog As Boolean = True, _
                                    Optional ByVal Recordset As Object = Nothing, _
                                    Optional ByVal SingleMail As Boolean = True) As Boolean

        Mail_SendByMAPI = False

        Try
            If Recordset Is Nothing Then Recordset = Me.Current_Recordset
            With Recordset
                If SingleMail Then
                    Mail_SendByMAPI = .SendMAPIMail(Receiver, Subject, Body, AttachmentPaths, ShowDialog)
                Else
                    ' flag ob langes versenden abgebrochen wurde ...
                    Dim FlagFailed As Boolean = False

                    If .MoveFirst Then
                        Do
                            If Not .SendMAPIMail(Receiver, Subject, Body, AttachmentPaths, ShowDialog) Then
                                FlagFailed = True
                            End If
                        Loop While (.MoveNext)
                    End If

                    Mail_SendByMAPI = Not (FlagFailed)
                End If
            End With
        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())

        End Try
    End Function
    ''' <summary>
    ''' Sends from a mail template file. ShowDialog chooses between SendSingleMailDialog and
    ''' SendSingleMail, and in bulk mode that choice applies to each record.
    ''' </summary>
    Public Function Mail_SendByMTP(ByVal TemplatePath As String, Optional ByVal ShowDialog As Boolean = True, Optional ByVal Recordset As Object = Nothing, Optional ByVal SingleMail As Boolean = True) As Boolean
        Mail_SendByMTP = False

        Try
            If Recordset Is Nothing Then Recordset = Me.Current_Recordset
            With Recordset
                If SingleMail Then
                    If ShowDialog Then
                        Mail_SendByMTP = .SendSingleMailDialog(TemplatePath)
                    Else
                        Mail_SendByMTP = .SendSingleMail(TemplatePath)
                    End If
                Else
                    ' flag ob langes versenden abgebrochen wurde ...
                    Dim FlagFailed As Boolean = False

                    ' Uses the same loop rules as the other mail functions: every record is tried,
                    ' and any single failure makes the result False.
                    If .MoveFirst Then
                        Do
                            If ShowDialog Then
                                If Not .SendSingleMailDialog(TemplatePath) Then
                                    FlagFailed = True
                                End If
                            Else
                                If Not .SendSingleMail(TemplatePath) Then
                                    FlagFailed = True
                                End If
                            End If
                        Loop While (.MoveNext)
                    End If

                    Mail_SendByMTP = Not (FlagFailed)
                End If
            End With
        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())

        End Try
    End Function
#End Region
#Region "Telefon-Funktionen"
    ''' <summary>
    ''' Checks its conditions in order: a phone manager is configured, then a current record is
    ''' loaded, then the number is not blank. The first two failures show a system-modal message; a
    ''' blank number just returns False. If Application is Nothing, the phonemanager access throws
    ''' and is logged. True means only that the DialNumber call on the current record returned
    ''' without an exception.
    ''' </summary>
    Public Function Phone_Dial(ByVal PhoneNumber As String) As Boolean
        Phone_Dial = False

        Try
            If Application.phonemanager Is Nothing Then
                MsgBox("Bitte zuerst den phone manager unter Konfiguration > Allgemein einrichten!", vbInformation Or vbSystemModal, "Telefonwahl nicht möglich")
            ElseIf Me.Current_Record Is Nothing Then
                MsgBox("Bitte zuerst den Datensatz in die Anzeige laden, desser Rufnummer gewählt werden soll!", vbInformation Or vbSystemModal, "Telefonwahl nicht möglich")
            ElseIf (PhoneNumber.Trim.Length > 0) Then
                ' eine gültige Rufnummer zum wählen wurde angegeben
                Me.Current_Record.DialNumber(PhoneNumber)

                Phone_Dial = True
            End If
        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())

        End Try
    End Function
    ''' <summary>
    ''' Uses the same preconditions as Phone_Dial, then asks the user for the text and sends it
    ''' through the phone manager. Returns False when no text is entered.
    ''' </summary>
    Public Function SMS_Send(ByVal MobileNumber As String) As Boolean
        SMS_Send = False

        Try
            If Application.phonemanager Is Nothing Then
                MsgBox("Bitte zuerst den phone manager unter Konfiguration > Allgemein einrichten!", vbInformation Or vbSystemModal, "SMS-Versand nicht möglich")
            ElseIf Me.Current_Record Is Nothing Then
                MsgBox("Bitte zuerst den Datensatz in die Anzeige laden, desser Rufnummer gewählt werden soll!", vbInformation Or vbSystemModal, "Telefonwahl nicht möglich")
            ElseIf (MobileNumber.Trim.Length > 0) Then
                ' InputBox returns an empty string on Cancel as well as on an empty entry, so both
                ' cases end without sending.
                Dim strTEXT As String = InputBox("Bitte geben Sie den gewünschten SMS Text ein (max. 160 Zeichen):", "SMS-Versand", "").Trim

                ' The text is cut to 160 characters and trimmed again, e.g. a 200-character entry
                ' sends its first 160 characters without trailing spaces.
                If (strTEXT.Length > 0) Then
                    ' Text wurde eingegeben! ---> SMS versenden!
                    Application.phonemanager.SendSMS(MobileNumber, Left(strTEXT, 160).Trim)

                    SMS_Send = True
                End If
            End If
        Catch ex As Exception
            LastError = ex.Message
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString())

        End Try

    End Function
#End Region
#Region "-> UTILS ...."
    ''' <summary>
    ''' Probes the object by calling Lock: VB runtime error 438, "object doesn't support this
    ''' property or method", marks it as an input form. Any other outcome returns False. A Nothing
    ''' argument also returns False and logs a message.
    ''' </summary>
    Public Function IsInputForm(ByVal cRMObject As Object) As Boolean
        IsInputForm = False

        If (Not cRMObject Is Nothing) Then
            ' With On Error Resume Next, errors from Lock and Unlock are not thrown; Err keeps
            ' Lock's error number for the checks below.
            On Error Resume Next

            ' wenn es sich um ein InputForm-Objekt handelt und ein Lock prüfen, kommt immer 438 MethodNotFound (Objekte der Rubrik haben kein Lock(), außerhalb dieses Objektes gesperrte Rubriken (sofern solche Listenobjekte existieren) können hiermit aber auch überprüft werden!
            cRMObject.Lock()
            ' Only error 438 counts as an input form; a successful Lock or any other error means a
            ' lockable object.
            If Err.Number = 438 Then
                IsInputForm = True
            Else
                If Err.Number <> 0 Then
                    LastError = Err.Description
                    objLogger.Write(LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.Error)
                End If

                ' Releases the lock taken by the probe, so the check leaves the object unlocked;
                ' it also runs when Lock raised a different error.
                cRMObject.Unlock()
            End If

            ' Restores normal error handling after the probe.
            On Error GoTo 0
        Else
            LastError = "Das zu prüfende Objekt ist Nothing"
            objLogger.Write(LastError, UNI_Logger.Log.UNILOG_MSGLEVEL.Error)
        End If
    End Function

#End Region
End Class
