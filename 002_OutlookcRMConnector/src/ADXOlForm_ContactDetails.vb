' Lists the cRM records linked to the Outlook contact in the current inspector as clickable grid
' links. After the form is shown, ConnectContact runs at once, or, when Auto_InspectorPane is set,
' Timer1 calls StartConnect, which runs ConnectContact on a background STA thread that hands
' itself back to the UI thread through Invoke. ConnectContact reads the cRMSIDA/cRMSIDP user
' properties into lstContactSIDs and calls GetContactInfo, which builds one UNION query from the
' connector settings and fills cRMLinksDataSource, using lstContactLinks to drop repeats. Clicking
' a data row calls ShowcRMEntry to open that record. Hiding or disposing the form stops the timer,
' aborts the worker thread and drops the inspector reference.
Imports System.ComponentModel
Imports AddinExpress.OL
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Threading

Public Class ADXOlForm_ContactDetails : Inherits ADXOlForm

#Region "Properties, variables, subs..."
    ''' <summary>
    ''' Cached inspector; ConnectContact fills it from InspectorObj when Nothing and sets it back to
    ''' Nothing in its Finally, so each run reads it fresh. GetContactInfo reads CurrentItem.Parent
    ''' from it, so it must only be called inside a ConnectContact run.
    ''' </summary>
    Private objInspector As Outlook.Inspector = Nothing
    ''' <summary>
    ''' SID values taken from the contact's user properties; cleared at the start of each
    ''' ConnectContact run and joined by GetContactInfo into the SQL IN lists.
    ''' </summary>
    Private lstContactSIDs As New List(Of String)
    ''' <summary>
    ''' Keys of rows already in the grid, built as SID followed by table name, so a record returned
    ''' by several UNION parts or several rows is listed once.
    ''' </summary>
    Private lstContactLinks As New List(Of String)
    ''' <summary>
    ''' Set to True when a cRMSIDP or cRMSIDA value is found and only ever set to True here;
    ''' GetContactInfo uses them to pick the column that filters the distribution part of the query.
    ''' </summary>
    Private bolHasPerson As Boolean = False
    Private bolHasCompany As Boolean = False
    ''' <summary>
    ''' True once a run found SIDs and filled the grid; blocks further attempts from the show
    ''' handler and the timer, and decides whether ConnectContact re-arms Timer1.
    ''' </summary>
    Private bolConnected As Boolean = False
    ''' <summary>
    ''' Thread started by StartConnect; aborted and cleared on hide and dispose.
    ''' </summary>
    Private thrdWatcher As Thread = Nothing
#End Region

#Region "Init"
    ''' <summary>
    ''' The handler is also called once directly, so the column captions are localized and a first
    ''' connect attempt is made while the form is built.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        AddHandler LanguageChanged, AddressOf Language_Changed
        Call Language_Changed()
    End Sub

    ''' <summary>
    ''' Runs on every language change, so each change also re-runs ConnectContact before the two
    ''' grid column captions are reset from culture strings.
    ''' </summary>
    Private Sub Language_Changed()
        ConnectContact() 'to avoid RibbonXml flickering
        With grdcRMLinks.DisplayLayout.Bands(0).Columns
            .Item("Art").Header.Caption = GetCultureString("000286")
            .Item("Name").Header.Caption = GetCultureString("000287")
        End With
    End Sub
#End Region

#Region "Form Events"
    ''' <summary>
    ''' The pane starts minimized with the theme colour; only a ConnectContact run that finds SIDs
    ''' sets it to Normal.
    ''' </summary>
    Private Sub ADXOlForm_ContactDetails_ADXBeforeFormShow() Handles Me.ADXBeforeFormShow
        Me.BackColor = objOLAddinModule.ThemeBackColor
        Me.RegionState = ADXRegionState.Minimized
    End Sub

    ''' <summary>
    ''' Nothing happens once connected. With Auto_InspectorPane the work is deferred to Timer1 and a
    ''' background thread; otherwise it runs synchronously on the UI thread.
    ''' </summary>
    Private Sub ADXOlForm_ContactDetails_ADXAfterFormShow() Handles Me.ADXAfterFormShow
        If Me.bolConnected = False Then
            If objConnector.Settings.Auto_InspectorPane = True Then
                Timer1.Enabled = True
            Else
                ConnectContact()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The timer is stopped before the thread is aborted so no new thread is started afterwards.
    ''' bolConnected is left as is, so showing the form again does not query again once a contact
    ''' was connected.
    ''' </summary>
    Private Sub ADXOlForm_ContactDetails_ADXAfterFormHide(sender As Object, e As ADXOlForm.ADXAfterFormHideEventArgs) Handles Me.ADXAfterFormHide
        Timer1.Enabled = False
        If thrdWatcher IsNot Nothing Then
            thrdWatcher.Abort()
            thrdWatcher = Nothing
        End If
        objInspector = Nothing
    End Sub

    ''' <summary>
    ''' Same teardown as on hide, plus unhooking LanguageChanged so that event no longer calls into
    ''' this disposed form.
    ''' </summary>
    Private Sub ADXOlForm_ContactDetails_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler LanguageChanged, AddressOf Language_Changed
        Timer1.Enabled = False
        If thrdWatcher IsNot Nothing Then
            thrdWatcher.Abort()
            thrdWatcher = Nothing
        End If
        objInspector = Nothing
    End Sub

