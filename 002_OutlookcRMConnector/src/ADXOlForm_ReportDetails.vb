' Shows, in an Outlook inspector region, the CRM records that a report, post, meeting or
' task-request item refers to, and opens one of them in the CRM when its grid row is clicked.
' ConnectReport collects the values of the item's user properties whose names begin with cRMSID,
' and GetReportInfo turns those SIDs into one SQL query over the communication table, joined to
' employee, company, person and up to ten configured link tables. Each distinct record found
' becomes a row in cRMLinksDataSource, shown grouped in the grid. The region stays hidden unless
' at least one SID is found. A mouse-up on a data row passes that row's view, table and SID to
' ShowcRMEntry, which works out the key field and opens the record through a generated CRX file.
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Public Class ADXOlForm_ReportDetails
    ''' <summary>
    ''' Filled from InspectorObj only while ConnectReport runs and reset to Nothing at its end, so
    ''' each rebuild fetches the inspector again.
    ''' </summary>
    Private objInspector As Outlook.Inspector = Nothing
    ''' <summary>
    ''' Raw SID values read from the item's cRMSID user properties; GetReportInfo turns them into
    ''' the SQL IN filter.
    ''' </summary>
    Private lstReportSIDs As New List(Of String)
    ''' <summary>
    ''' Keys that stop duplicate grid rows, each built as SID followed by table name, so the same
    ''' SID in two different tables still gives two rows.
    ''' </summary>
    Private lstReportLinks As New List(Of String)
    ''' <summary>
    ''' Set by ConnectReport to the opposite of IsFolderSynced for the item's parent folder.
    ''' </summary>
    Private bolReadOnly As Boolean = False

    ''' <summary>
    ''' The language handler runs once right away, so the first load and the column captions both
    ''' come from Language_Changed.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        Language_Changed()
    End Sub

    ''' <summary>
    ''' Rebuilds the rows before setting captions, so a language switch also refreshes the text that
    ''' comes from culture strings, such as the link descriptions.
    ''' </summary>
    Private Sub Language_Changed()
        ConnectReport()

        With grdcRMLinks.DisplayLayout.Bands(0).Columns
            .Item("Ablage").Header.Caption = modLanguage.GetCultureString("000285")
            .Item("Art").Header.Caption = modLanguage.GetCultureString("000286")
            .Item("Name").Header.Caption = modLanguage.GetCultureString("000287")
        End With
    End Sub

    ''' <summary>
    ''' The module-level event keeps a reference to this handler, so it must be removed here or
    ''' language changes would still reach a disposed form.
    ''' </summary>
    Private Sub ADXOlForm_ReportDetails_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub

    ''' <summary>
    ''' The region starts out hidden, and ConnectReport makes it visible (minimized) only when the
    ''' item carries CRM SIDs.
    ''' </summary>
    Private Sub ADXOlForm_ReportDetails_ADXBeforeFormShow() Handles MyBase.ADXBeforeFormShow
        Me.BackColor = modConnector.objOLAddinModule.ThemeBackColor
        Me.RegionState = AddinExpress.OL.ADXRegionState.Hidden

        ConnectReport()
    End Sub

    ''' <summary>
    ''' Data rows are styled blue and underlined so they look like hyperlinks, matching the
    ''' click-to-open behaviour in MouseUp.
    ''' </summary>
    Private Sub grdcRMLinks_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles grdcRMLinks.InitializeRow
        Dim appearance As Infragistics.Win.Appearance

        appearance = e.Row.Appearance
        appearance.FontData.Underline = Infragistics.Win.DefaultableBoolean.True
        appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
        appearance.FontData.SizeInPoints = 10
        appearance.ForeColor = System.Drawing.Color.Blue
    End Sub

    ''' <summary>
    ''' Group headers are bold black and forced open, so every linked record is visible without the
    ''' user expanding a group.
    ''' </summary>
    Private Sub grdcRMLinks_InitializeGroupByRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeGroupByRowEventArgs) Handles grdcRMLinks.InitializeGroupByRow
        Dim appearance As Infragistics.Win.Appearance

        appearance = e.Row.Appearance
        appearance.FontData.Underline = Infragistics.Win.DefaultableBoolean.False
        appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
        appearance.FontData.SizeInPoints = 10
        appearance.ForeColor = System.Drawing.Color.Black

        e.Row.Expanded = True
    End Sub

    ''' <summary>
    ''' The grid is read-only; cancelling edit mode leaves mouse clicks free to act as links.
    ''' </summary>
    Private Sub grdcRMLinks_BeforeEnterEditMode(ByVal sender As Object, ByVal e As CancelEventArgs) Handles grdcRMLinks.BeforeEnterEditMode
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Any failure here, including a cell value that CStr cannot convert, is swallowed so that a
    ''' click never raises an error in Outlook.
    ''' </summary>
    Private Sub grdcRMLinks_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdcRMLinks.MouseUp
        Try
            Dim ui As UIElement
            Dim uiPoint As UIElement
            Dim row As UltraGridRow

            ui = grdcRMLinks.DisplayLayout.UIElement
            ' The null-conditional calls leave row as Nothing when the click misses the grid
            ' layout or lands outside any row.
            uiPoint = ui?.ElementFromPoint(e.Location)
            row = TryCast(uiPoint?.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridRow)), Infragistics.Win.UltraWinGrid.UltraGridRow)

            If row IsNot Nothing Then
                With row
                    ' Group-by header rows have no ART/TABLE/SID cells, so only data rows open a
                    ' record.
                    If Not .IsGroupByRow Then
                        ShowcRMEntry(CStr(.Cells("ART").Value), CStr(.Cells("TABLE").Value), CStr(.Cells("SID").Value))
                    End If
                End With
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Everything is cleared and the region hidden first, so an item without SIDs, or one whose
    ''' SIDs match no records, leaves an empty hidden region rather than stale rows.
    ''' </summary>
    Private Sub ConnectReport()
        Me.RegionState = AddinExpress.OL.ADXRegionState.Hidden
        lstReportSIDs.Clear()
        lstReportLinks.Clear()
        cRMLinksDataSource.Rows.Clear()

        If objInspector Is Nothing Then
            Try
                objInspector = TryCast(Me.InspectorObj, Outlook.Inspector)
            Catch
            End Try
        End If

        ' The lowercased type name only has to occur as a substring of this comma list; other item
        ' types skip all loading.
        If (objInspector IsNot Nothing) AndAlso (objInspector.CurrentItem IsNot Nothing) AndAlso "reportitem,postitem,meetingitem,taskrequestitem".Contains(TypeName(objInspector.CurrentItem).ToLower) Then
            ' This loop runs at most once: both paths end in Exit Do, and it serves only to test
            ' the parent folder, with errors ignored.
            Do While objInspector.CurrentItem.Parent IsNot Nothing
                Try
                    Dim objParent As Outlook.MAPIFolder

                    objParent = TryCast(objInspector.CurrentItem.Parent, Outlook.MAPIFolder)
                    If objParent IsNot Nothing Then
                        bolReadOnly = Not IsFolderSynced(objParent.EntryID, "")

                        Exit Do
                    End If
                Catch
                End Try
                Exit Do
            Loop
            ' UserProperties is 1-based and is walked from Count down to 1, so SIDs are gathered
            ' in reverse property order; a property that fails to read is skipped and the rest are
            ' still read.
            For i As Integer = objInspector.CurrentItem.UserProperties.Count To 1 Step -1
                Try
                    Dim objuserProp As Outlook.UserProperty

                    objuserProp = objInspector.CurrentItem.UserProperties.Item(i)
                    If objuserProp.Name.StartsWith("cRMSID") Then
                        lstReportSIDs.Add(objuserProp.Value.ToString)
                    End If
                    DisposeObject(objuserProp)
                Catch
                End Try
            Next

            ' The grid is set up only after GetReportInfo has filled the rows. Sorting "Ablage"
            ' with groupBy True creates the Outlook-style groups, and the group box stays hidden
            ' so the user cannot change the grouping.
            If lstReportSIDs.Count > 0 Then
                GetReportInfo()

                With grdcRMLinks.DisplayLayout
                    .Bands(0).Override.GroupByRowDescriptionMask = "[caption] [value]:"
                    .AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
                    .ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
                    .GroupByBox.Hidden = True

                    .Bands(0).SortedColumns.Add("Ablage", False, True)
                End With

                ' Minimized makes the region visible only when at least one SID was found.
                Me.RegionState = AddinExpress.OL.ADXRegionState.Minimized
                Me.Activate()
            End If
        End If

        objInspector = Nothing
    End Sub

    ''' <summary>
    ''' The fixed select columns are at indexes 0 to 7, and the read loop depends on that order.
    ''' </summary>
    Private Sub GetReportInfo()
        Dim strSQL As String = String.Empty
        Dim strFilter As String = String.Empty

        If lstReportSIDs.Count > 0 Then
            ' Example: SIDs A1 and O'B give ",'A1','O''B'"; quotes are doubled for SQL, and
            ' Substring(1) later drops the leading comma.
            For i As Integer = 0 To (lstReportSIDs.Count - 1)
                strFilter &= ",'" & lstReportSIDs.Item(i).Replace("'", "''") & "'"
            Next

            With objConnector.Settings
                strSQL = "SELECT k.[" & .KOMM_SID & "]" & vbNewLine _
                    & "     , k.[" & .KOMM_REL_Emp & "]" & vbNewLine _
                    & "     , k.[" & .KOMM_SID_Firma & "]" & vbNewLine _
                    & "     , k.[" & .KOMM_SID_Pers & "]" & vbNewLine _
                    & "     , m.[" & .EMP_UserName & "]" & vbNewLine _
                    & "     , k.[" & .KOMM_Betreff & "]" & vbNewLine _
                    & "     , IsNULL(f.[" & .FIRM_Firma1 & "], '') AS [NAME_FIRMA]" & vbNewLine _
                    & "     , LTRIM(RTRIM(IsNULL(p.[" & .PERS_Vorname & "], '') + ' ' + IsNULL(p.[" & .PERS_Name & "], ''))) AS [NAME_PERSON]"

                ' Only link slots that name both a communication link column and a main ID are
                ' used. Each one adds three columns in a fixed order: the link SID, NAME_LINKi and
                ' LINK_INDEXi.
                For i As Integer = 1 To 10
                    If (.KOMM_SID_Link(i).Trim.Length > 0) AndAlso (.LINK_Main_ID(i).Trim.Length > 0) Then
                        Dim strLName As String
                        Dim strLName1 As String
                        Dim strLinkColumn As String = String.Empty

                        ' GetResultStringFormat builds the display expression for the identifier
                        ' (and Info1) column of alias lm plus the slot number; that alias is
                        ' defined by the joins added further down.
                        strLName = objConnector.objDb.GetResultStringFormat(objConnector.Settings.LINK_Main_Table(i), "lm" & i.ToString & ".[" & .LINK_Identifier(i) & "]", "dd.mm.yyyy", "x", "", 0)
                        strLName1 = objConnector.objDb.GetResultStringFormat(objConnector.Settings.LINK_Main_Table(i), "lm" & i.ToString & ".[" & .LINK_Info1(i) & "]", "dd.mm.yyyy", "x", "", 0)

                        ' The Info1 text is appended after a space only when an Info1 column is
                        ' configured and its expression is non-empty. The CAST to nvarchar lets
                        ' '+' join values that are not text.
                        If (.LINK_Info1(i).Length > 0) AndAlso (strLName1.Length > 0) Then
                            strLinkColumn = "" _
                                & vbNewLine & "     , LTRIM(RTRIM(IsNULL(CAST(" & strLName & " AS nvarchar(4000)), '') + ' ' + IsNULL(CAST(" & strLName1 & " AS nvarchar(4000)), ''))) AS [NAME_LINK" & i.ToString & "]"
                        Else
                            strLinkColumn = "" _
                                & vbNewLine & "     , LTRIM(RTRIM(IsNULL(CAST(" & strLName & " AS nvarchar(4000)), ''))) AS [NAME_LINK" & i.ToString & "]"
                        End If

                        ' LINK_INDEX holds the literal slot number i, because skipped slots mean a
                        ' column's position does not tell which slot it came from.
                        strSQL &= "" _
                            & vbNewLine & "     , k.[" & .KOMM_SID_Link(i) & "]" _
                            & vbNewLine & strLinkColumn _
                            & vbNewLine & "     , " & i.ToString & " AS [LINK_INDEX" & i.ToString & "]"
                    End If
                Next

                ' LEFT JOINs keep a communication row even when its employee, company or person is
                ' missing; those values then come back NULL and are treated as empty.
                strSQL &= "" _
                    & vbNewLine & "  FROM [dbo].[" & .Table_KOMMUNIKATION & "] k" _
                    & vbNewLine & "  LEFT JOIN [dbo].[" & .Table_EMP & "] m ON m.[" & GetEmpRelField(.Table_KOMMUNIKATION, .KOMM_REL_Emp) & "] = k.[" & .KOMM_REL_Emp & "]" _
                    & vbNewLine & "  LEFT JOIN [dbo].[" & .Table_FIRMEN & "] f ON f.[" & .FIRM_SID & "] = k.[" & .KOMM_SID_Firma & "]" _
                    & vbNewLine & "  LEFT JOIN [dbo].[" & .Table_PERSONEN & "] p ON p.[" & .PERS_SID & "] = k.[" & .KOMM_SID_Pers & "]"

                For i As Integer = 1 To 10
                    If (.KOMM_SID_Link(i).Trim.Length > 0) AndAlso (.LINK_Main_ID(i).Trim.Length > 0) Then
                        ' Model 0 joins the main table directly on the link SID. Any other model
                        ' first joins the sub table on the link SID, then reaches the main table
                        ' through the sub table's main-ID column.
                        If .LINK_Model(i) = 0 Then
                            Dim strAlias As String = "lm" & i.ToString
                            strSQL &= vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Main_Table(i) & "] " & strAlias & " ON " & strAlias & ".[" & .LINK_Main_ID(i) & "] = k.[" & .KOMM_SID_Link(i) & "]"
                        Else
                            Dim strAlias1 As String = "ls" & i.ToString
                            Dim strAlias2 As String = "lm" & i.ToString

                            strSQL &= vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Sub_Table(i) & "] " & strAlias1 & " ON " & strAlias1 & ".[" & .LINK_Sub_ID(i) & "] = k.[" & .KOMM_SID_Link(i) & "]"
                            strSQL &= vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Main_Table(i) & "] " & strAlias2 & " ON " & strAlias2 & ".[" & .LINK_Main_ID(i) & "] = " & strAlias1 & ".[" & .LINK_Sub_MAINID(i) & "]"
                        End If
                    End If
                Next

                strSQL &= "" _
                    & vbNewLine & " WHERE (k.[" & .KOMM_SID & "] IN (" & strFilter.Substring(1) & "))"
            End With

            ' intCounter numbers each result row and is written as the first value of the fixed
            ' rows, one number for each communication record.
            Dim intCounter As Integer = 0
            Dim objSQL_Reader As New clsSQL_Reader(objConnector.objDb, 0)

            Try
                objSQL_Reader.Get_QueryResult(strSQL, CommandBehavior.SingleResult)
                With objSQL_Reader
                    If (.ResultSet IsNot Nothing) AndAlso (.ResultSet.HasRows) Then
                        Do While .ResultSet.Read
                            Dim strFirmaSID As String
                            Dim strPersonSID As String
                            Dim strEmployeeSID As String
                            Dim strKommSID As String
                            Dim strEmployeeName As String
                            Dim strKommSubject As String
                            Dim strFirmaName As String
                            Dim strPersonName As String
                            Dim strLinkSID As String
                            Dim strLinkName As String
                            Dim iLinkIndex As Integer
                            Dim iLinkNo As Integer

                            intCounter += 1

                            strKommSID = IsNullOrNothing(.ResultSet(0), String.Empty).ToString.Trim
                            strEmployeeSID = IsNullOrNothing(.ResultSet(1), String.Empty).ToString.Trim
                            strFirmaSID = IsNullOrNothing(.ResultSet(2), String.Empty).ToString.Trim
                            strPersonSID = IsNullOrNothing(.ResultSet(3), String.Empty).ToString.Trim
                            strEmployeeName = IsNullOrNothing(.ResultSet(4), String.Empty).ToString.Trim
                            strKommSubject = IsNullOrNothing(.ResultSet(5), String.Empty).ToString.Trim
                            strFirmaName = IsNullOrNothing(.ResultSet(6), String.Empty).ToString.Trim
                            strPersonName = IsNullOrNothing(.ResultSet(7), String.Empty).ToString.Trim

                            ' Each of the four fixed entries is added only for a non-empty SID not
                            ' already in lstReportLinks. The row uses the configured CRM view when
                            ' one is set, otherwise the table name, which MouseUp later passes to
                            ' ShowcRMEntry.
                            If (strKommSID.Length > 0) AndAlso (Not lstReportLinks.Contains(strKommSID & objConnector.Settings.Table_KOMMUNIKATION)) Then
                                lstReportLinks.Add(strKommSID & objConnector.Settings.Table_KOMMUNIKATION)
                                cRMLinksDataSource.Rows.Add(New Object() {intCounter.ToString, IIf(objConnector.Settings.cRM_CommView.Trim.Length > 0, objConnector.Settings.cRM_CommView, objConnector.Settings.Table_KOMMUNIKATION), GetCultureString("000288"), objConnector.Settings.Table_KOMMUNIKATION, strKommSID})
                            End If

                            If (strPersonSID.Length > 0) AndAlso (Not lstReportLinks.Contains(strPersonSID & objConnector.Settings.Table_PERSONEN)) Then
                                lstReportLinks.Add(strPersonSID & objConnector.Settings.Table_PERSONEN)
                                cRMLinksDataSource.Rows.Add(New Object() {intCounter.ToString, IIf(objConnector.Settings.cRM_PersonView.Trim.Length > 0, objConnector.Settings.cRM_PersonView, objConnector.Settings.Table_PERSONEN), GetCultureString("000278").Replace("@target", strPersonName), objConnector.Settings.Table_PERSONEN, strPersonSID})
                            End If

                            If (strFirmaSID.Length > 0) AndAlso (Not lstReportLinks.Contains(strFirmaSID & objConnector.Settings.Table_FIRMEN)) Then
                                lstReportLinks.Add(strFirmaSID & objConnector.Settings.Table_FIRMEN)
                                cRMLinksDataSource.Rows.Add(New Object() {intCounter.ToString, IIf(objConnector.Settings.cRM_CompanyView.Trim.Length > 0, objConnector.Settings.cRM_CompanyView, objConnector.Settings.Table_FIRMEN), GetCultureString("000278").Replace("@target", strFirmaName), objConnector.Settings.Table_FIRMEN, strFirmaSID})
                            End If

                            If (strEmployeeSID.Length > 0) AndAlso (Not lstReportLinks.Contains(strEmployeeSID & objConnector.Settings.Table_EMP)) Then
                                lstReportLinks.Add(strEmployeeSID & objConnector.Settings.Table_EMP)
                                cRMLinksDataSource.Rows.Add(New Object() {intCounter.ToString, IIf(objConnector.Settings.cRM_EmployeeView.Trim.Length > 0, objConnector.Settings.cRM_EmployeeView, objConnector.Settings.Table_EMP), GetCultureString("000279").Replace("@target", strEmployeeName), objConnector.Settings.Table_EMP, strEmployeeSID})
                            End If

                            ' On iteration k, iLinkIndex is 2k+5, so the fields read are 3k+5,
                            ' 3k+6 and 3k+7; for example k=1 reads 8, 9, 10 and k=2 reads 11, 12,
                            ' 13. The FieldCount test ends reading once the triples added by the
                            ' SQL builder run out.
                            iLinkIndex = 7
                            For k As Integer = 1 To 10
                                If .ResultSet.FieldCount >= (iLinkIndex + 2 + k) Then
                                    strLinkSID = IsNullOrNothing(.ResultSet(iLinkIndex + k), String.Empty).ToString.Trim
                                    strLinkName = IsNullOrNothing(.ResultSet(iLinkIndex + 1 + k), String.Empty).ToString.Trim
                                    ' iLinkNo is the settings slot stored in LINK_INDEX, not the
                                    ' loop counter k, so the table and view lookups below use the
                                    ' slot that built these columns.
                                    iLinkNo = CInt(IsNullOrNothing(.ResultSet(iLinkIndex + 2 + k), 0))

                                    iLinkIndex += 2
                                    If strLinkSID.Length > 0 Then
                                        Dim strTable As String = String.Empty
                                        Dim strView As String = String.Empty

                                        ' The model decides whether the SID belongs to the main
                                        ' table or to the sub table, which matches the join the
                                        ' query used for that slot.
                                        If objConnector.Settings.LINK_Model(iLinkNo) = 0 Then
                                            strTable = objConnector.Settings.LINK_Main_Table(iLinkNo)
                                            strView = objConnector.Settings.cRM_LinkView(iLinkNo)
                                        Else
                                            strTable = objConnector.Settings.LINK_Sub_Table(iLinkNo)
                                            strView = objConnector.Settings.cRM_LinkSubView(iLinkNo)
                                        End If

                                        ' With no CRM view configured, the table name serves as
                                        ' the view, in the same way as the fixed entries.
                                        If strView.Length = 0 Then strView = strTable
                                        If Not lstReportLinks.Contains(strLinkSID & strTable) Then
                                            lstReportLinks.Add(strLinkSID & strTable)
                                            cRMLinksDataSource.Rows.Add(New Object() {"an " & objConnector.Settings.LINK_Name_Singular(iLinkNo), strView, strLinkName, strTable, strLinkSID})
                                        End If
                                    End If
                                End If
                            Next
                        Loop
                    Else
                        ' An empty result is only logged at info level, together with the full
                        ' SQL; the grid keeps whatever was added before, which after
                        ' ConnectReport's clear is nothing.
                        objLogger.Write("No records found (SQL = " & strSQL & ")",
                                        UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO,
                                        System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                                        System.Reflection.MethodBase.GetCurrentMethod.Name,
                                        System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                End With
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                ' The reader is disposed whether the query succeeds or throws.
                objSQL_Reader.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' ViewName, TableName and SID come straight from the clicked row's ART, TABLE and SID cells.
    ''' </summary>
    Private Sub ShowcRMEntry(ByVal ViewName As String, ByVal TableName As String, ByVal SID As String)
        Try
            Dim strRelField As String = String.Empty

            ' Select Case compares against the configured table names in order, so if two settings
            ' hold the same table name, the first matching case decides the key field.
            Select Case TableName
                Case objConnector.Settings.Table_FIRMEN
                    strRelField = objConnector.Settings.FIRM_SID

                Case objConnector.Settings.Table_PERSONEN
                    strRelField = objConnector.Settings.PERS_SID

                Case objConnector.Settings.Table_KOMMUNIKATION
                    strRelField = objConnector.Settings.KOMM_SID

                Case objConnector.Settings.Table_EMP
                    strRelField = GetEmpRelFieldByValue(SID)

                ' Link tables are matched slot by slot from 1 to 10, checking the main table
                ' before the sub table in each slot; the first match wins, and no match leaves
                ' strRelField empty.
                Case Else
                    For i As Integer = 1 To 10
                        With objConnector.Settings
                            If TableName = .LINK_Main_Table(i) Then
                                strRelField = objConnector.Settings.LINK_Main_ID(i)
                                Exit For
                            End If

                            If TableName = .LINK_Sub_Table(i) Then
                                strRelField = objConnector.Settings.LINK_Sub_ID(i)
                                Exit For
                            End If
                        End With
                    Next
            End Select

            ' The view, key field and SID must all be non-empty; otherwise nothing is opened and
            ' an error is logged.
            If (ViewName.Length > 0) AndAlso (strRelField.Length > 0) AndAlso (SID.Length > 0) Then
                Dim strFile As String

                ' GetcRXFile returns an empty string when it fails, and that case is logged rather
                ' than opened.
                strFile = GetcRXFile(objConnector.Current_cRMProject_ID, ViewName, strRelField, SID)
                If strFile.Length > 0 Then
                    ShowcRMRecord(strFile)
                Else
                    objLogger.Write("Corresponding record can't be shown in cRM (CRX file creation failed)",
                                    UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR,
                                    System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                                    System.Reflection.MethodBase.GetCurrentMethod.Name,
                                    System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                objLogger.Write("Corresponding record can't be shown in cRM (insufficient parameters)",
                                UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR,
                                System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name,
                                System.Reflection.MethodBase.GetCurrentMethod.Name,
                                System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub
End Class
