Imports System.Resources
Imports System.Text
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Module modConnector

#Region "Public Declarations"
    Public Delegate Sub AllowedModes_Event()
    ''' <summary>
    ''' Holds the one callback that objConnector_AllowedModesChanged forwards to; a plain assignment
    ''' replaces any earlier callback, and while it is Nothing the event is dropped.
    ''' </summary>
    Public AllowedModes_EventAddress As AllowedModes_Event
    Public NoModeSaving As Boolean = False

    Public Const olPublicFoldersAllPublicFolders As Integer = 18

    ' Message levels of clsSyncAppts
    Public Const MSGLEVEL_INFO As UNI_Logger.Log.UNILOG_MSGLEVEL = UNI_Logger.Log.UNILOG_MSGLEVEL.Info
    ''' <summary>
    ''' MSGLEVEL_MINOR and MSGLEVEL_DETAILED both map to the Detail level, so log output cannot tell
    ''' these two levels apart.
    ''' </summary>
    Public Const MSGLEVEL_MINOR As UNI_Logger.Log.UNILOG_MSGLEVEL = UNI_Logger.Log.UNILOG_MSGLEVEL.Detail
    Public Const MSGLEVEL_MAJOR As UNI_Logger.Log.UNILOG_MSGLEVEL = UNI_Logger.Log.UNILOG_MSGLEVEL.Warning
    Public Const MSGLEVEL_DETAILED As UNI_Logger.Log.UNILOG_MSGLEVEL = UNI_Logger.Log.UNILOG_MSGLEVEL.Detail

    Public Enum DbObjectState
        Missing = -2
        Skip = -1
        Unknown = 0
        Found = 1
    End Enum

    Public Enum CategoryType
        Mail = 1
        Appointment = 2
        Task = 3
        Contact = 4
    End Enum

    ''' <summary>
    ''' Both = 3 equals Company Or Person (1 Or 2), so the values can also be tested as bit flags.
    ''' </summary>
    Public Enum CategoryTarget
        Company = 1
        Person = 2
        Both = 3
    End Enum

    ''' <summary>
    ''' PersonWithCompany = 3 equals PersonOnly Or CompanyOnly (1 Or 2), so the values can be
    ''' combined and tested bitwise, as with CategoryTarget.
    ''' </summary>
    Public Enum ContactEntryType
        None = 0
        PersonOnly = 1
        CompanyOnly = 2
        PersonWithCompany = 3
    End Enum

    Public Enum DBWATCHER_ENDMODE
        Immediately = 0
        WriteUntilTimeout = 1
    End Enum

    Public Enum EntryDirection
        Unknown = 0
        Internal = 1
        InBound = 2
        OutBound = 3
    End Enum

    Public Enum EntryRecognition
        NoSync = 0
        ManualOnly = 1
        All = 2
        ByCategory = 3
        ByAbo = 4
        ByDistribution = 5
    End Enum

    Public Enum EntrySyncMode
        ManualOnly = 1
        Request = 2
        Automatic = 3
    End Enum

    Public Enum OL_CompanyMode
        OLCM_Default = 0
        OLCM_NameChanged = 1
        OLCM_AssignmentChanged = 2
    End Enum

    Public Enum RecipientsMode
        FirstRecipientOnly = 1
        AllRecipients = 2
    End Enum

    Public Enum SyncDirection
        ToDatabase = 1
        ToOutlook = 2
    End Enum

    ''' <summary>
    ''' Returned by MyInputBox; InputValue stays empty unless DialogResult is OK, so an empty answer
    ''' and a cancelled dialog can only be told apart by DialogResult.
    ''' </summary>
    Public Structure InputResponse
        Public InputValue As String
        Public DialogResult As DialogResult
    End Structure

    Public Enum EventDataType
        Unspecified = 0
        Mail = 1
        Contact = 2
        Appointment = 3
        Task = 4
        Distribution = 5
    End Enum

    Public Enum EventActionType
        Undefined = 0       'The action type is not yet known
        EntryAdded = 1      'A new contact (person or company) has been added
        EntryEdited = 2     'A contact has been edited
        EntryDeleted = 3    'A contact has been deleted
        UserRequest = 4     'User want's to remove the contact from the list of contacts that have an entry in his/her Outlook folders
        BasicSync = 5       'The itemis selected for basic synchronization. If an entry has to be added Or Then Outlook, this has To be done
        AboDeleted = 6      'The abo, that triggered synchronization has been deleted
        DistributionDeleted = 7      'The distribution has been deleted
    End Enum

    ' Settings.Db_RightsFunction: 2 keeps only the rows the rights function returns, 3 leaves them out
    Public Enum enumRightsFunction
        disabled = 0
        function_active = 1
        RightsFunction = 2
        InListOperator = 3
    End Enum

#End Region

#Region "Public Variables"
    ''' <summary>
    ''' Central connector used by nearly every helper here for settings, database access, the
    ''' Outlook namespace and the current user name. Because it is declared WithEvents, assigning a
    ''' new instance moves the AllowedModesChanged handler to that instance.
    ''' </summary>
    Public WithEvents objConnector As clsConnector = Nothing
    Public intLinkIndices() As Integer = {-1, -1, -1, -1, -1, -1, -1, -1, -1, -1}
    Public objFormsManager As clsFormsManager
    Public objOLAddinModule As AddinModule = Nothing
    Public objFormMailAssignment As ADXOlForm_MailAssignment = Nothing
    Public objEventBuffer As clsEventBuffer = Nothing
    Public objCDO As clsMAPI = Nothing
    Public OptPageCurrFolder_Name As String = String.Empty
    Public OptPageCurrFolder_Path As String = String.Empty
    Public OptPageCurrFolder_StoreID As String = String.Empty
    Public OptPageCurrFolder_EntryID As String = String.Empty

    ''' <summary>
    ''' Read once from the current culture when the module is first used, e.g. ";" or ","; the
    ''' attendee and category parsing below splits and joins lists with it, so a later culture
    ''' change is not picked up.
    ''' </summary>
    Public strListSep As String = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator

    Public strLastSelectionIDs As String = String.Empty
    Public strLastFolderID As String = String.Empty

#End Region

#Region "Methods"
    Public Function App_Version() As String
        Dim assemblyInfo As String = String.Empty
        Dim ver As Version = My.Application.Info.Version
        assemblyInfo = ver.Major.ToString & "." & ver.Minor.ToString & "." & ver.Build.ToString & "." & ver.Revision.ToString
        ver = Nothing
        Return assemblyInfo
    End Function

    ''' <summary>
    ''' Shows the add-in's own message dialog modally and returns its DialogResult; the form is
    ''' registered with objFormsManager first, so that manager must already exist.
    ''' </summary>
    Public Function MyMsgBox(Optional ByVal Prompt As String = "",
                                     Optional ByVal Flags As MsgBoxStyle = MsgBoxStyle.OkOnly,
                                     Optional ByVal Title As String = "") As DialogResult
        Dim result As DialogResult = Windows.Forms.DialogResult.None
        Dim formMsgBox As New frmMsgBox

        objFormsManager.AddForm(formMsgBox)
        formMsgBox.ShowMessage(Prompt, Flags, Title)
        ' The DialogResult property is set automatically
        Try
            ' If ShowDialog throws, the error is logged and the caller receives DialogResult.None
            ' instead of an exception.
            result = formMsgBox.ShowDialog
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
        ' The dialog is closed in every case, also after a logged failure, so no hidden form stays
        ' registered in an open state.
        formMsgBox.Close()

        Return result

    End Function

    ''' <summary>
    ''' Shows the add-in's input dialog with an optional default text and multi-line mode and
    ''' returns the button pressed together with the typed text.
    ''' </summary>
    Public Function MyInputBox(Optional ByVal Prompt As String = "",
                               Optional ByVal Title As String = "",
                               Optional ByVal [Default] As String = "",
                               Optional MultiLine As Boolean = False) As InputResponse
        Dim Response As InputResponse
        Dim formInput As New frmInput

        Response.DialogResult = Windows.Forms.DialogResult.None
        Response.InputValue = ""

        objFormsManager.AddForm(formInput)
        formInput.ShowRequest(Prompt, Title, [Default], MultiLine)
        Try
            Response.DialogResult = formInput.ShowDialog
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        ' The typed text is copied only on OK; Cancel, closing the window or a logged failure all
        ' leave InputValue as "".
        If Response.DialogResult = Windows.Forms.DialogResult.OK Then
            Response.InputValue = formInput.InputValue
        End If
        formInput.Close()

        Return Response

    End Function

    ''' <summary>
    ''' Formats 1.1 with the current culture's default settings; a comma in the result, as in "1,1",
    ''' means the culture writes decimal commas.
    ''' </summary>
    Public Function UseDecimalComma() As Boolean
        Return 1.1.ToString("0.0").Contains(",")
    End Function

    ''' <summary>
    ''' Base and Log resolve below the per-user application data folder, the other values below the
    ''' machine-wide common application data folder; see App_CommonPath.
    ''' </summary>
    Public Enum AppDataPath
        Base
        Log
        Languages
        Styles
        Documentation
    End Enum

    ''' <summary>
    ''' Builds the base folder for the requested type, appends two fixed subfolder names and, for
    ''' Languages, Styles or Docs, one more level, then creates the folder if needed. Base and Log
    ''' share the same folder.
    ''' </summary>
    Public ReadOnly Property App_CommonPath(ByVal PathType As AppDataPath) As String
        Get
            Dim strPath As String

            Select Case PathType
                Case AppDataPath.Base, AppDataPath.Log
                    strPath = GetBasePath("User")
                Case Else
                    strPath = GetBasePath("Common")
            End Select

            strPath = IO.Path.Combine(strPath, "WELROTRA")
            strPath = IO.Path.Combine(strPath, "Outlook_cRMConnector")

            Select Case PathType
                Case AppDataPath.Languages
                    strPath = IO.Path.Combine(strPath, "Resources")
                Case AppDataPath.Styles
                    strPath = IO.Path.Combine(strPath, "Styles")
                Case AppDataPath.Documentation
                    strPath = IO.Path.Combine(strPath, "Docs")
            End Select

            ' When EnsureDirectory reports failure, the whole result is replaced by the user's
            ' Documents folder, so files for any type then land directly there without the
            ' subfolders.
            If Not EnsureDirectory(strPath) Then
                strPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            End If

            Return strPath

        End Get
    End Property

    Private Function GetBasePath(ByVal PathType As String) As String
        Dim strPath As String = String.Empty

        ' Only "Common" and "User" are recognised; any other text leaves strPath empty and falls
        ' through to the Documents fallback below.
        Select Case PathType
            Case "Common"
                Try
                    strPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                Catch
                    strPath = ""
                End Try
            Case "User"
                Try
                    strPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                Catch
                    strPath = ""
                End Try
        End Select

        ' An empty or failed lookup falls back to the Documents (Personal) folder, so
        ' App_CommonPath always has a base to append its subfolders to.
        If strPath.Trim.Length = 0 Then
            strPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End If

        Return strPath

    End Function

    ''' <summary>
    ''' Lets pending window messages run during long work; if DoEvents throws, the thread sleeps 100
    ''' ms instead so calling loops still yield time.
    ''' </summary>
    Public Sub App_DoEvents()
        Try
            Application.DoEvents()
        Catch
            System.Threading.Thread.Sleep(100)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the full display path of an Outlook folder by walking up its Parent chain; Nothing
    ''' gives "", a found folder gives a path starting with two backslashes.
    ''' </summary>
    Public Function GetFolderPath(ByVal MAPIFolder As Outlook.MAPIFolder) As String
        Dim FolderPath As String = String.Empty

        If MAPIFolder IsNot Nothing Then
            While True
                Try
                    ' Each pass prepends the current name, so walking from Inbox up through its
                    ' store folder Mailbox yields \Mailbox\Inbox before the final prefix.
                    FolderPath = "\" & MAPIFolder.Name & FolderPath
                    ' The walk ends at the first parent that is not a folder, which for a store's
                    ' top folder is the Outlook namespace.
                    If TypeOf MAPIFolder.Parent Is Outlook.MAPIFolder Then
                        MAPIFolder = CType(MAPIFolder.Parent, Outlook.MAPIFolder)
                    Else
                        Exit While
                    End If
                Catch ex As Exception
                    ' Any COM failure during the walk discards the partial path; with the prefix
                    ' added below, the result is then a single backslash.
                    FolderPath = ""
                    Exit While
                End Try
            End While
            ' One more backslash is prefixed, so a found folder gives \\Mailbox\Inbox;
            ' GetFolderFromPath strips all leading backslashes, so the two functions round-trip.
            FolderPath = "\" & FolderPath
        End If

        Return FolderPath
    End Function

    ''' <summary>
    ''' A folder counts as synced only if the settings know it by ID or path and its IncludeFolder
    ''' value is numerically nonzero; Val turns "" or non-numeric text into 0, which means not
    ''' synced. Both arguments empty returns False without touching the settings.
    ''' </summary>
    Public Function IsFolderSynced(ByVal FolderID As String, ByVal FolderPath As String) As Boolean
        Dim blnSynced As Boolean = False
        Dim objFolderSettings As clsFolderSettings
        Dim blnFolderExists As Boolean

        If FolderID.Length > 0 OrElse FolderPath.Trim.Length > 0 Then
            blnFolderExists = objConnector.Settings.OLFolderExists(FolderID, FolderPath)
            If blnFolderExists Then
                objFolderSettings = New clsFolderSettings(FolderID)
                blnSynced = Not (Val(objFolderSettings("IncludeFolder")) = 0)
            End If
        End If

        Return blnSynced
    End Function

    ''' <summary>
    ''' Removes braces and single quotes, then looks for an 8-4-4-4-12 run of letters and digits
    ''' anywhere in the string. The pattern is not anchored and not limited to hex digits, so a
    ''' quoted, braced GUID passes while hyphen-free Outlook EntryIDs do not.
    ''' </summary>
    Public Function IsGUIDFormat(ByVal ID As String) As Boolean
        ID = ID.Replace("{", "")
        ID = ID.Replace("}", "")
        ID = ID.Replace("'", "")

        Dim oRE As New System.Text.RegularExpressions.Regex("[A-Za-z0-9]{8}-[A-Za-z0-9]{4}-[A-Za-z0-9]{4}-[A-Za-z0-9]{4}-[A-Za-z0-9]{12}")
        Return oRE.Match(ID).Success
    End Function

    ''' <summary>
    ''' Finds an Outlook item either by its Outlook EntryID or, for GUID-shaped IDs, by the cRMSID
    ''' user property, limited to configured folders, and checks that its type fits ItemType. When
    ''' FolderID is empty, the folder where the item was found is written back through FolderID.
    ''' </summary>
    Public Function GetFolderItem(ByVal EntryID As String, ByRef FolderID As String, ByVal ItemType As String, Optional ByVal AllowDistribution As Boolean = False) As Object
        Dim OLItem As Object = Nothing
        Dim blnDistOK As Boolean
        Dim OLFolder As Outlook.MAPIFolder
        Dim OLItems As Outlook.Items
        Dim blnFound As Boolean
        Dim Index As Long
        Dim strFilter As String
        Dim strTypeName As String
        Dim dicOL_Folders As Dictionary(Of String, String)

        ' GUID-shaped IDs are never passed to GetItemFromID; other IDs are tried there first, and
        ' a failure is ignored so the folder search below can still run.
        If Not IsGUIDFormat(EntryID) Then
            Try
                OLItem = objConnector.objOL_NS.GetItemFromID(EntryID)
            Catch
            End Try
        End If

        If OLItem Is Nothing Then
            If FolderID.Length > 0 Then
                blnDistOK = True
                If Not AllowDistribution Then
                    ' Unless AllowDistribution is set, a folder bound to a distribution, i.e. with
                    ' a non-empty Distribution setting, is left out of the search.
                    blnDistOK = (New clsFolderSettings(FolderID))("Distribution").Trim.Length = 0
                End If
                If blnDistOK Then
                    OLFolder = Nothing
                    OLItems = Nothing
                    Try
                        OLFolder = GetFolderObject(FolderID)
                        If OLFolder IsNot Nothing Then
                            If Not IsGUIDFormat(EntryID) Then
                                blnFound = False
                                ' Linear scan comparing EntryIDs, one COM call per item, so large
                                ' folders are slow; on a miss OLItem still holds the last visited
                                ' item, which is why it is handed to DisposeObject afterwards.
                                For Index = 1 To OLFolder.Items.Count
                                    OLItem = OLFolder.Items.Item(Index)
                                    If OLItem.EntryID = EntryID Then
                                        blnFound = True
                                        Exit For
                                    End If
                                Next
                                If Not blnFound Then
                                    DisposeObject(OLItem)
                                End If
                            Else
                                ' Restrict filters on the user-defined cRMSID property; the quoted
                                ' value makes it a text comparison, and only the first match is
                                ' taken even if several items carry the same ID.
                                strFilter = "[cRMSID]=""" & EntryID & """"
                                OLItems = OLFolder.Items.Restrict(strFilter)
                                If OLItems IsNot Nothing Then
                                    If OLItems.Count > 0 Then
                                        OLItem = OLItems.Item(1)
                                    End If
                                End If
                            End If
                        End If
                    Catch
                        DisposeObject(OLItem)
                    Finally
                        ' The restricted collection and the folder are released whether or not a
                        ' match was found; only the item itself is kept for the caller.
                        DisposeObject(OLItems)
                        DisposeObject(OLFolder)
                    End Try
                End If
            Else
                ' Without a folder ID every configured folder of ItemType is searched in
                ' dictionary order, and in this branch even non-GUID IDs are matched only against
                ' cRMSID. The first hit stops the loop and reports its folder key through
                ' FolderID.
                dicOL_Folders = objConnector.Settings.GetOLFolders(ItemType, "", True)
                If dicOL_Folders.Count > 0 Then
                    For Each keyValue As KeyValuePair(Of String, String) In dicOL_Folders
                        blnDistOK = True
                        If Not AllowDistribution Then
                            blnDistOK = (New clsFolderSettings(keyValue.Key))("Distribution").Trim.Length = 0
                        End If
                        If blnDistOK Then
                            OLFolder = GetFolderObject(keyValue.Key)
                            If OLFolder IsNot Nothing Then
                                OLItems = Nothing
                                Try
                                    strFilter = "[cRMSID]=""" & EntryID & """"
                                    OLItems = OLFolder.Items.Restrict(strFilter)
                                    If OLItems IsNot Nothing Then
                                        If OLItems.Count > 0 Then
                                            OLItem = OLItems.Item(1)
                                            FolderID = keyValue.Key
                                            Exit For
                                        End If
                                    End If
                                Catch
                                    DisposeObject(OLItem)
                                Finally
                                    DisposeObject(OLItems)
                                    DisposeObject(OLFolder)
                                End Try
                            Else
                                objLogger.Write("Failed to load Outlook folder '" & keyValue.Value & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        End If
                    Next
                Else
                    objLogger.Write("No Outlook folders specified for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_WARNING, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            End If
        End If

        ' A missing item is only logged as a warning; the type check below runs only for found
        ' items.
        If OLItem Is Nothing Then
            objLogger.Write("Outlook item not found in allowed folder range", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_WARNING, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Else
            blnFound = False
            Select Case ItemType
                ' Mail accepts any item that is not a contact, appointment or task, so posts,
                ' reports and meeting requests also count as mail.
                Case "Mail"
                    If Not (TypeOf OLItem Is Outlook.ContactItem OrElse
                            TypeOf OLItem Is Outlook.AppointmentItem OrElse
                            TypeOf OLItem Is Outlook.TaskItem) Then
                        blnFound = True
                    End If
                Case "Contact"
                    If TypeOf (OLItem) Is Outlook.ContactItem Then
                        blnFound = True
                    End If
                Case "Distribution"
                    ' Distribution entries are expected to be contact items, the same as Contact.
                    If TypeOf (OLItem) Is Outlook.ContactItem Then
                        blnFound = True
                    End If
                Case "Appointment"
                    If TypeOf (OLItem) Is Outlook.AppointmentItem Then
                        blnFound = True
                    End If
                Case "Task"
                    If TypeOf (OLItem) Is Outlook.TaskItem Then
                        blnFound = True
                    End If
            End Select
            If Not blnFound Then
                ' The late-bound type name is read before the item is disposed so the log line can
                ' still name it.
                strTypeName = TypeName(OLItem)
                DisposeObject(OLItem)
                Select Case strTypeName.ToLower
                    ' The registry hint is appended only when the type name reported by TypeName
                    ' belongs to the requested kind although the TypeOf test above rejected the
                    ' item.
                    Case "mailitem", "postitem", "reportitem", "meetingitem", "taskrequestitem"
                        'Needed, as the registry search returns some not allowed values
                        Select Case ItemType
                            Case "Mail"
                                strTypeName += " - windows registry may be corrupted!"
                        End Select
                    Case "contactitem"
                        'Needed, as the registry search returns some not allowed values
                        Select Case ItemType
                            Case "Contact", "Distribution"
                                strTypeName += " - windows registry may be corrupted!"
                        End Select
                    Case "apointmentitem"
                        'Needed, as the registry search returns some not allowed values
                        Select Case ItemType
                            Case "Appointment"
                                strTypeName += " - windows registry may be corrupted!"
                        End Select
                    Case "taskitem"
                        'Needed, as the registry search returns some not allowed values
                        Select Case ItemType
                            Case "Task"
                                strTypeName += " - windows registry may be corrupted!"
                        End Select
                End Select
                objLogger.Write("Wrong item type (requested: " & ItemType & ", found: " & strTypeName & ")", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_WARNING, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        End If

        Return OLItem

    End Function

    ''' <summary>
    ''' Resolves a configured folder key to an Outlook folder: first as an Outlook folder ID, then
    ''' through the FolderPath stored in its settings, and if both fail it asks the user whether to
    ''' remove the folder from the configuration.
    ''' </summary>
    Public Function GetFolderObject(ByVal FolderID As String) As Outlook.MAPIFolder
        Dim MAPIFolder As Outlook.MAPIFolder = Nothing
        Dim FS As clsFolderSettings
        Dim FolderName As String

        'First, try to detect the folder via the ID
        Try
            ' An unknown or stale ID makes GetFolderFromID throw; the error is ignored and the
            ' stored path is tried next.
            MAPIFolder = objConnector.objOL_NS.GetFolderFromID(FolderID)
        Catch
        End Try

        'if ID fails, try the path

        Try
            If MAPIFolder Is Nothing Then
                ' The path fallback applies only to folders registered in the settings that have a
                ' non-empty FolderPath; any exception there is swallowed as well.
                If objConnector.Settings.OLFolderExists(FolderID, "") Then
                    FS = New clsFolderSettings(FolderID)
                    If FS("FolderPath").Length > 0 Then
                        MAPIFolder = GetFolderFromPath(FS("FolderPath"))
                    End If
                End If
            End If
        Catch
        End Try

        ' Reached only when neither the ID nor the path resolved; the stored path, or the ID when
        ' no path is stored, is shown to the user in place of @folder.
        If MAPIFolder Is Nothing Then
            FolderName = objConnector.Settings.FolderEntry(FolderID, "FolderPath").Trim
            If FolderName.Length = 0 Then
                FolderName = "mit der ID '" & FolderID & "'"
            Else
                FolderName = "'" & FolderName & "'"
            End If
            ' The question is system-modal with No as the default button; only an explicit Yes
            ' calls OLFolder_Remove, otherwise the entry stays and Nothing is returned.
            If MyMsgBox(GetCultureString("000509").Replace("@folder", FolderName),
                        MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo Or MsgBoxStyle.SystemModal,
                        GetCultureString("000510")) = Windows.Forms.DialogResult.Yes Then
                objConnector.Settings.OLFolder_Remove(FolderID)
            End If
        End If

        Return MAPIFolder

    End Function

    Public Function GetFolderFromPath(ByVal strFolderPath As String) As Outlook.MAPIFolder
        Dim MAPIFolder As Outlook.MAPIFolder = Nothing

        Try
            ' Accepts slash or backslash separators and any number of leading backslashes, so both
            ' \\Mailbox\Inbox and Mailbox/Inbox give the segments Mailbox and Inbox.
            strFolderPath = strFolderPath.Replace("/", "\")
            Do While strFolderPath.StartsWith("\")
                strFolderPath = strFolderPath.Substring(1)
            Loop
            Dim arrNames() As String = Split(strFolderPath, "\")
            ' The first segment is looked up among the namespace's top-level folders, one per
            ' store; each later segment among the subfolders of the folder found so far.
            For iLevel As Integer = arrNames.GetLowerBound(0) To arrNames.GetUpperBound(0)
                If iLevel = arrNames.GetLowerBound(0) Then
                    MAPIFolder = objConnector.objOL_NS.Folders.Item(arrNames(iLevel))
                Else
                    MAPIFolder = MAPIFolder.Folders.Item(arrNames(iLevel))
                End If
                If MAPIFolder Is Nothing Then
                    Exit For
                End If
            Next
        Catch ex As Exception
            ' Any exception, such as a segment name that Folders.Item cannot find, returns Nothing
            ' and writes the exception to the log.
            MAPIFolder = Nothing
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return MAPIFolder
    End Function

    ''' <summary>
    ''' Picks the folder where new items of ItemType are created: a configured folder flagged
    ''' IsDefaultSyncFolder, else Outlook's built-in default folder for the type if it is included
    ''' in the sync, else Nothing.
    ''' </summary>
    Public Function GetDefaultFolder(ByVal ItemType As String) As Outlook.MAPIFolder
        Dim MAPIFolder As Outlook.MAPIFolder = Nothing
        Dim dicOL_Folders As Dictionary(Of String, String)
        Dim OLFolder As Outlook.OlDefaultFolders

        'First, check, if a default folder of 'ItemType' is specified
        dicOL_Folders = objConnector.Settings.GetOLFolders(ItemType, "", True)
        If dicOL_Folders.Count > 0 Then
            For Each keyValue As KeyValuePair(Of String, String) In dicOL_Folders
                ' The loop does not stop at the first flagged folder, so when several are flagged
                ' GetFolderObject is called for each and the last one in dictionary order wins.
                If Val((New clsFolderSettings(keyValue.Key))("IsDefaultSyncFolder")) <> 0 Then
                    MAPIFolder = GetFolderObject(keyValue.Key)
                End If
            Next
        End If

        'If no, try to get the standard folder for 'ItemType'
        If MAPIFolder Is Nothing Then
            ' Only Contact, Appointment and Task have a built-in default folder in this Select;
            ' for other item types OLFolder is not set here.
            Select Case ItemType
                Case "Contact" : OLFolder = Outlook.OlDefaultFolders.olFolderContacts
                Case "Appointment" : OLFolder = Outlook.OlDefaultFolders.olFolderCalendar
                Case "Task" : OLFolder = Outlook.OlDefaultFolders.olFolderTasks
            End Select
            Try
                MAPIFolder = objConnector.objOL_NS.GetDefaultFolder(OLFolder)
                ' The built-in folder is kept only if its own settings have IncludeFolder nonzero;
                ' any failure on the way also leaves MAPIFolder as Nothing.
                If Val((New clsFolderSettings(MAPIFolder.EntryID.ToString))("IncludeFolder")) = 0 Then
                    MAPIFolder = Nothing
                End If
            Catch
            End Try
        End If

        'If no, we cannot import the new item
        If MAPIFolder Is Nothing Then
            ' Nothing at this point means a new item of this type has no target folder; this is
            ' logged as information, not as an error.
            objLogger.Write("No default Outlook " & ItemType.ToLower & " folder specified for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_INFO, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return MAPIFolder
    End Function

    ''' <summary>
    ''' Returns the first configured Distribution folder whose Distribution setting equals SID
    ''' ignoring case, e.g. "ABC-1" matches "abc-1"; no match, or a folder that GetFolderObject
    ''' cannot load, is logged as an error and returns Nothing.
    ''' </summary>
    Public Function GetDistributionFolder(ByVal SID As String) As Outlook.MAPIFolder
        Dim MAPIFolder As Outlook.MAPIFolder = Nothing
        Dim dicOL_Folders As Dictionary(Of String, String)

        dicOL_Folders = objConnector.Settings.GetOLFolders("Distribution", "", True)
        If dicOL_Folders.Count > 0 Then
            For Each keyValue As KeyValuePair(Of String, String) In dicOL_Folders
                If (New clsFolderSettings(keyValue.Key))("Distribution").ToLower = SID.ToLower Then
                    MAPIFolder = GetFolderObject(keyValue.Key)
                    Exit For
                End If
            Next
        End If

        If MAPIFolder Is Nothing Then
            objLogger.Write("Failed to detect Outlook folder for distribution with ID = " & SID & " for synchronization", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return MAPIFolder
    End Function

    ''' <summary>
    ''' Forwards objConnector's AllowedModesChanged event to whatever callback is stored in
    ''' AllowedModes_EventAddress; without one the event has no effect.
    ''' </summary>
    Private Sub objConnector_AllowedModesChanged() Handles objConnector.AllowedModesChanged
        If AllowedModes_EventAddress IsNot Nothing Then
            AllowedModes_EventAddress.Invoke()
        End If
    End Sub

    'Translate Outlook and cRM priorities vice versa
    Public Function GetcRMPrio(ByVal intPrio As Integer) As String
        Dim strPrio As String

        strPrio = objConnector.Settings.Prio_Normal
        Select Case intPrio
            Case 0 : strPrio = objConnector.Settings.Prio_Low
            Case 1 : strPrio = objConnector.Settings.Prio_Normal
            Case 2 : strPrio = objConnector.Settings.Prio_High
        End Select

        Return strPrio
    End Function

    ''' <summary>
    ''' Reverse of GetcRMPrio: the text is compared with each configured priority text in turn and
    ''' the first equal one wins; unknown or empty text gives normal importance.
    ''' </summary>
    Public Function GetOLPrio(ByVal cRMPrio As String) As Integer
        Dim OLPrio As Outlook.OlImportance

        OLPrio = Outlook.OlImportance.olImportanceNormal
        Select Case cRMPrio
            Case objConnector.Settings.Prio_Low : OLPrio = Outlook.OlImportance.olImportanceLow
            Case objConnector.Settings.Prio_Normal : OLPrio = Outlook.OlImportance.olImportanceNormal
            Case objConnector.Settings.Prio_High : OLPrio = Outlook.OlImportance.olImportanceHigh
        End Select

        Return OLPrio

    End Function

    ''' <summary>
    ''' Task status numbers 0 to 4 follow the OlTaskStatus order (not started, in progress,
    ''' complete, waiting, deferred); any other number maps to State_NotStarted.
    ''' </summary>
    Public Function GetcRMState(ByVal intState As Integer) As String
        Dim cRMState As String

        cRMState = objConnector.Settings.State_NotStarted
        Select Case intState
            Case 0 : cRMState = objConnector.Settings.State_NotStarted
            Case 1 : cRMState = objConnector.Settings.State_InProgress
            Case 2 : cRMState = objConnector.Settings.State_Complete
            Case 3 : cRMState = objConnector.Settings.State_Waiting
            Case 4 : cRMState = objConnector.Settings.State_Deferred
        End Select

        Return cRMState

    End Function

    ''' <summary>
    ''' Reverse of GetcRMState; the first configured state text equal to cRMState wins, and unknown
    ''' text gives olTaskNotStarted.
    ''' </summary>
    Public Function GetOLState(ByVal cRMState As String) As Outlook.OlTaskStatus
        Dim OLState As Outlook.OlTaskStatus

        OLState = Outlook.OlTaskStatus.olTaskNotStarted
        Select Case cRMState
            Case objConnector.Settings.State_NotStarted : OLState = Outlook.OlTaskStatus.olTaskNotStarted
            Case objConnector.Settings.State_InProgress : OLState = Outlook.OlTaskStatus.olTaskInProgress
            Case objConnector.Settings.State_Complete : OLState = Outlook.OlTaskStatus.olTaskComplete
            Case objConnector.Settings.State_Waiting : OLState = Outlook.OlTaskStatus.olTaskWaiting
            Case objConnector.Settings.State_Deferred : OLState = Outlook.OlTaskStatus.olTaskDeferred
        End Select

        Return OLState

    End Function

    ''' <summary>
    ''' The ByRef object is itself treated as the text: Nothing becomes "" through IsNullOrNothing,
    ''' anything else is converted with ToString and trimmed.
    ''' </summary>
    Public Function GetPlainText(ByRef objItem As Object) As String
        Dim strBody As String
        Dim indexHTML As Integer
        Dim indexCR As Integer

        strBody = IsNullOrNothing(objItem, "").ToString.Trim

        'Strip Linefeeds added by qViewer in all body lines
        indexHTML = strBody.ToLower.IndexOf("\\html:")
        ' Everything from the first \\html: marker onward is cut off, matched case-insensitively
        ' and with both backslashes literal as VB does not escape them; trailing CRLF pairs are
        ' then removed. Example: "Hi", CRLF, CRLF, then the marker gives "Hi".
        If indexHTML >= 0 Then
            strBody = strBody.Substring(0, indexHTML)
            While strBody.EndsWith(ControlChars.CrLf)
                indexCR = strBody.LastIndexOf(ControlChars.CrLf)
                strBody = strBody.Substring(0, indexCR).Trim
            End While
        End If

        Return strBody
    End Function

    ''' <summary>
    ''' Replaces the body of a late-bound Outlook item while keeping its attachments placed after
    ''' the new text; for Outlook versions below 12 it also attaches a fresh link file to the
    ''' database record.
    ''' </summary>
    Public Sub SetOLBodyText(ByRef objOLItem As Object, NewBody As String, cRM_View As String, cRM_SIDField As String, cRM_SID As String)
        Dim stringBody As String
        Dim strLoadMark As String = GetCultureString("000407")
        Dim iNewPos As Integer
        Dim iii As Integer

        With objOLItem
            ' Attachment positions are character offsets in the body: the first kept attachment
            ' goes right after the new text at length + 1, and each later one moves on by the
            ' previous display name's length.
            iNewPos = NewBody.Length + 1
            iii = 1
            ' Attachments named with the load mark are deleted; the index advances only when
            ' nothing was deleted, because Delete moves the later attachments down one slot in the
            ' 1-based collection.
            While iii <= .Attachments.Count
                If .Attachments.Item(iii).DisplayName = strLoadMark Then
                    .Attachments.Item(iii).Delete()
                Else
                    .Attachments.Item(iii).Position = iNewPos
                    iNewPos += .Attachments.Item(iii).DisplayName.Length
                    iii += 1
                End If
            End While
            .Body = NewBody

            ' Val reads only the leading number of the version string, so a version beginning with
            ' 11 gives 11 and takes this branch.
            If Val(objOLAddinModule.OutlookApp.Version) < 12 Then
                'No longer used from Outlook 2007 on
                Dim strCurrProj As String = objConnector.Current_cRMProject_ID
                ' The link file is built only when a current project and all three record
                ' parameters are non-empty.
                If strCurrProj.Length > 0 AndAlso
                    cRM_View.Length > 0 AndAlso
                    cRM_SIDField.Length > 0 AndAlso
                    cRM_SID.Trim.Length > 0 Then
                    Dim strCRX As String = GetcRXFile(strCurrProj, cRM_View, cRM_SIDField, cRM_SID)
                    If strCRX.Trim.Length > 0 Then
                        stringBody = CStr(IsNullOrNothing(.Body, ""))
                        If stringBody.Length > 0 AndAlso Not stringBody.EndsWith(ControlChars.CrLf) Then stringBody += ControlChars.CrLf
                        ' The file is attached by value (attachment type 1) right after the body,
                        ' with a CRLF added first if the body lacks one, and named with the load
                        ' mark so the next call to this method removes it again.
                        .Attachments.Add(strCRX, 1, stringBody.Length + 1, strLoadMark)
                    End If
                End If
            End If
        End With
    End Sub

    Public Function OLDate2SQL(OLDate As Date, Optional WithTime As Boolean = False, Optional UseNowIfEmpty As Boolean = False) As String
        Dim SQLDate As Date? = Nothing

        If OLDate.ToString("dd.MM.yyyy") <> "01.01.4501" Then '4501 is the min date value that is allowed by OL
            SQLDate = OLDate
        End If
        ' An empty Outlook date becomes Nothing, or the current time when UseNowIfEmpty is set;
        ' how Nothing is written out is left to GetSQLDate.
        If SQLDate Is Nothing Then
            If UseNowIfEmpty Then
                SQLDate = Now()
            End If
        End If
        'In Case, SQLDate contains a time, but WithTime is set to False,
        ' fetch the Date portion only
        If SQLDate IsNot Nothing AndAlso Not WithTime Then
            SQLDate = SQLDate.Value.Date()
        End If

        Return objConnector.objDb.GetSQLDate(SQLDate, WithTime)
    End Function

    ''' <summary>
    ''' Same empty-date rule as OLDate2SQL, but the time part is always kept and the value is
    ''' returned as a nullable Date instead of SQL text.
    ''' </summary>
    Public Function OLDate2cRMTime(OLDate As Date, Optional UseNowIfEmpty As Boolean = False) As Date?
        Dim SQLTime As Date? = Nothing

        If OLDate.ToString("dd.MM.yyyy") <> "01.01.4501" Then
            SQLTime = OLDate
        End If
        If SQLTime Is Nothing Then
            If UseNowIfEmpty Then
                SQLTime = Now()
            End If
        End If

        Return SQLTime

    End Function

    ''' <summary>
    ''' Nothing, 01.01.1900 and 01.01.4501 all become Outlook's empty date 01.01.4501, so a database
    ''' value on 01.01.1900 shows as no date in Outlook. Without WithTime the time is dropped from
    ''' real dates too, so a 14:30 value becomes midnight of the same day.
    ''' </summary>
    Public Function cRMDate2OL(ByVal cRMDate As Date?, Optional WithTime As Boolean = False) As Date
        Dim OLDate As Date = New Date(4501, 1, 1)

        If cRMDate IsNot Nothing Then
            If Not (cRMDate.Value.ToString("dd.MM.yyyy") = "01.01.1900") Then
                If cRMDate.Value.ToString("dd.MM.yyyy") <> "01.01.4501" Then
                    OLDate = cRMDate.Value
                End If
            End If
        End If

        If Not WithTime Then OLDate = OLDate.Date

        Return OLDate

    End Function

    ''' <summary>
    ''' Writes a small UTF-16 XML link file naming project, view, key field and key value of a
    ''' database record and returns its path, or "" if writing failed.
    ''' </summary>
    Public Function GetcRXFile(ProjectID As String, ViewName As String, SIDField As String, SID As String) As String
        Dim strCRXFile As String = String.Empty
        Dim strExt As String = "crx"
        Dim untEnc As UnicodeEncoding
        Dim strContent As String
        Dim guidSID As Guid

        untEnc = New UnicodeEncoding()

        ' A SID that Guid.TryParse accepts is rewritten into the 32-character byte-swapped form by
        ' GUID_SQL2cRM before it goes into the file; other SIDs are written unchanged.
        If Guid.TryParse(SID, guidSID) Then SID = GUID_SQL2cRM(SID)

        ' The file extension comes from the settings when a connector and settings exist and the
        ' setting is not blank; otherwise "crx" is used.
        If objConnector IsNot Nothing Then
            If objConnector.Settings IsNot Nothing Then
                strExt = objConnector.Settings.CRX_Extension.Trim
                If strExt.Length = 0 Then
                    strExt = "crx"
                End If
            End If
        End If

        ' The XML declares UTF-16 to match the UnicodeEncoding used for writing; the five values
        ' are concatenated into the item elements as they are.
        strContent = "<?xml version=""1.0"" encoding=""UTF-16"" standalone=""yes""?>" & ControlChars.CrLf &
                     "<!-- DTD -->" & ControlChars.CrLf &
                     "<!DOCTYPE profile [" & ControlChars.CrLf &
                     " <!ENTITY cr ""&#x000a;<!--CR-->"">" & ControlChars.CrLf &
                     " <!ELEMENT profile (list*)>" & ControlChars.CrLf &
                     "  <!ELEMENT list (list?, item?)*>" & ControlChars.CrLf &
                     "  <!ATTLIST list name CDATA #REQUIRED>" & ControlChars.CrLf &
                     "   <!ELEMENT item (#PCDATA)>" & ControlChars.CrLf &
                     "   <!ATTLIST item name CDATA #REQUIRED>" & ControlChars.CrLf &
                     "   <!ATTLIST item xml:space (default|preserve) ""preserve""> ]>" & ControlChars.CrLf &
                     "<!-- DATA -->" & ControlChars.CrLf &
                     "<profile>" & ControlChars.CrLf &
                     " <list name="""">" & ControlChars.CrLf &
                     "  <item name=""Project"">" & ProjectID & "</item>" & ControlChars.CrLf &
                     "  <item name=""View"">" & ViewName & "</item>" & ControlChars.CrLf &
                     "  <item name=""ViewFamily""></item>" & ControlChars.CrLf &
                     "  <item name=""PKField"">" & SIDField & "</item>" & ControlChars.CrLf &
                     "  <item name=""PKValue"">" & SID & "</item>" & ControlChars.CrLf &
                     " </list>" & ControlChars.CrLf &
                     "</profile>"

        Try
            ' The file name is fixed within the Base folder, so each call overwrites the previous
            ' link file and a path returned earlier then points at the newest record.
            strCRXFile = IO.Path.Combine(App_CommonPath(AppDataPath.Base), "cRMVerweis." & strExt)
            My.Computer.FileSystem.WriteAllText(strCRXFile, strContent, False, untEnc)
        Catch ex As Exception
            ' On any write failure the caller gets "" and the exception goes to the log.
            strCRXFile = ""
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return strCRXFile

    End Function

    ''' <summary>
    ''' Opens the given file through the Windows shell, i.e. with the program registered for its
    ''' extension.
    ''' </summary>
    Public Sub ShowcRMRecord(CRXFilePath As String)

        Process.Start(CRXFilePath)

    End Sub

    ''' <summary>
    ''' Decides whether the current database user is listed among the required or optional attendees
    ''' of a late-bound appointment, by resolving the user's mail address to an Outlook display name
    ''' and searching the attendee lists for it.
    ''' </summary>
    Public Function UserIsAttendee(ByRef OL_Item As Object) As Boolean
        Dim blnFound As Boolean = False
        Dim Mail_cRMUser As String = Get_EmployeeMailAddressFromcRMUser()
        Dim OL_User As String
        Dim strAttendees As String

        If Mail_cRMUser.Length > 0 Then
            ' GetNameFromList turns the mail address into the name Outlook uses in attendee lists;
            ' an empty mail address or name ends the check with False.
            OL_User = objCDO.GetNameFromList(Mail_cRMUser)
            If OL_User.Length > 0 Then
                strAttendees = IsNullOrNothing(OL_Item.RequiredAttendees, "").ToString.Trim
                Dim strOptional As String = IsNullOrNothing(OL_Item.OptionalAttendees, "").ToString.Trim
                ' Both lists are wrapped in separators and joined; with ";" the required "A; B"
                ' and optional "C" give ";A; B;" plus "C;", i.e. ";A; B;C;".
                If strAttendees.Length > 0 Then
                    If Not strAttendees.StartsWith(strListSep) Then strAttendees = strListSep & strAttendees
                    If Not strAttendees.EndsWith(strListSep) Then strAttendees += strListSep
                End If
                If strOptional.Length > 0 Then
                    If Not strOptional.StartsWith(strListSep) Then strOptional = strListSep & strOptional
                    If Not strOptional.EndsWith(strListSep) Then strOptional += strListSep
                    If strAttendees.Length > 0 Then
                        strAttendees += strOptional.Substring(1)
                    Else
                        strAttendees = strOptional
                    End If
                End If
                ' Removing the space after each separator gives ";A;B;C;", so the lower-case
                ' search for ";b;" matches whole entries only and never part of a longer name.
                strAttendees = strAttendees.Replace(strListSep & " ", strListSep)
                blnFound = strAttendees.ToLower.Contains(strListSep & OL_User.ToLower & strListSep)

                ' A miss with a non-empty attendee list logs both the list and the resolved user
                ' name as warnings to help trace why no match was found.
                If Not blnFound AndAlso strAttendees.Length > 0 Then
                    objLogger.Write("Termin-Teilnehmer: " & strAttendees, UNI_Logger.Log.UNILOG_MSGLEVEL.LL_WARNING, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    objLogger.Write("OL_User: '" & OL_User & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_WARNING, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            End If
        End If

        Return blnFound

    End Function

    ''' <summary>
    ''' Upper-cases the list, removes the space after each separator and checks for an entry exactly
    ''' equal to CRM; with "," as separator, "Work, cRM" becomes "WORK,CRM" and returns True, while
    ''' "" returns False.
    ''' </summary>
    Public Function HascRMCategory(ByVal Categories As String) As Boolean
        Dim blnHascRMCategory As Boolean = False
        Dim strCategArr() As String
        Dim strCateg As String = "CRM"

        If Categories.Length > 0 Then
            strCategArr = Categories.ToUpper.Replace(strListSep & " ", strListSep).Split(strListSep)
            blnHascRMCategory = Array.IndexOf(strCategArr, strCateg) >= 0
        End If

        Return blnHascRMCategory

    End Function

    ''' <summary>
    ''' Returns the list with the category appended, e.g. "Work" gives "Work, cRM" and "" gives
    ''' "cRM"; when the category is already present the result is "", not the unchanged list, so
    ''' callers must treat "" as no change.
    ''' </summary>
    Public Function AddcRMCategory(ByVal Categories As String) As String
        Dim strNewCategories As String = String.Empty
        Dim strCategArr() As String
        Dim strCateg As String = "CRM"

        If Categories.Length > 0 Then
            strCategArr = Categories.ToUpper.Replace(strListSep & " ", strListSep).Split(strListSep)
            If Array.IndexOf(strCategArr, strCateg) < 0 Then
                strNewCategories = Categories & strListSep & " cRM"
            End If
        Else
            strNewCategories = "cRM"
        End If
        Return strNewCategories

    End Function

    Public Function GetcRMCategories(ByVal Type As CategoryType) As String(,)
        Dim strSQL As String = String.Empty
        Dim strCatTypeField As String = String.Empty
        Dim iCount As Integer = 0
        Dim arrCategories(,) As String = Nothing
        Dim sqlReader As clsSQL_Reader = New clsSQL_Reader(objConnector.objDb, 0)

        ' CategoryModel 1 reads a dedicated category table filtered by the flag column for Type;
        ' any other model takes the distinct texts of the communication table's category column,
        ' selected twice so ID and name are the same text.
        If objConnector.Settings.CategoryModel = 1 Then
            Select Case Type
                Case CategoryType.Mail
                    strCatTypeField = objConnector.Settings.Categorie_IsMail
                Case CategoryType.Appointment
                    strCatTypeField = objConnector.Settings.Categorie_IsAppt
                Case CategoryType.Task
                    strCatTypeField = objConnector.Settings.Categorie_IsTask
                Case CategoryType.Contact
                    strCatTypeField = objConnector.Settings.Categorie_IsContact
            End Select
            ' And does not short-circuit, so all four settings are read; if any is empty, strSQL
            ' stays empty, no query runs and Nothing is returned.
            If objConnector.Settings.Table_Categories.Length > 0 And
                objConnector.Settings.CategorySID.Length > 0 And
                objConnector.Settings.CategoryName.Length > 0 And
                strCatTypeField.Length > 0 Then
                strSQL = "SELECT [" & objConnector.Settings.CategorySID & "]" & vbCrLf &
                         "     , [" & objConnector.Settings.CategoryName & "]" & vbCrLf &
                         "  FROM [dbo].[" & objConnector.Settings.Table_Categories & "]" & vbCrLf &
                         " WHERE ([" & strCatTypeField & "] = 1)"
            End If
        Else
            strSQL = "SELECT DISTINCT [" & objConnector.Settings.KOMM_Kategorie & "]" & vbCrLf &
                     "     , [" & objConnector.Settings.KOMM_Kategorie & "]" & vbCrLf &
                     "  FROM [dbo].[" & objConnector.Settings.Table_KOMMUNIKATION & "]"
        End If


        If strSQL.Length > 0 Then
            Try
                sqlReader.Get_QueryResult(strSQL, CommandBehavior.SingleResult)
                With sqlReader
                    If .ResultSet IsNot Nothing Then
                        If .ResultSet.HasRows Then
                            Dim CatName As String
                            While .ResultSet.Read()
                                ' Blank names and the CRM category itself, in any case, are
                                ' skipped, so they never appear in the returned list.
                                CatName = IsNullOrNothing(.ResultSet(1).ToString, "")
                                If CatName.Trim.Length > 0 AndAlso
                                    CatName.ToUpper <> "CRM" Then
                                    ' ReDim Preserve can only grow the last dimension, which is
                                    ' why the array is laid out as (row, index): row 0 holds IDs
                                    ' and row 1 names, so three categories give bounds (1, 2).
                                    If iCount = 0 Then
                                        ReDim arrCategories(1, 0)
                                    Else
                                        ReDim Preserve arrCategories(1, iCount)
                                    End If
                                    arrCategories(0, iCount) = .ResultSet(0).ToString
                                    arrCategories(1, iCount) = CatName
                                    iCount += 1
                                End If
                            End While
                        End If
                    End If
                End With
                sqlReader.Close()
            Catch sqlex As SqlClient.SqlException
                objLogger.Write(sqlex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                sqlReader = Nothing
            End Try
        End If


        ' Nothing when no query was built, the query failed or no usable row came back; callers
        ' must check this before reading the bounds.
        Return arrCategories
    End Function

    ''' <summary>
    ''' Returns the category IDs linked to one record, or Nothing when there are none or the
    ''' settings are incomplete. Type "Company" or "Person" picks its own link column; any other
    ''' text uses the communication link column.
    ''' </summary>
    Public Function GetcRMCategorySIDsByItem(ByVal cRM_SID As String, ByVal Type As String) As String()
        Dim strSQL As String = String.Empty
        Dim strItemField As String = String.Empty
        Dim iCount As Integer = 0
        Dim arrCategorySIDs() As String = Nothing
        Dim sqlReader As clsSQL_Reader = New clsSQL_Reader(objConnector.objDb, 0)

        Select Case Type
            Case "Company"
                strItemField = objConnector.Settings.CategoryAssRECID_A
            Case "Person"
                strItemField = objConnector.Settings.CategoryAssRECID_P
            Case Else
                strItemField = objConnector.Settings.CategoryAssRECID_Comm
        End Select

        If objConnector.Settings.Table_Categories.Length > 0 And
                objConnector.Settings.CategoryAssRECID_Cat.Length > 0 And
                objConnector.Settings.CategoryName.Length > 0 And
                strItemField.Length > 0 Then
            Try
                ' The record SID is formatted by GetSQLGUID; each returned row adds one element,
                ' growing the array by one at a time.
                strSQL = "SELECT [" & objConnector.Settings.CategoryAssRECID_Cat & "]" & vbCrLf &
                            "  FROM [dbo].[" & objConnector.Settings.Table_CategoryAss & "]" & vbCrLf &
                            " WHERE ([" & strItemField & "] = " & objConnector.objDb.GetSQLGUID(cRM_SID) & ")"

                sqlReader.Get_QueryResult(strSQL, CommandBehavior.SingleResult)
                With sqlReader
                    If .ResultSet IsNot Nothing Then
                        If .ResultSet.HasRows Then
                            While .ResultSet.Read()
                                If iCount = 0 Then
                                    ReDim arrCategorySIDs(0)
                                Else
                                    ReDim Preserve arrCategorySIDs(iCount)
                                End If
                                arrCategorySIDs(iCount) = .ResultSet(0).ToString
                                iCount += 1
                            End While
                        End If
                    End If
                End With
                sqlReader.Close()
            Catch sqlex As SqlClient.SqlException
                objLogger.Write(sqlex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                sqlReader = Nothing
            End Try
        End If


        Return arrCategorySIDs
    End Function

    ''' <summary>
    ''' Makes the category links of one record match CategorySIDs: missing links are inserted, links
    ''' not in the list are deleted, and an empty or Nothing list deletes all links of the record.
    ''' The link column is chosen by Type as in GetcRMCategorySIDsByItem.
    ''' </summary>
    Public Sub SetcRMCategorySIDsByItem(ByVal cRM_SID As String, ByVal Type As String, ByVal CategorySIDs() As String)
        Dim strSQL As String = String.Empty
        Dim strItemField As String = String.Empty

        Select Case Type
            Case "Company"
                strItemField = objConnector.Settings.CategoryAssRECID_A
            Case "Person"
                strItemField = objConnector.Settings.CategoryAssRECID_P
            Case Else
                strItemField = objConnector.Settings.CategoryAssRECID_Comm
        End Select

        If objConnector.Settings.Table_Categories.Length > 0 And
                objConnector.Settings.CategoryName.Length > 0 And
                strItemField.Length > 0 Then
            Try
                If CategorySIDs IsNot Nothing AndAlso CategorySIDs.Length > 0 Then
                    Dim Index As Integer
                    Dim SIDList As String = String.Empty

                    For Index = CategorySIDs.GetLowerBound(0) To CategorySIDs.GetUpperBound(0)
                        With objConnector
                            SIDList += "," & .objDb.GetSQLGUID(CategorySIDs(Index))
                            ' IF NOT EXISTS makes each insert idempotent, so existing links keep
                            ' their creator and timestamps and a SID listed twice adds only one
                            ' row; new rows get newid() as key and the current user as creator and
                            ' editor.
                            strSQL = "IF NOT EXISTS (SELECT * " & vbCrLf &
                                     "                 FROM [dbo].[" & .Settings.Table_CategoryAss & "]" & vbCrLf &
                                     "                WHERE ([" & .Settings.CategoryAssRECID_Cat & "] = " & .objDb.GetSQLGUID(CategorySIDs(Index)) & ")" & vbCrLf &
                                     "                  AND ([" & strItemField & "] = " & .objDb.GetSQLGUID(cRM_SID) & "))" & vbCrLf &
                                     "   INSERT INTO [dbo].[" & .Settings.Table_CategoryAss & "]" & vbCrLf &
                                     "              ([" & .Settings.CategoryAssSID & "]" & vbCrLf &
                                     "              ,[" & .Settings.CategoryAssRECID_Cat & "]" & vbCrLf &
                                     "              ,[" & strItemField & "]" & vbCrLf &
                                     "              ,[" & .Settings.CategoryAssCreator & "]" & vbCrLf &
                                     "              ,[" & .Settings.CategoryAssCreated & "]" & vbCrLf &
                                     "              ,[" & .Settings.CategoryAssEditor & "]" & vbCrLf &
                                     "              ,[" & .Settings.CategoryAssEdited & "])" & vbCrLf &
                                     "        VALUES (newid()" & vbCrLf &
                                     "              ," & .objDb.GetSQLGUID(CategorySIDs(Index)) & vbCrLf &
                                     "              ," & .objDb.GetSQLGUID(cRM_SID) & vbCrLf &
                                     "              ," & .objDb.GetSQLValue(.Current_cRMUser_Name, .Settings.Table_CategoryAss, .Settings.CategoryAssCreator, False, "", False) & vbCrLf &
                                     "              ," & .objDb.GetSQLDate(Now, True) & vbCrLf &
                                     "              ," & .objDb.GetSQLValue(.Current_cRMUser_Name, .Settings.Table_CategoryAss, .Settings.CategoryAssEditor, False, "", False) & vbCrLf &
                                     "              ," & .objDb.GetSQLDate(Now, True) & ")"
                            ' A failed insert is logged and the loop goes on with the next SID;
                            ' each statement runs on its own, so earlier inserts remain even if
                            ' later ones fail.
                            If Not .objDb.Execute_Command(strSQL, Nothing, 0) Then
                                objLogger.Write("Failed to add category with SID '" & CategorySIDs(Index) & "' for " & strItemField & " = '" & cRM_SID & "'", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        End With
                    Next
                    ' SIDList was built as ",a,b", so dropping the first character gives "a,b" for
                    ' NOT IN; the delete runs only after all inserts, so links just confirmed are
                    ' kept.
                    If SIDList.Length > 1 Then
                        SIDList = SIDList.Substring(1)
                        strSQL = "DELETE" & vbCrLf &
                            "  FROM [dbo].[" & objConnector.Settings.Table_CategoryAss & "]" & vbCrLf &
                            " WHERE ([" & strItemField & "] = " & objConnector.objDb.GetSQLGUID(cRM_SID) & ")" & vbCrLf &
                            "   AND ([" & objConnector.Settings.CategoryAssRECID_Cat & "] NOT IN (" & SIDList & "))"
                        If Not objConnector.objDb.Execute_Command(strSQL, Nothing, 0) Then
                            objLogger.Write("Failed to delete removed categories", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    End If
                Else
                    ' An empty or Nothing list removes every category link of this record.
                    strSQL = "DELETE" & vbCrLf &
                            "  FROM [dbo].[" & objConnector.Settings.Table_CategoryAss & "]" & vbCrLf &
                            " WHERE ([" & strItemField & "] = " & objConnector.objDb.GetSQLGUID(cRM_SID) & ")"
                    If Not objConnector.objDb.Execute_Command(strSQL, Nothing, 0) Then
                        objLogger.Write("Failed to delete all categories", UNI_Logger.Log.UNILOG_MSGLEVEL.LL_ERROR, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                End If
            Catch sqlex As SqlClient.SqlException
                objLogger.Write(sqlex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Splits a company name over up to three columns whose widths come from the database schema,
    ''' breaking at the last space that still fits; an unset first column width returns three empty
    ''' parts.
    ''' </summary>
    Public Function Split_CompanyName(ByVal CompanyName As String) As String()
        Dim iRecCut As Integer = 0
        Dim iRec2Cut As Integer = 0
        Dim iRec3Cut As Integer = 0
        Dim arrCompanyName As String() = {"", "", ""}
        Dim strFirma As String = String.Empty
        Dim intLastSpace As Integer

        Try
            With objConnector
                Dim strTable As String = .Settings.Table_FIRMEN
                Dim strFirma1 As String = .Settings.FIRM_Firma1
                Dim strFirma2 As String = .Settings.FIRM_Firma2
                Dim strFirma3 As String = .Settings.FIRM_Firma3
                If strTable.Length > 0 AndAlso strFirma1.Length > 0 Then
                    ' Column widths are read from the schema; a second or third column that is not
                    ' configured keeps a width of 0.
                    iRecCut = .objDb.FieldSize(strTable, strFirma1)
                    If strFirma2.Length > 0 Then iRec2Cut = .objDb.FieldSize(strTable, strFirma2)
                    If strFirma3.Length > 0 Then iRec3Cut = .objDb.FieldSize(strTable, strFirma3)
                End If
            End With

            If iRecCut > 0 Then
                ' Example with widths 10, 10, 10 and "Alpha Beta Gamma Delta": the first 10
                ' characters are "Alpha Beta", whose last space is at 5, so part 1 is "Alpha" and
                ' "Beta Gamma Delta" remains.
                If CompanyName.Length > iRecCut Then
                    intLastSpace = CompanyName.Substring(0, iRecCut).LastIndexOf(" ")
                    ' With no space after position 0 in the window, the name is cut hard at the
                    ' column width instead.
                    If intLastSpace > 0 Then
                        arrCompanyName(0) = CompanyName.Substring(0, intLastSpace).Trim
                        CompanyName = CompanyName.Substring(intLastSpace).Trim
                    Else
                        arrCompanyName(0) = CompanyName.Substring(0, iRecCut)
                        CompanyName = CompanyName.Substring(iRecCut).Trim
                    End If
                    ' Continuing the example, "Beta Gamma" is the window, its last space is at 4,
                    ' so part 2 is "Beta" and part 3 "Gamma Delta". With a second width of 0 the
                    ' window is empty, so part 2 stays "" and the whole rest goes to part 3.
                    If CompanyName.Length > iRec2Cut Then
                        intLastSpace = CompanyName.Substring(0, iRec2Cut).LastIndexOf(" ")
                        If intLastSpace > 0 Then
                            arrCompanyName(1) = CompanyName.Substring(0, intLastSpace).Trim
                            arrCompanyName(2) = CompanyName.Substring(intLastSpace).Trim
                        Else
                            arrCompanyName(1) = CompanyName.Substring(0, iRec2Cut)
                            arrCompanyName(2) = CompanyName.Substring(iRec2Cut).Trim
                        End If
                        ' Part 3 is simply truncated: "Gamma Delta" becomes "Gamma Delt" at width
                        ' 10, and a width of 0 empties it.
                        If arrCompanyName(2).Length > iRec3Cut Then
                            arrCompanyName(2) = arrCompanyName(2).Substring(0, iRec3Cut)
                        End If
                    Else
                        arrCompanyName(1) = CompanyName
                    End If
                Else
                    ' A name that fits the first column is returned whole in part 1.
                    arrCompanyName(0) = CompanyName
                End If
            End If
        Catch ex As Exception
            ' On an exception the parts filled so far are returned and the error is logged.
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        'reset empty fields in case they contained "**not used**"
        For i As Integer = arrCompanyName.GetLowerBound(0) To arrCompanyName.GetUpperBound(0)
            If arrCompanyName(i) = "**not used**" Then 'Not used
                arrCompanyName(i) = ""
            End If
        Next

        Return arrCompanyName
    End Function

    ''' <summary>
    ''' Splits a title line into salutation, first name and last name, recognising German and
    ''' English salutations by prefix, e.g. "Herrn Max von Peters" gives "Herrn", "Max" and "von
    ''' Peters". Titles starting with FIRMA, FA. or TO leave all three parts empty.
    ''' </summary>
    Public Function Split_Title(ByVal Title As String) As String()
        Const FIELD_LabelPrefix As Integer = 0
        Const FIELD_Firstname As Integer = 1
        Const FIELD_Lastname As Integer = 2
        Dim strName As String() = {"", "", ""}
        Dim i As Integer

        If Title.Length > 0 Then
            i = Title.IndexOf(" ")
            ' HERRN is tested before HERR because HERR would also match it; every salutation
            ' branch takes the text after the first space as the name part.
            If Title.ToUpper.StartsWith("HERRN") Then
                strName(FIELD_LabelPrefix) = "Herrn"
                If i > 0 Then
                    strName(FIELD_Firstname) = Title.Substring(i).Trim
                End If
            ElseIf Title.ToUpper.StartsWith("HERR") Or
                    Title.ToUpper.StartsWith("HR") Then
                strName(FIELD_LabelPrefix) = "Herr"
                If i > 0 Then
                    strName(FIELD_Firstname) = Title.Substring(i).Trim
                End If
            ElseIf Title.ToUpper.StartsWith("MISTER") Or
                    (Title.ToUpper.StartsWith("MR") AndAlso
                    Not Title.ToUpper.StartsWith("MRS")) Then
                ' MRS was excluded from this branch so that it reaches the Mrs. branch below.
                strName(FIELD_LabelPrefix) = "Mr."
                If i > 0 Then
                    strName(FIELD_Firstname) = Title.Substring(i).Trim
                End If
            ElseIf Title.ToUpper.StartsWith("FRAU") Or
                   Title.ToUpper.StartsWith("FRÄU") Or
                   Title.ToUpper.StartsWith("FRL") Then
                strName(FIELD_LabelPrefix) = "Frau"
                If i > 0 Then
                    strName(FIELD_Firstname) = Title.Substring(i).Trim
                End If
            ElseIf Title.ToUpper.StartsWith("MISTRESS") Or
                    Title.ToUpper.StartsWith("MRS") Then
                strName(FIELD_LabelPrefix) = "Mrs."
                If i > 0 Then
                    strName(FIELD_Firstname) = Title.Substring(i).Trim
                End If
            ElseIf Title.ToUpper.StartsWith("MISS") Or
                    Title.ToUpper.StartsWith("MS") Then
                strName(FIELD_LabelPrefix) = "Ms."
                If i > 0 Then
                    strName(FIELD_Firstname) = Title.Substring(i).Trim
                End If
            ElseIf Title.ToUpper.StartsWith("FAMILIE") Or
                    Title.ToUpper.StartsWith("FAM.") Then
                strName(FIELD_LabelPrefix) = "Familie"
                If i > 0 Then
                    strName(FIELD_Firstname) = Title.Substring(i).Trim
                End If
            ElseIf Title.ToUpper.StartsWith("FIRMA") Or
                    Title.ToUpper.StartsWith("FA.") Or
                    Title.ToUpper.StartsWith("TO") Then 'Tonstudio
                'do nothing
            Else
                ' Unrecognised titles: the first word becomes the salutation and the rest the name
                ' part, e.g. "Dr. Anna Berg" gives "Dr.", "Anna", "Berg" after the split below; a
                ' single word becomes the salutation only.
                If i > 0 Then
                    strName(FIELD_LabelPrefix) = Title.Substring(0, i).Trim
                    strName(FIELD_Firstname) = Title.Substring(i).Trim
                Else
                    strName(FIELD_LabelPrefix) = Title.Trim
                End If
            End If

            'If the Firstname part contains a space, we assume, that lastname is a 2-part-name (e.g. von Peters, de Vries)
            If strName(FIELD_Firstname).Length > 0 AndAlso
                strName(FIELD_Firstname).Contains(" ") Then
                ' Only the first space separates first from last name, so "Max von Peters" yields
                ' "Max" and "von Peters".
                Dim intIndex As Integer = strName(FIELD_Firstname).IndexOf(" ")
                strName(FIELD_Lastname) = strName(FIELD_Firstname).Substring(intIndex).Trim
                strName(FIELD_Firstname) = strName(FIELD_Firstname).Substring(0, intIndex).Trim
            End If
        End If

        'reset empty fields in case they contained "**not used**"
        For i = strName.GetLowerBound(0) To strName.GetUpperBound(0)
            If strName(i) = "**not used**" Then 'Not used
                strName(i) = ""
            End If
        Next

        Return strName
    End Function

    ''' <summary>
    ''' Compares an Outlook text with a database text that may have been cut to cRM_MaxLen; e.g.
    ''' with 5, "Hello World" and "Hello" do not differ, while a limit of 0 or less compares the
    ''' full texts.
    ''' </summary>
    Public Function SyncStringsDiffer(ByVal OL_String As String, ByVal cRM_String As String, ByVal cRM_MaxLen As Integer) As Boolean
        Dim blnDiffers As Boolean

        If cRM_MaxLen > 0 AndAlso
            OL_String.Length > cRM_MaxLen Then
            blnDiffers = Not (OL_String.Substring(0, cRM_MaxLen) = cRM_String)
        Else
            blnDiffers = Not (OL_String = cRM_String)
        End If
        Return blnDiffers

    End Function

    ''' <summary>
    ''' Reorders a 32-character hex ID into the hyphenated SQL GUID layout by swapping byte pairs in
    ''' the first three groups: "0123456789ABCDEF0123456789ABCDEF" becomes
    ''' "67452301-AB89-EFCD-0123-456789ABCDEF".
    ''' </summary>
    Public Function GUID_cRM2SQL(ID As String) As String
        Dim strGUID As String =
            Mid(ID, 7, 2) & Mid(ID, 5, 2) & Mid(ID, 3, 2) & Mid(ID, 1, 2) & "-" &
            Mid(ID, 11, 2) & Mid(ID, 9, 2) & "-" &
            Mid(ID, 15, 2) & Mid(ID, 13, 2) & "-" &
            Mid(ID, 17, 2) & Mid(ID, 19, 2) & "-" & Mid(ID, 21, 14)

        Return strGUID

    End Function

    ''' <summary>
    ''' Inverse of GUID_cRM2SQL and expects the hyphenated 36-character form without braces:
    ''' "67452301-AB89-EFCD-0123-456789ABCDEF" becomes "0123456789ABCDEF0123456789ABCDEF" again.
    ''' </summary>
    Public Function GUID_SQL2cRM(ID As String) As String

        Dim strGUID As String =
            Mid(ID, 7, 2) & Mid(ID, 5, 2) & Mid(ID, 3, 2) & Mid(ID, 1, 2) &
            Mid(ID, 12, 2) & Mid(ID, 10, 2) &
            Mid(ID, 17, 2) & Mid(ID, 15, 2) &
            Mid(ID, 20, 4) &
            Mid(ID, 25, 12)

        Return strGUID

    End Function

    ''' <summary>
    ''' Chooses between a one-line display name and a multi-line address label in
    ''' GetContactInfoString.
    ''' </summary>
    Public Enum ContactInfo_Format
        DisplayName
        AdressLabel
    End Enum

    ''' <summary>
    ''' Reads one contact from the database, by person SID if given or else by company SID, and
    ''' returns it as a display name or an address label; with both SIDs blank, or on a failed
    ''' query, the result is "".
    ''' </summary>
    Public Function GetContactInfoString(ByVal SID_PERSON As String,
                                         ByVal SID_ADRESSE As String,
                                         Optional ByVal ResultFormat As ContactInfo_Format = ContactInfo_Format.DisplayName) As String
        Dim strInfo As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim sqlReader As clsSQL_Reader = New clsSQL_Reader(objConnector.objDb, 0)

        With objConnector.Settings
            If SID_PERSON.Trim.Length > 0 Then
                ' The person row is left-joined to its company, so a person without a company
                ' still returns a row with an empty FIRMA. The IIf chains build each address
                ' column as an IsNULL fallback from the configured field names: company value,
                ' then private, then other address; telephone tries the person, company and
                ' private numbers in that order; e-mail prefers the person's address.
                strSQL = "SELECT TOP 1 IsNULL(f.[" & .FIRM_Firma1 & "], '') AS [FIRMA]" & vbCrLf &
                         "     , " & IIf(.PERS_Anrede.Length > 0, "IsNULL(p.[" & .PERS_Anrede & "], '')", "''") & " AS [ANREDE]" & vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Vorname & "], '') AS [VORNAME]" & vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Name & "], '') AS [NAME]" &
                       IIf(.FIRM_Strasse.Length > 0 AndAlso
                            .PERS_PRIV_Strasse.Length > 0 AndAlso
                            .PERS_SONST_Strasse.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Strasse & "], IsNULL(p.[" & .PERS_PRIV_Strasse & "], IsNULL(p.[" & .PERS_SONST_Strasse & "], ''))) AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length > 0 AndAlso
                           .PERS_PRIV_Strasse.Length > 0 AndAlso
                           .PERS_SONST_Strasse.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Strasse & "], IsNULL(p.[" & .PERS_PRIV_Strasse & "], '')) AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length > 0 AndAlso
                           .PERS_PRIV_Strasse.Length = 0 AndAlso
                           .PERS_SONST_Strasse.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Strasse & "], IsNULL(p.[" & .PERS_SONST_Strasse & "], '')) AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length > 0 AndAlso
                           .PERS_PRIV_Strasse.Length = 0 AndAlso
                           .PERS_SONST_Strasse.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Strasse & "], '') AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length = 0 AndAlso
                           .PERS_PRIV_Strasse.Length > 0 AndAlso
                           .PERS_SONST_Strasse.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_PRIV_Strasse & "], IsNULL(p.[" & .PERS_SONST_Strasse & "], '')) AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length = 0 AndAlso
                           .PERS_PRIV_Strasse.Length > 0 AndAlso
                           .PERS_SONST_Strasse.Length = 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_PRIV_Strasse & "], '') AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length = 0 AndAlso
                           .PERS_PRIV_Strasse.Length = 0 AndAlso
                           .PERS_SONST_Strasse.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_SONST_Strasse & "], '') AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length > 0 AndAlso
                           .PERS_PRIV_Strasse.Length = 0 AndAlso
                           .PERS_SONST_Strasse.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Strasse & "], '') AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length > 0 AndAlso
                           .PERS_PRIV_Strasse.Length = 0 AndAlso
                           .PERS_SONST_Strasse.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Strasse & "], IsNULL(p.[" & .PERS_SONST_Strasse & "], '')) AS [STRASSE]", "") &
                       IIf(.FIRM_Strasse.Length = 0 AndAlso
                           .PERS_PRIV_Strasse.Length = 0 AndAlso
                           .PERS_SONST_Strasse.Length = 0, vbCrLf &
                         "     , '' AS [STRASSE]", "") &
                       IIf(.FIRM_PLZ.Length > 0 AndAlso
                           .PERS_PRIV_PLZ.Length > 0 AndAlso
                           .PERS_SONST_PLZ.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_PLZ & "], IsNULL(p.[" & .PERS_PRIV_PLZ & "], IsNULL(p.[" & .PERS_SONST_PLZ & "], ''))) AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length > 0 AndAlso
                           .PERS_PRIV_PLZ.Length > 0 AndAlso
                           .PERS_SONST_PLZ.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_PLZ & "], IsNULL(p.[" & .PERS_PRIV_PLZ & "], '')) AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length > 0 AndAlso
                           .PERS_PRIV_PLZ.Length = 0 AndAlso
                           .PERS_SONST_PLZ.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_PLZ & "], IsNULL(p.[" & .PERS_SONST_PLZ & "], '')) AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length > 0 AndAlso
                           .PERS_PRIV_PLZ.Length = 0 AndAlso
                           .PERS_SONST_PLZ.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_PLZ & "], '') AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length = 0 AndAlso
                           .PERS_PRIV_PLZ.Length > 0 AndAlso
                           .PERS_SONST_PLZ.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_PRIV_PLZ & "], IsNULL(p.[" & .PERS_SONST_PLZ & "], '')) AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length = 0 AndAlso
                           .PERS_PRIV_PLZ.Length > 0 AndAlso
                           .PERS_SONST_PLZ.Length = 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_PRIV_PLZ & "], '') AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length = 0 AndAlso
                           .PERS_PRIV_PLZ.Length = 0 AndAlso
                           .PERS_SONST_PLZ.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_SONST_PLZ & "], '') AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length > 0 AndAlso
                           .PERS_PRIV_PLZ.Length = 0 AndAlso
                           .PERS_SONST_PLZ.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_PLZ & "], '') AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length = 0 AndAlso
                           .PERS_PRIV_PLZ.Length = 0 AndAlso
                           .PERS_SONST_PLZ.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_SONST_PLZ & "], '') AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length > 0 AndAlso
                           .PERS_PRIV_PLZ.Length = 0 AndAlso
                           .PERS_SONST_PLZ.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_PLZ & "], IsNULL(p.[" & .PERS_SONST_PLZ & "], '')) AS [PLZ]", "") &
                       IIf(.FIRM_PLZ.Length = 0 AndAlso
                           .PERS_PRIV_PLZ.Length = 0 AndAlso
                           .PERS_SONST_PLZ.Length = 0, vbCrLf &
                         "     , '' AS [PLZ]", "") &
                       IIf(.FIRM_Ort.Length > 0 AndAlso
                           .PERS_PRIV_Ort.Length > 0 AndAlso
                           .PERS_SONST_Ort.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Ort & "], IsNULL(p.[" & .PERS_PRIV_Ort & "], IsNULL(p.[" & .PERS_SONST_Ort & "], ''))) AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length > 0 AndAlso
                           .PERS_PRIV_Ort.Length > 0 AndAlso
                           .PERS_SONST_Ort.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Ort & "], IsNULL(p.[" & .PERS_PRIV_Ort & "], '')) AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length > 0 AndAlso
                           .PERS_PRIV_Ort.Length = 0 AndAlso
                           .PERS_SONST_Ort.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Ort & "], IsNULL(p.[" & .PERS_SONST_Ort & "], '')) AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length > 0 AndAlso
                           .PERS_PRIV_Ort.Length = 0 AndAlso
                           .PERS_SONST_Ort.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Ort & "], '') AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length = 0 AndAlso
                           .PERS_PRIV_Ort.Length > 0 AndAlso
                           .PERS_SONST_Ort.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_PRIV_Ort & "], IsNULL(p.[" & .PERS_SONST_Ort & "], '')) AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length = 0 AndAlso
                           .PERS_PRIV_Ort.Length > 0 AndAlso
                           .PERS_SONST_Ort.Length = 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_PRIV_Ort & "], '') AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length = 0 AndAlso
                           .PERS_PRIV_Ort.Length = 0 AndAlso
                           .PERS_SONST_Ort.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_SONST_Ort & "], '') AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length > 0 AndAlso
                           .PERS_PRIV_Ort.Length = 0 AndAlso
                           .PERS_SONST_Ort.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Ort & "], '') AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length = 0 AndAlso
                           .PERS_PRIV_Ort.Length = 0 AndAlso
                           .PERS_SONST_Ort.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_SONST_Ort & "], '') AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length > 0 AndAlso
                           .PERS_PRIV_Ort.Length = 0 AndAlso
                           .PERS_SONST_Ort.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Ort & "], IsNULL(p.[" & .PERS_SONST_Ort & "], '')) AS [ORT]", "") &
                       IIf(.FIRM_Ort.Length = 0 AndAlso
                           .PERS_PRIV_Ort.Length = 0 AndAlso
                           .PERS_SONST_Ort.Length = 0, vbCrLf &
                         "     , '' AS [ORT]", "") &
                       IIf(.PERS_Telefon.Length > 0 AndAlso
                           .FIRM_Telefon1.Length > 0 AndAlso
                           .PERS_PRIV_Telefon.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Telefon & "], IsNULL(f.[" & .FIRM_Telefon1 & "], IsNULL(p.[" & .PERS_PRIV_Telefon & "], ''))) AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length > 0 AndAlso
                           .FIRM_Telefon1.Length > 0 AndAlso
                           .PERS_PRIV_Telefon.Length = 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Telefon & "], IsNULL(f.[" & .FIRM_Telefon1 & "], '')) AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length > 0 AndAlso
                           .FIRM_Telefon1.Length = 0 AndAlso
                           .PERS_PRIV_Telefon.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Telefon & "], IsNULL(p.[" & .PERS_PRIV_Telefon & "], '')) AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length > 0 AndAlso
                           .FIRM_Telefon1.Length = 0 AndAlso
                           .PERS_PRIV_Telefon.Length = 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Telefon & "], '') AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length = 0 AndAlso
                           .FIRM_Telefon1.Length > 0 AndAlso
                           .PERS_PRIV_Telefon.Length > 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Telefon1 & "], IsNULL(p.[" & .PERS_PRIV_Telefon & "], '')) AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length = 0 AndAlso
                           .FIRM_Telefon1.Length > 0 AndAlso
                           .PERS_PRIV_Telefon.Length = 0, vbCrLf &
                         "     , IsNULL(f.[" & .FIRM_Telefon1 & "], '') AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length = 0 AndAlso
                           .FIRM_Telefon1.Length = 0 AndAlso
                           .PERS_PRIV_Telefon.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_PRIV_Telefon & "], '') AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length > 0 AndAlso
                           .FIRM_Telefon1.Length = 0 AndAlso
                           .PERS_PRIV_Telefon.Length = 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Telefon & "], '') AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length = 0 AndAlso
                           .FIRM_Telefon1.Length = 0 AndAlso
                           .PERS_PRIV_Telefon.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_PRIV_Telefon & "], '') AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length > 0 AndAlso
                           .FIRM_Telefon1.Length = 0 AndAlso
                           .PERS_PRIV_Telefon.Length > 0, vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Telefon & "], IsNULL(p.[" & .PERS_PRIV_Telefon & "], '')) AS [TELEFON]", "") &
                       IIf(.PERS_Telefon.Length = 0 AndAlso
                           .FIRM_Telefon1.Length = 0 AndAlso
                           .PERS_PRIV_Telefon.Length = 0, vbCrLf &
                         "     , '' AS [TELEFON]", "") & vbCrLf &
                         "     , IsNULL(p.[" & .PERS_Mail & "], IsNULL(f.[" & .FIRM_Mail & "], '')) AS [EMAIL]" & vbCrLf &
                         "  FROM [dbo].[" & .Table_PERSONEN & "] p" & vbCrLf &
                         "    LEFT JOIN [dbo].[" & .Table_FIRMEN & "] f ON p.[" & .PERS_SID_Firma & "] = f.[" & .FIRM_SID & "]" & vbCrLf &
                         " WHERE (p.[" & .PERS_SID & "] = " & objConnector.objDb.GetSQLGUID(SID_PERSON) & ")"
            ElseIf SID_ADRESSE.Trim.Length > 0 Then
                ' Company lookup when no person SID is given: the name columns are returned as
                ' empty strings so the same column names exist as in the person query, and
                ' telephone falls back from the first to the second company number.
                strSQL = "SELECT TOP 1 IsNULL([" & .FIRM_Firma1 & "], '') AS [FIRMA]" & vbCrLf &
                         "     , '' AS [ANREDE]" & vbCrLf &
                         "     , '' AS [VORNAME]" & vbCrLf &
                         "     , '' AS [NAME]" & vbCrLf &
                         "     , " & IIf(.FIRM_Strasse.Length > 0, "IsNULL([" & .FIRM_Strasse & "], '')", "''") & " AS [STRASSE]" & vbCrLf &
                         "     , " & IIf(.FIRM_PLZ.Length > 0, "IsNULL([" & .FIRM_PLZ & "], '')", "''") & " AS [PLZ]" & vbCrLf &
                         "     , " & IIf(.FIRM_Ort.Length > 0, "IsNULL([" & .FIRM_Ort & "], '')", "''") & " AS [ORT]" &
                       IIf(.FIRM_Telefon1.Length > 0 AndAlso
                           .FIRM_Telefon2.Length > 0, vbCrLf &
                         "     , IsNULL([" & .FIRM_Telefon1 & "], IsNULL([" & .FIRM_Telefon2 & "], '')) AS [TELEFON]", "") &
                       IIf(.FIRM_Telefon1.Length > 0 AndAlso
                           .FIRM_Telefon2.Length = 0, vbCrLf &
                         "     , IsNULL([" & .FIRM_Telefon1 & "], '') AS [TELEFON]", "") &
                       IIf(.FIRM_Telefon1.Length = 0 AndAlso
                           .FIRM_Telefon2.Length > 0, vbCrLf &
                         "     , IsNULL([" & .FIRM_Telefon2 & "], '') AS [TELEFON]", "") &
                       IIf(.FIRM_Telefon1.Length = 0 AndAlso
                           .FIRM_Telefon2.Length = 0, vbCrLf &
                         "     , '' AS [TELEFON]", "") & vbCrLf &
                         "     , IsNULL([" & .FIRM_Mail & "], '') AS [EMAIL]" & vbCrLf &
                         "  FROM [dbo].[" & .Table_FIRMEN & "]" & vbCrLf &
                         " WHERE ([" & .FIRM_SID & "] = " & objConnector.objDb.GetSQLGUID(SID_ADRESSE) & ")"
            End If
        End With

        If strSQL.Length > 0 Then
            Try
                ' Only the first row is read; CommandBehavior.SingleRow tells the provider that
                ' one row is enough.
                sqlReader.Get_QueryResult(strSQL, CommandBehavior.SingleRow)
                With sqlReader
                    If .ResultSet IsNot Nothing Then
                        If .ResultSet.HasRows Then
                            If .ResultSet.Read Then
                                Select Case ResultFormat
                                    ' The label has a heading line, optional company and name
                                    ' lines, then street, postcode with city, telephone and e-mail
                                    ' lines, each ending in CRLF; an empty street or phone still
                                    ' produces its line.
                                    Case ContactInfo_Format.AdressLabel
                                        strInfo = GetCultureString("000264") & ":" & vbCrLf
                                        If .ResultSet("FIRMA").ToString.Trim.Length > 0 Then
                                            strInfo &= GetCultureString("000268") & ": " & .ResultSet("FIRMA").ToString.Trim & vbCrLf
                                        End If
                                        If .ResultSet("NAME").ToString.Trim.Length > 0 Then
                                            strInfo &= GetCultureString("000406") & " " &
                                                        (.ResultSet("ANREDE").ToString.Trim & " " & (.ResultSet("VORNAME").ToString.Trim & " " & .ResultSet("NAME")).ToString.Trim).Trim & vbCrLf
                                        End If
                                        strInfo &= .ResultSet("STRASSE").ToString.Trim & vbCrLf
                                        strInfo += .ResultSet("PLZ") & " " & .ResultSet("ORT").ToString.Trim & vbCrLf
                                        strInfo &= GetCultureString("000274") & " " & .ResultSet("TELEFON").ToString.Trim & vbCrLf
                                        strInfo &= "E" & GetCultureString("000276") & " " & .ResultSet("EMAIL").ToString.Trim & vbCrLf
                                    ' The display name uses company, salutation and last name
                                    ' only; the first name read by the query is not part of it.
                                    Case ContactInfo_Format.DisplayName
                                        strInfo = GetContactDisplayName(.ResultSet("FIRMA").ToString,
                                                                        .ResultSet("ANREDE").ToString,
                                                                        .ResultSet("NAME").ToString)
                                End Select
                            End If
                        End If
                    End If
                End With
                sqlReader.Close()
            Catch sqlex As SqlClient.SqlException
                objLogger.Write(sqlex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                sqlReader = Nothing
            End Try
        End If

        Return strInfo

    End Function

    ''' <summary>
    ''' Builds "company / salutation name" wrapped in the configured start and stop characters, each
    ''' part cut to the configured maximum length. With "[", "]" and 10: "Alpha Trading", "Herr",
    ''' "Schmidt" give "[Alpha Trad / Herr Schmi]".
    ''' </summary>
    Public Function GetContactDisplayName(ByVal CompanyName As String, ByVal Salutation As String, ByVal PersonName As String) As String
        Dim strDisplayName As String = String.Empty
        Dim strPerson As String = (Salutation.Trim & " " & PersonName.Trim).Trim
        Dim strCHAR_START As String = objConnector.Settings.ContactDisplayName_StartChar
        Dim strCHAR_END As String = objConnector.Settings.ContactDisplayName_StopChar
        Dim intMaxLen As Integer = objConnector.Settings.ContactDisplayName_MaxLength

        If CompanyName.Trim.Length > intMaxLen Then
            CompanyName = CompanyName.Substring(0, intMaxLen)
        End If
        If strPerson.Trim.Length > intMaxLen Then
            strPerson = strPerson.Substring(0, intMaxLen)
        End If

        ' The person part is used only when PersonName itself is not blank, so a salutation on its
        ' own never appears; with neither company nor person name the result is "".
        If CompanyName.Length > 0 Then
            If PersonName.Trim.Length > 0 Then
                strDisplayName = CompanyName.Trim & " / " & strPerson
            Else
                strDisplayName = CompanyName.Trim
            End If
        Else
            If PersonName.Trim.Length > 0 Then
                strDisplayName = strPerson
            End If
        End If

        If strDisplayName.Trim.Length > 0 Then
            strDisplayName = strCHAR_START & strDisplayName.Trim & strCHAR_END
        End If

        Return strDisplayName

    End Function

    ''' <summary>
    ''' Prefixes the already wrapped contact name only while the ContactDisplayName setting is on:
    ''' "[Alpha]" and "Offer" give "[Alpha] Offer", an empty subject becomes just the name, and an
    ''' empty name leaves the subject unchanged.
    ''' </summary>
    Public Function AddContactDisplayName(ByVal Subject As String, ByVal ContactNameWithStartStopChars As String) As String
        Dim strNewSubject As String = Subject

        'Name des Kontakts voranstellen
        If objConnector.Settings.ContactDisplayName Then
            If Subject.Length > 0 Then
                If ContactNameWithStartStopChars.Length > 0 Then
                    strNewSubject = ContactNameWithStartStopChars & " " & Subject
                End If
            Else
                strNewSubject = ContactNameWithStartStopChars
            End If
        End If


        Return strNewSubject

    End Function

    Public Function RemoveContactDisplayName(ByVal Subject As String) As String
        Dim strNewSubject As String = Subject
        Dim strCHAR_START As String = objConnector.Settings.ContactDisplayName_StartChar
        Dim strCHAR_END As String = objConnector.Settings.ContactDisplayName_StopChar
        Dim intStart As Integer = Subject.IndexOf(strCHAR_START, 0)
        ' When the start marker is missing, intStart is -1 and this search starts at 0, but the
        ' result is then ignored by the test below.
        Dim intEnd As Integer = Subject.IndexOf(strCHAR_END, intStart + 1)

        ' Removes the first start-to-stop span and joins what is left with one space: "[Alpha]
        ' Offer" gives "Offer", "Re: [Alpha] Offer" gives "Re: Offer". Only one character after
        ' intEnd is skipped, so the stop marker is taken as one character long.
        If intStart >= 0 AndAlso intEnd > 0 Then
            If intStart > 0 Then
                strNewSubject = (Subject.Substring(0, intStart) & " " & Subject.Substring(intEnd + 1)).Trim
            Else
                strNewSubject = Subject.Substring(intEnd + 1).Trim
            End If
        End If

        Return strNewSubject

    End Function

    ''' <summary>
    ''' Chooses which employee column a relation field points to: a uniqueidentifier column refers
    ''' to EMP_SID, any other column type to EMP_UserName.
    ''' </summary>
    Public Function GetEmpRelField(ByVal RelTable As String, RelField As String) As String
        Dim strField As String

        With objConnector
            If .objDb.FieldType(RelTable, RelField).ToLower = "uniqueidentifier" Then
                strField = .Settings.EMP_SID
            Else
                strField = .Settings.EMP_UserName
            End If
        End With

        Return strField

    End Function

    ''' <summary>
    ''' Guesses the employee key column from the value alone: text that Guid.TryParse accepts, with
    ''' or without braces and hyphens, selects EMP_SID, everything else EMP_UserName.
    ''' </summary>
    Public Function GetEmpRelFieldByValue(ByVal IDValue As String) As String
        Dim strField As String

        Dim parsedGuid As Guid
        If Guid.TryParse(IDValue, parsedGuid) Then
            strField = objConnector.Settings.EMP_SID
        Else
            strField = objConnector.Settings.EMP_UserName
        End If

        Return strField

    End Function

    ''' <summary>
    ''' Looks up the employee value that the given relation field stores, i.e. the SID or the user
    ''' name, and by default returns it as an SQL literal ready for a WHERE clause.
    ''' </summary>
    Public Function GetEmpRelValue(ByVal RelTable As String,
                                   ByVal RelField As String,
                                   Optional SID As String = "",
                                   Optional Name As String = "",
                                   Optional Unformatted As Boolean = False) As String
        Dim strValue As String = String.Empty
        Dim strEmpField As String = GetEmpRelField(RelTable, RelField)

        With objConnector
            ' All three employee settings and a current user name are required even when an
            ' explicit SID or Name is passed; otherwise "" is returned without a query.
            If .Settings.EMP_SID.Length > 0 And
                .Settings.EMP_UserName.Length > 0 And
                .Settings.Table_EMP.Length > 0 And
                .Current_cRMUser_Name.Length > 0 Then
                Try
                    Dim sqlReader As clsSQL_Reader = New clsSQL_Reader(.objDb, 0)
                    ' The WHERE clause matches EMP_SID when SID is given, otherwise the user name,
                    ' taken from Name or, if that is empty, from the current user.
                    Dim strSQL As String =
                        "SELECT [" & strEmpField & "] " &
                        "FROM [" & .Settings.Table_EMP & "] WHERE (" &
                        "[" & IIf(SID.Length > 0, .Settings.EMP_SID, .Settings.EMP_UserName) & "] = " &
                        IIf(SID.Length > 0, .objDb.GetSQLGUID(SID), .objDb.GetSQLValue(IIf(Name.Length > 0, Name, .Current_cRMUser_Name), .Settings.Table_EMP, .Settings.EMP_UserName, False, "", False)) & ")"

                    sqlReader.Get_QueryResult(strSQL, CommandBehavior.SingleResult)
                    With sqlReader
                        If .ResultSet IsNot Nothing Then
                            If .ResultSet.HasRows Then
                                If .ResultSet.Read Then
                                    strValue = .ResultSet.Item(0).ToString
                                End If
                            End If
                        End If
                    End With
                    sqlReader.Close()

                    ' Unless Unformatted is set, the value is turned back into an SQL literal,
                    ' GUID or quoted text, matching the column chosen by GetEmpRelField.
                    If strEmpField = .Settings.EMP_SID Then
                        If Not Unformatted Then strValue = .objDb.GetSQLGUID(strValue)
                    Else
                        If Not Unformatted Then strValue = .objDb.GetSQLValue(strValue, .Settings.Table_EMP, .Settings.EMP_UserName, False, "", False)
                    End If
                Catch sqlex As SqlClient.SqlException
                    objLogger.Write(sqlex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Catch ex As Exception
                    objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End Try
            End If
        End With

        Return strValue

    End Function

    ''' <summary>
    ''' Returns the mail address stored for the employee whose user name equals the current user, or
    ''' "" when a needed setting or the user name is empty, no row matches or the query fails;
    ''' UserIsAttendee relies on it.
    ''' </summary>
    Public Function Get_EmployeeMailAddressFromcRMUser() As String
        Dim strMail As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim sqlReader As clsSQL_Reader = New clsSQL_Reader(objConnector.objDb, 0)

        If objConnector.Settings.EMP_Mail.Length > 0 And
            objConnector.Settings.EMP_UserName.Length > 0 And
            objConnector.Settings.Table_EMP.Length > 0 And
            objConnector.Current_cRMUser_Name.Length > 0 Then
            Try
                strSQL = "SELECT [" & objConnector.Settings.EMP_Mail & "]" & vbCrLf &
                            "  FROM [dbo].[" & objConnector.Settings.Table_EMP & "]" & vbCrLf &
                            " WHERE ([" & objConnector.Settings.EMP_UserName & "] = " & objConnector.objDb.GetSQLValue(objConnector.Current_cRMUser_Name, objConnector.Settings.Table_EMP, objConnector.Settings.EMP_UserName, False, "", False) & ")"

                sqlReader.Get_QueryResult(strSQL, CommandBehavior.SingleRow)
                With sqlReader
                    If .ResultSet IsNot Nothing Then
                        If .ResultSet.HasRows Then
                            If .ResultSet.Read Then
                                strMail = .ResultSet.Item(0).ToString
                            End If
                        End If
                    End If
                End With
                sqlReader.Close()
            Catch sqlex As SqlClient.SqlException
                objLogger.Write(sqlex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                sqlReader = Nothing
            End Try
        End If

        Return strMail
    End Function

#End Region

End Module