#End Region

#Region "Grid Events"
    ''' <summary>
    ''' Every data row is drawn as a blue underlined link, matching the click-to-open behaviour in
    ''' MouseUp.
    ''' </summary>
    Private Sub grdcRMLinks_InitializeRow(sender As Object, e As UltraWinGrid.InitializeRowEventArgs) Handles grdcRMLinks.InitializeRow
        With e.Row.Appearance
            .FontData.Underline = DefaultableBoolean.True
            .FontData.Bold = DefaultableBoolean.False
            .FontData.SizeInPoints = 10
            .ForeColor = Drawing.Color.Blue
        End With
    End Sub

    ''' <summary>
    ''' Group rows are bold black and forced open so their links are visible without an extra click.
    ''' </summary>
    Private Sub grdcRMLinks_InitializeGroupByRow(sender As Object, e As UltraWinGrid.InitializeGroupByRowEventArgs) Handles grdcRMLinks.InitializeGroupByRow
        With e.Row.Appearance
            .FontData.Underline = DefaultableBoolean.False
            .FontData.Bold = DefaultableBoolean.True
            .FontData.SizeInPoints = 10
            .ForeColor = Drawing.Color.Black
        End With
        e.Row.Expanded = True
    End Sub

    ''' <summary>
    ''' Editing is always cancelled; the grid is read-only and clicks only navigate.
    ''' </summary>
    Private Sub grdcRMLinks_BeforeEnterEditMode(sender As Object, e As CancelEventArgs) Handles grdcRMLinks.BeforeEnterEditMode
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Hit-tests the mouse position; GetContext walks up from the element under the cursor to its
    ''' row and gives Nothing over headers or empty space. Group rows are skipped, and any error is
    ''' swallowed so a failed click does nothing.
    ''' </summary>
    Private Sub grdcRMLinks_MouseUp(sender As Object, e As MouseEventArgs) Handles grdcRMLinks.MouseUp
        Try
            Dim objClickedRow As UltraWinGrid.UltraGridRow = Nothing

            With grdcRMLinks.DisplayLayout.UIElement
                Dim element As Infragistics.Win.UIElement = .ElementFromPoint(e.Location)
                objClickedRow = TryCast(element.GetContext(GetType(UltraWinGrid.UltraGridRow)), UltraWinGrid.UltraGridRow)

                If objClickedRow IsNot Nothing Then
                    With objClickedRow
                        If .IsGroupByRow = False Then
                            ' The ART, TABLE and SID cells are passed as view name, table name and
                            ' SID.
                            Call ShowcRMEntry(.Cells("ART").Value, .Cells("TABLE").Value, .Cells("SID").Value)
                        End If
                    End With
                End If
            End With
        Catch : End Try
    End Sub

#End Region

#Region "Timer"
    ''' <summary>
    ''' One-shot: the tick disables the timer, and ConnectContact's last line re-enables it while
    ''' bolConnected is False, so attempts repeat until a contact with SIDs is found or the form is
    ''' hidden.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Try
            If Me.bolConnected = False Then
                If objConnector.Settings.Auto_InspectorPane = True Then
                    Call StartConnect()
                End If
            End If
        Catch : End Try
    End Sub
#End Region

    ''' <summary>
    ''' Each call creates a new thread and replaces thrdWatcher; as a background thread it does not
    ''' keep the process alive, and the STA apartment suits the COM work done in ConnectContact.
    ''' </summary>
    Sub StartConnect()
        'running it in a listerner thread to avoid COM exception
        thrdWatcher = New Thread(AddressOf ConnectContact)
        thrdWatcher.SetApartmentState(ApartmentState.STA)
        thrdWatcher.Priority = ThreadPriority.BelowNormal
        thrdWatcher.IsBackground = True
        thrdWatcher.Start()
    End Sub

    ''' <summary>
    ''' Off the UI thread the method calls itself again through Invoke, so all Outlook and control
    ''' access happens on the UI thread; Invoke failures are logged. On the UI thread it does the
    ''' actual work.
    ''' </summary>
    Private Sub ConnectContact()
        If Me.InvokeRequired Then
            Dim d = Sub() ConnectContact()
            Try
                Me.Invoke(d)
            Catch ex As Exception
                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        Else
            ' Static local, kept across calls of this form instance; a call arriving while a run
            ' is in progress is skipped and logged instead of clearing the lists mid-run.
            Static IsWorking As Boolean = False

            If IsWorking = False Then
                IsWorking = True
                Try

                ' Reset first, so a run that finds no SIDs leaves an empty, minimized pane.
                Me.RegionState = ADXRegionState.Minimized
                lstContactSIDs.Clear()
                lstContactLinks.Clear()
                cRMLinksDataSource.Rows.Clear()

                '' Let's get this stupid thing right  :-)
                If objInspector Is Nothing Then
                    ' Any failure to get the inspector is swallowed; objInspector then stays
                    ' Nothing and the run does nothing.
                    Try : objInspector = TryCast(InspectorObj, Outlook.Inspector) : Catch : End Try
                End If

                If objInspector IsNot Nothing Then
                    If objInspector.CurrentItem IsNot Nothing Then
                        ' Both sides are turned into the numeric text of the item class, so the
                        ' late-bound Class value and the enum compare equal; non-contact items are
                        ' ignored.
                        If objInspector.CurrentItem.Class.ToString = Val(Outlook.OlObjectClass.olContact).ToString Then

                            '' Get SIDs
                            For i As Integer = objInspector.CurrentItem.UserProperties.Count To 1 Step -1
                                ' Errors for a single property, for example a Value of Nothing
                                ' making ToString fail, are swallowed so the remaining properties
                                ' are still read.
                                Try
                                    Dim objUserProperty As Outlook.UserProperty = objInspector.CurrentItem.UserProperties(i)
                                    With objUserProperty
                                        Dim strName As String = .Name
                                        Dim strValue As String = .Value.ToString.Trim

                                        If strValue.Length > 0 Then
                                            Select Case strName
                                                Case "cRMSIDA"
                                                    If strValue.Length > 0 Then
                                                        lstContactSIDs.Add(strValue)
                                                        bolHasCompany = True
                                                    End If
                                                Case "cRMSIDP"
                                                    If strValue.Length > 0 Then
                                                        lstContactSIDs.Add(strValue)
                                                        bolHasPerson = True
                                                    End If
                                            End Select
                                        End If
                                    End With
                                    ' Each UserProperty is released via DisposeObject after use.
                                    DisposeObject(objUserProperty)
                                Catch : End Try
                            Next

                            ' Only when at least one SID was found is the grid filled, the pane
                            ' opened and bolConnected set; otherwise the timer keeps retrying.
                            If lstContactSIDs.Count > 0 Then
                                Call GetContactInfo()
                                Me.RegionState = ADXRegionState.Normal

                                With grdcRMLinks.DisplayLayout
                                    .AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
                                    .GroupByBox.Hidden = True
                                End With
                                Me.bolConnected = True

                                Me.Activate()
                            End If
                        End If
                    End If
                End If

                Finally
                ' Runs even when an exception leaves the method, so IsWorking cannot stay True and
                ' block all later runs.
                objInspector = Nothing
                IsWorking = False
                End Try
            Else
                objLogger.Write("Skipped display update because already working",
                        UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_LEVEL_MESSAGE, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        End If

        ' Runs on both branches; when started by StartConnect it also runs on the worker thread
        ' after Invoke returns.
        Timer1.Enabled = Not Me.bolConnected
    End Sub

    ''' <summary>
    ''' Builds one UNION query whose SORTER column orders the parts: 1 companies, 2 persons, 3
    ''' distribution entries, 4 and 5 link tables. Every part returns the same twelve columns in the
    ''' same order, because UNION needs equal column counts and the reader below reads by position 1
    ''' to 11.
    ''' </summary>
    Private Sub GetContactInfo()
        Dim strSQL As String = String.Empty
        Dim strSIDList As String = String.Empty

        ' Guards Substring(1), which would fail on the empty list text produced by zero SIDs.
        If lstContactSIDs.Count > 0 Then
            For i As Integer = 0 To lstContactSIDs.Count - 1
                ' Each SID is quoted with inner quotes doubled and prefixed by a comma that
                ' Substring(1) later strips; SIDs A1 and O'B give ",'A1','O''B'", used as
                ' "'A1','O''B'".
                strSIDList &= ",'" & lstContactSIDs(i).Replace("'", "''") & "'"
            Next

            With objConnector.Settings
                ' Person part: joins the company for its name and builds first name plus last
                ' name, trimmed so a missing first name leaves only the last name.
                strSQL = "SELECT 2 AS [SORTER]" & vbCrLf &
                    "     , p.[" & .PERS_SID_Firma & "] AS [SID_F]" & vbCrLf &
                    "     , p.[" & .PERS_SID & "] AS [SID_P]" & vbCrLf &
                    "     , IsNULL(f.[" & .FIRM_Firma1 & "], '') AS [NAME_FIRMA]" & vbCrLf &
                    "     , LTRIM(RTRIM(IsNULL(p.[" & .PERS_Vorname & "], '') + ' ' + IsNULL(p.[" & .PERS_Name & "], ''))) AS [NAME_PERSON]"

                ' Employee columns only when PERS_REL_Emp is configured; otherwise NULL and ''
                ' placeholders keep the column count and order.
                If .PERS_REL_Emp.Trim.Length > 0 Then
                    strSQL &= vbCrLf & "     , p.[" & .PERS_REL_Emp & "] AS [SID_M]"
                    strSQL &= vbCrLf & "     , m.[" & .EMP_UserName & "] AS [NAME_USER]"
                Else
                    strSQL &= vbCrLf & "     , NULL AS [SID_M]"
                    strSQL &= vbCrLf & "     , '' AS [NAME_USER]"
                End If

                strSQL &= vbCrLf &
                    "     , NULL AS [SID_V]" & vbCrLf &
                    "     , '' AS [NAME VERTEILER]" & vbCrLf &
                    "     , '' AS [INDEX_ZUSATZABLAGE]" & vbCrLf &
                    "     , NULL AS [SID_Z]" & vbCrLf &
                    "     , '' AS [NAME ZUSATZABLAGE]" & vbCrLf &
                    "  FROM [dbo].[" & .Table_PERSONEN & "] p" & vbCrLf &
                    "  LEFT JOIN [dbo].[" & .Table_FIRMEN & "] f ON f.[" & .FIRM_SID & "] = p.[" & .PERS_SID_Firma & "]"

                ' The employee column to join on comes from GetEmpRelField for the person table
                ' and its relation field.
                If .PERS_REL_Emp.Trim.Length > 0 Then
                    strSQL &= vbCrLf &
                        "  LEFT JOIN [dbo].[" & .Table_EMP & "] m ON m.[" & GetEmpRelField(.Table_PERSONEN, .PERS_REL_Emp) & "] = p.[" & .PERS_REL_Emp & "]"
                End If

                ' Both the person and the company part filter by the same SID list, so each SID is
                ' checked against both tables whether it came from cRMSIDA or cRMSIDP.
                strSQL &= vbCrLf &
                    " WHERE (p.[" & .PERS_SID & "] IN (" & strSIDList.Substring(1) & "))" & vbCrLf &
                    "UNION " & vbCrLf &
                    "SELECT 1 AS [SORTER]" & vbCrLf &
                    "     , f.[" & .FIRM_SID & "] AS [SID_F]" & vbCrLf &
                    "     , NULL  AS [SID_P]" & vbCrLf &
                    "     , IsNULL(f.[" & .FIRM_Firma1 & "], '') AS [NAME_FIRMA]" & vbCrLf &
                    "     , '' AS [NAME_PERSON]"

                ' Same employee handling as for persons, using FIRM_REL_Emp.
                If .FIRM_REL_Emp.Trim.Length > 0 Then
                    strSQL &= vbCrLf & "     , f.[" & .FIRM_REL_Emp & "] AS [SID_M]"
                    strSQL &= vbCrLf & "     , m.[" & .EMP_UserName & "] AS [NAME_USER]"
                Else
                    strSQL &= vbCrLf & "     , NULL AS [SID_M]"
                    strSQL &= vbCrLf & "     , '' AS [NAME_USER]"
                End If

                strSQL &= vbCrLf &
                    "     , NULL AS [SID_V]" & vbCrLf &
                    "     , '' AS [NAME VERTEILER]" & vbCrLf &
                    "     , '' AS [INDEX_ZUSATZABLAGE]" & vbCrLf &
                    "     , NULL AS [SID_Z]" & vbCrLf &
                    "     , '' AS [NAME ZUSATZABLAGE]" & vbCrLf &
                    "  FROM [dbo].[" & .Table_FIRMEN & "] f"

                If .FIRM_REL_Emp.Trim.Length > 0 Then
                    strSQL &= vbCrLf &
                        "  LEFT JOIN [dbo].[" & .Table_EMP & "] m ON m.[" & GetEmpRelField(.Table_FIRMEN, .FIRM_REL_Emp) & "] = f.[" & .FIRM_REL_Emp & "]"
                End If

                strSQL &= vbCrLf &
                    " WHERE (f.[" & .FIRM_SID & "] IN (" & strSIDList.Substring(1) & ")) "

                ' Distribution part only when VERT_SID is configured. The contact's parent folder
                ' settings give a Distribution entry ID when IncludeFolder is nonzero; it is
                ' converted by GetSQLGUID and matched against zVERT_RECID_Vert. Any failure here
                ' is swallowed and the query runs without this part.
                If .VERT_SID.Trim.Length > 0 Then
                    Try
                        Dim strFolderEntryID As String = String.Empty
                        Dim ofDistributionFolder As Outlook.MAPIFolder = objInspector.CurrentItem.Parent

                        If ofDistributionFolder IsNot Nothing Then
                            With New clsFolderSettings(ofDistributionFolder.EntryID)
                                If Val(.Item("IncludeFolder")) <> 0 Then strFolderEntryID = .Item("Distribution").Trim
                            End With
                        End If

                        If strFolderEntryID.Length > 0 Then
                            strFolderEntryID = objConnector.objDb.GetSQLGUID(strFolderEntryID)
                            strSQL &= vbCrLf &
                                "UNION" & vbCrLf &
                                "SELECT 3 AS [SORTER]" & vbCrLf &
                                "     , z.[" & .zVERT_SID_Firma & "] AS [SID_F]" & vbCrLf &
                                "     , z.[" & .zVERT_SID_Pers & "] AS [SID_P]" & vbCrLf &
                                "     , '' AS [NAME_FIRMA]" & vbCrLf &
                                "     , '' AS [NAME_PERSON]" & vbCrLf &
                                "     , NULL AS [SID_M]" & vbCrLf &
                                "     , '' AS [NAME_USER]" & vbCrLf &
                                "     , v.[" & .VERT_SID & "] AS [SID_V]" & vbCrLf &
                                "     , v.[" & .VERT_Name & "] AS [NAME VERTEILER]" & vbCrLf &
                                "     , '' AS [INDEX_ZUSATZABLAGE]" & vbCrLf &
                                "     , NULL AS [SID_Z]" & vbCrLf &
                                "     , '' AS [NAME ZUSATZABLAGE]" & vbCrLf &
                                "  FROM [dbo].[" & .Table_zVERTEILER & "] z" & vbCrLf &
                                "    LEFT JOIN [dbo].[" & .Table_VERTEILER & "] v ON v.[" & .VERT_SID & "] = z.[" & .zVERT_RECID_Vert & "]"

                            ' When both flags are set, the person column wins and company SIDs are
                            ' not matched here.
                            If bolHasPerson = True Then
                                strSQL &= vbCrLf &
                                    " WHERE ([" & .zVERT_RECID_Vert & "] = " & strFolderEntryID & ")" & vbCrLf &
                                    "   AND ([" & .zVERT_SID_Pers & "] IN (" & strSIDList.Substring(1) & "))"

                            ElseIf bolHasCompany = True Then
                                strSQL &= vbCrLf &
                                    " WHERE ([" & .zVERT_RECID_Vert & "] = " & strFolderEntryID & ")" & vbCrLf &
                                    "   AND ([" & .zVERT_SID_Firma & "] IN (" & strSIDList.Substring(1) & "))"
                            End If
                        End If
                    Catch : End Try
                End If

                ' Up to ten link definitions, each used only when KOMM_SID_Link and LINK_Main_ID
                ' are set. LINK_Model 0 reads person and company columns from the main table
                ' (SORTER 4); any other value reads them from the joined sub table (SORTER 5).
                ' INDEX_ZUSATZABLAGE carries i as text so the reader can find that definition's
                ' table, view and name again.
                For i As Integer = 1 To 10
                    If .KOMM_SID_Link(i).Trim.Length > 0 AndAlso .LINK_Main_ID(i).Trim.Length > 0 Then
                        If .LINK_Model(i) = 0 Then
                            ' The display name is identifier, Info1 and Info2 joined by spaces,
                            ' with unset info columns as ''; identifier A-17 with Info1 Offer and
                            ' no Info2 gives "A-17 Offer".
                            strSQL += vbCrLf & "UNION" & vbCrLf &
                                "SELECT 4 AS [SORTER]" & vbCrLf &
                                "     , [" & .LINK_FIRMID(i) & "] AS [SID_F]" & vbCrLf &
                                "     , [" & .LINK_PERSID(i) & "] AS [SID_P]" & vbCrLf &
                                "     , '' AS [NAME_FIRMA]" & vbCrLf &
                                "     , '' AS [NAME_PERSON]" & vbCrLf &
                                "     , NULL AS [SID_M]" & vbCrLf &
                                "     , '' AS [NAME_USER]" & vbCrLf &
                                "     , NULL AS [SID_V]" & vbCrLf &
                                "     , '' AS [NAME VERTEILER]" & vbCrLf &
                                "     , '" & i.ToString & "' AS [INDEX_ZUSATZABLAGE]" & vbCrLf &
                                "     , [" & .LINK_Main_ID(i) & "] AS [SID_Z]" & vbCrLf &
                                "     , LTRIM(IsNULL(CAST([" & .LINK_Identifier(i) & "] AS nvarchar(100)), '') + ' ' + LTRIM(RTRIM(" & IIf(.LINK_Info1(i).Length > 0, "IsNULL(CAST([" & .LINK_Info1(i) & "] AS nvarchar(100)), '')", "''") & " + ' ' + " & IIf(.LINK_Info2(i).Length > 0, "IsNULL(CAST([" & .LINK_Info2(i) & "] AS nvarchar(100)), '')", "''") & "))) AS [NAME ZUSATZABLAGE]" & vbCrLf &
                                "  FROM [dbo].[" & .LINK_Main_Table(i) & "]" & vbCrLf &
                                " WHERE (([" & .LINK_PERSID(i) & "] IN (" & strSIDList.Substring(1) & "))" & vbCrLf &
                                "    OR ([" & .LINK_FIRMID(i) & "] IN (" & strSIDList.Substring(1) & ")))"

                            ' With LINK_Complete configured, only rows where that column is NULL
                            ' or 0 are returned.
                            If .LINK_Complete(i).Length > 0 Then
                                strSQL += vbCrLf & "   AND (IsNULL([" & .LINK_Complete(i) & "], 0) = 0)"
                            End If
                        Else
                            strSQL += vbCrLf & "UNION" & vbCrLf &
                                "SELECT 5 AS [SORTER]" & vbCrLf &
                                "     , z.[" & .LINK_FIRMID(i) & "] AS [SID_F]" & vbCrLf &
                                "     , z.[" & .LINK_PERSID(i) & "] AS [SID_P]" & vbCrLf &
                                "     , '' AS [NAME_FIRMA]" & vbCrLf &
                                "     , '' AS [NAME_PERSON]" & vbCrLf &
                                "     , NULL AS [SID_M]" & vbCrLf &
                                "     , '' AS [NAME_USER]" & vbCrLf &
                                "     , NULL AS [SID_V]" & vbCrLf &
                                "     , '' AS [NAME VERTEILER]" & vbCrLf &
                                "     , '" & i.ToString & "' AS [INDEX_ZUSATZABLAGE]" & vbCrLf &
                                "     , m.[" & .LINK_Main_ID(i) & "] AS [SID_Z]" & vbCrLf &
                                "     , LTRIM(IsNULL(CAST(m.[" & .LINK_Identifier(i) & "] AS nvarchar(100)), '') + ' ' + LTRIM(RTRIM(" & IIf(.LINK_Info1(i).Length > 0, "IsNULL(CAST(m.[" & .LINK_Info1(i) & "] AS nvarchar(100)), '')", "''") & " + ' ' + " & IIf(.LINK_Info2(i).Length > 0, "IsNULL(CAST(m.[" & .LINK_Info2(i) & "] AS nvarchar(100)), '')", "''") & "))) AS [NAME ZUSATZABLAGE]" & vbCrLf &
                                "  FROM [dbo].[" & .LINK_Main_Table(i) & "] m" & vbCrLf &
                                "    INNER JOIN [dbo].[" & .LINK_Sub_Table(i) & "] z ON z.[" & .LINK_Sub_MAINID(i) & "] = m.[" & .LINK_Main_ID(i) & "]" & vbCrLf &
                                " WHERE ((z.[" & .LINK_PERSID(i) & "] IN (" & strSIDList.Substring(1) & "))" & vbCrLf &
                                "    OR (z.[" & .LINK_FIRMID(i) & "] IN (" & strSIDList.Substring(1) & ")))"

                            If .LINK_Complete(i).Length > 0 Then
                                strSQL += vbCrLf & "   AND (IsNULL(m.[" & .LINK_Complete(i) & "], 0) = 0)"
                            End If
                        End If
                    End If
                Next

                ' Companies come first, then persons, distribution and link entries; order within
                ' a SORTER value is not fixed, and UNION drops fully identical rows.
                strSQL += vbCrLf & "ORDER BY [SORTER] ASC"
            End With

            ' The reader is disposed in the Finally whether the query succeeds or not.
            Dim rdrResults As New clsSQL_Reader(objConnector.objDb, 0)
            Try
                With rdrResults
                    .Get_QueryResult(strSQL, CommandBehavior.SingleResult)

                    If .ResultSet IsNot Nothing AndAlso .ResultSet.HasRows Then
                        Do While .ResultSet.Read
                            ' Columns are read by position, NULL becoming an empty string.
                            Dim strSID_Firma = IsNullOrNothing(.ResultSet.Item(1), "").ToString.Trim
                            Dim strSID_Person = IsNullOrNothing(.ResultSet.Item(2), "").ToString.Trim
                            Dim strFirmName = IsNullOrNothing(.ResultSet.Item(3), "").ToString.Trim
                            Dim strPersonName = IsNullOrNothing(.ResultSet.Item(4), "").ToString.Trim
                            Dim strSID_Emp = IsNullOrNothing(.ResultSet.Item(5), "").ToString.Trim
                            Dim strUserName = IsNullOrNothing(.ResultSet.Item(6), "").ToString.Trim
                            Dim strSID_Dist = IsNullOrNothing(.ResultSet.Item(7), "").ToString.Trim
                            Dim strDistName = IsNullOrNothing(.ResultSet.Item(8), "").ToString.Trim
                            Dim strIndex_AbX = IsNullOrNothing(.ResultSet.Item(9), "").ToString.Trim
                            Dim strSid_AbX = IsNullOrNothing(.ResultSet.Item(10), "").ToString.Trim
                            Dim strName_AbX = IsNullOrNothing(.ResultSet.Item(11), "").ToString.Trim

                            ' One result row can add up to five grid rows. Company SIDs repeat in
                            ' every person row but are added once thanks to the SID plus table
                            ' key. Each grid row holds the view (the configured view if not blank,
                            ' else the table), the caption with @target replaced, the table and
                            ' the SID.
                            If strSID_Firma.Length > 0 AndAlso strFirmName.Length > 0 AndAlso lstContactLinks.Contains(strSID_Firma & objConnector.Settings.Table_FIRMEN) = False Then
                                lstContactLinks.Add(strSID_Firma & objConnector.Settings.Table_FIRMEN)

                                cRMLinksDataSource.Rows.Add(New Object() {IIf(objConnector.Settings.cRM_CompanyView.Trim.Length > 0, objConnector.Settings.cRM_CompanyView, objConnector.Settings.Table_FIRMEN),
                                              GetCultureString("000278").Replace("@target", strFirmName),
                                              objConnector.Settings.Table_FIRMEN,
                                              strSID_Firma})
                            End If

                            If strSID_Person.Length > 0 AndAlso strPersonName.Length > 0 AndAlso lstContactLinks.Contains(strSID_Person & objConnector.Settings.Table_PERSONEN) = False Then
                                lstContactLinks.Add(strSID_Person & objConnector.Settings.Table_PERSONEN)

                                cRMLinksDataSource.Rows.Add(New Object() {IIf(objConnector.Settings.cRM_PersonView.Trim.Length > 0, objConnector.Settings.cRM_PersonView, objConnector.Settings.Table_PERSONEN),
                                              GetCultureString("000278").Replace("@target", strPersonName),
                                              objConnector.Settings.Table_PERSONEN,
                                              strSID_Person})
                            End If

                            If strSID_Emp.Length > 0 AndAlso strUserName.Length > 0 AndAlso lstContactLinks.Contains(strSID_Emp & objConnector.Settings.Table_EMP) = False Then
                                lstContactLinks.Add(strSID_Emp & objConnector.Settings.Table_EMP)

                                cRMLinksDataSource.Rows.Add(New Object() {IIf(objConnector.Settings.cRM_EmployeeView.Trim.Length > 0, objConnector.Settings.cRM_EmployeeView, objConnector.Settings.Table_EMP),
                                              GetCultureString("000279").Replace("@target", strUserName),
                                              objConnector.Settings.Table_EMP,
                                              strSID_Emp})
                            End If

                            If strSID_Dist.Length > 0 AndAlso strDistName.Length > 0 AndAlso lstContactLinks.Contains(strSID_Dist & objConnector.Settings.Table_VERTEILER) = False Then
                                lstContactLinks.Add(strSID_Dist & objConnector.Settings.Table_VERTEILER)

                                cRMLinksDataSource.Rows.Add(New Object() {IIf(objConnector.Settings.cRM_DistributionView.Trim.Length > 0, objConnector.Settings.cRM_DistributionView, objConnector.Settings.Table_VERTEILER),
                                              GetCultureString("000280").Replace("@target", strDistName),
                                              objConnector.Settings.Table_VERTEILER,
                                              strSID_Dist})
                            End If

                            If strIndex_AbX.Length > 0 AndAlso strSid_AbX.Length > 0 AndAlso strName_AbX.Length > 0 Then
                                ' Val turns the carried index back into the link definition number
                                ' used to look up its table, view and singular name.
                                Dim iIndex As Integer = Val(strIndex_AbX)

                                If lstContactLinks.Contains(strSid_AbX & objConnector.Settings.LINK_Main_Table(iIndex)) = False Then
                                    lstContactLinks.Add(strSid_AbX & objConnector.Settings.LINK_Main_Table(iIndex))
                                    cRMLinksDataSource.Rows.Add(New Object() {IIf(objConnector.Settings.cRM_LinkView(iIndex).Trim.Length > 0, objConnector.Settings.cRM_LinkView(iIndex), objConnector.Settings.LINK_Main_Table(iIndex)),
                                                                                 GetCultureString("000278").Replace("@target", objConnector.Settings.LINK_Name_Singular(iIndex) & " " & strName_AbX),
                                                                                 objConnector.Settings.LINK_Main_Table(iIndex),
                                                                                 strSid_AbX})
                                End If
                            End If
                        Loop

                    Else
                        ' An empty result is logged together with the query text.
                        objLogger.Write("No records found for query = " & strSQL,
                                UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_LEVEL_MESSAGE, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                End With

            Catch ex As Exception
                ' A failed query is logged with its SQL; rows already added stay in the grid.
                objLogger.Write(ex, "Query failed: " & strSQL, Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                rdrResults.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps the row's table name to its key column: fixed tables through their settings, employees
    ''' through GetEmpRelFieldByValue(SID), any other table by scanning the ten link definitions,
    ''' main table before sub table, first match winning. With view, key column and SID all
    ''' non-empty, GetcRXFile builds a file for the current project that ShowcRMRecord opens; an
    ''' empty file name or missing values are logged as fatal, and exceptions are logged.
    ''' </summary>
    Private Sub ShowcRMEntry(ByVal ViewName As String, ByVal TableName As String, ByVal SID As String)
        Try
            Dim strID As String = String.Empty

            ' Cases are checked in order, so if two settings hold the same table name the earlier
            ' case decides the key column.
            Select Case TableName
                Case objConnector.Settings.Table_FIRMEN
                    strID = objConnector.Settings.FIRM_SID

                Case objConnector.Settings.Table_PERSONEN
                    strID = objConnector.Settings.PERS_SID

                Case objConnector.Settings.Table_KOMMUNIKATION
                    strID = objConnector.Settings.KOMM_SID

                Case objConnector.Settings.Table_EMP
                    strID = GetEmpRelFieldByValue(SID)

                Case objConnector.Settings.Table_VERTEILER
                    strID = objConnector.Settings.VERT_SID

                Case Else
                    For i As Integer = 1 To 10
                        With objConnector.Settings
                            If TableName = .LINK_Main_Table(i) Then
                                strID = objConnector.Settings.LINK_Main_ID(i)
                                Exit For
                            ElseIf TableName = .LINK_Sub_Table(i) Then
                                strID = objConnector.Settings.LINK_Sub_ID(i)
                                Exit For
                            End If
                        End With
                    Next
            End Select

            If ViewName.Length > 0 AndAlso strID.Length > 0 AndAlso SID.Length > 0 Then
                Dim strFile As String = GetcRXFile(objConnector.Current_cRMProject_ID, ViewName, strID, SID)

                If strFile.Length > 0 Then
                    Call ShowcRMRecord(strFile)
                Else
                    objLogger.Write("Corresponding record can't be shown in cRM (CRX file creation failed)",
                            UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_FATAL, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                objLogger.Write("Corresponding record can't be shown in cRM (insufficient parameters)",
                        UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_FATAL, System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

End Class
