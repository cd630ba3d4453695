' Shows, in an Outlook inspector pane, the cRM records linked to the open mail. ConnectMail is the
' entry point: it clears all state, collects IDs from the mail's user properties whose names start
' with "cRMSID" and, if any are found, calls GetMailInfo and sets up the grid. GetMailInfo builds
' and runs one SQL query over the communication table, joined to employee, company, person and up
' to ten configured link tables. For each returned mail it adds one grid row per distinct record
' and, through AddApptsTasks, rows for related appointments and tasks. Clicking a data row opens
' that record through ShowcRMEntry. The collected lists are also passed to the assign dialog.
Imports System.ComponentModel

Public Class ADXOlForm_MailDetails
    ''' <summary>
    ''' Subscribes to the shared LanguageChanged event, then calls the handler once so captions and
    ''' grid rows are localized from the start.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed

        ' Language changes
        Language_Changed()
    End Sub

    Private Sub ADXOlForm_MailDetails_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Detaches from the module-level event; otherwise the event would keep a reference to this
        ' disposed form and keep calling into it on every language change.
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub

    Private Sub Language_Changed()
        ' Language changes
        btnApptTaskDlg.Text = GetCultureString("000281")
        ' Reloads the rows first, because the row captions come from GetCultureString and must be
        ' rebuilt in the new language. The header captions below expect band 0 to contain columns
        ' named "Ablage", "Art" and "Name".
        ConnectMail()
        With grdcRMLinks.DisplayLayout.Bands(0).Columns
            .Item("Ablage").Header.Caption = GetCultureString("000285")
            .Item("Art").Header.Caption = GetCultureString("000286")
            .Item("Name").Header.Caption = GetCultureString("000287")
        End With
    End Sub

    Private Sub ADXOlForm_MailDetails_ADXBeforeFormShow() Handles Me.ADXBeforeFormShow
        ' Theme changes
        Me.BackColor = objOLAddinModule.ThemeBackColor
        ' Starts hidden; ConnectMail sets the region to Minimized only when the mail carries at
        ' least one cRM ID, so mails without links never show the pane.
        Me.RegionState = AddinExpress.OL.ADXRegionState.Hidden
        ConnectMail()
    End Sub

    ''' <summary>
    ''' Inspector of the hosting Outlook window, held only during a call: ConnectMail and the button
    ''' handler set it back to Nothing when they finish.
    ''' </summary>
    Private objInspector As Outlook.Inspector = Nothing
    ''' <summary>
    ''' Values of the mail's "cRMSID*" user properties, which are the communication SIDs used in the
    ''' query's IN list.
    ''' </summary>
    Private lstMailSIDs As New List(Of String)
    ''' <summary>
    ''' Keys in the form "SID#TableName" for every record already added to the grid; used to skip
    ''' duplicate rows and handed to the assign dialog.
    ''' </summary>
    Private lstMailLinks As New List(Of String)
    ''' <summary>
    ''' One clsMailDumpInfo per communication row returned by GetMailInfo, handed to the assign
    ''' dialog.
    ''' </summary>
    Private lstMailDumps As New List(Of clsMailDumpInfo)


    ''' <summary>
    ''' Styles data rows like hyperlinks (underlined, blue) because a click on a row opens the
    ''' record.
    ''' </summary>
    Private Sub grdcRMLinks_InitializeRow(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles grdcRMLinks.InitializeRow
        Dim app As Infragistics.Win.Appearance = e.Row.Appearance
        app.FontData.Underline = Infragistics.Win.DefaultableBoolean.True
        app.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
        app.FontData.SizeInPoints = 10
        app.ForeColor = Color.Blue
    End Sub

    Private Sub grdcRMLinks_InitializeGroupByRow(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeGroupByRowEventArgs) Handles grdcRMLinks.InitializeGroupByRow
        Dim app As Infragistics.Win.Appearance = e.Row.Appearance
        app.FontData.Underline = Infragistics.Win.DefaultableBoolean.False
        app.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
        app.FontData.SizeInPoints = 10
        app.ForeColor = Color.Black
        ' Group rows are bold and forced open, since the group-by box is hidden and the user has
        ' no other way to expand them.
        e.Row.Expanded = True
    End Sub

    Private Sub grdcRMLinks_BeforeEnterEditMode(sender As Object, e As CancelEventArgs) Handles grdcRMLinks.BeforeEnterEditMode
        ' The grid is read-only; cancelling edit mode makes clicks reach MouseUp as plain
        ' selections.
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Hit-tests the mouse position to find the row under the cursor. Any exception is swallowed,
    ''' so a failed click does nothing.
    ''' </summary>
    Private Sub grdcRMLinks_MouseUp(sender As Object, e As MouseEventArgs) Handles grdcRMLinks.MouseUp
        Try
            ' Launch cRM record
            Dim dlUIElement As Infragistics.Win.UIElement = grdcRMLinks.DisplayLayout.UIElement
            If Not dlUIElement Is Nothing Then
                Dim objElem As Infragistics.Win.UIElement = dlUIElement.ElementFromPoint(e.Location)
                If Not objElem Is Nothing Then
                    Dim objRow As Infragistics.Win.UltraWinGrid.UltraGridRow = TryCast(objElem.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridRow)), Infragistics.Win.UltraWinGrid.UltraGridRow)
                    If Not objRow Is Nothing Then
                        With objRow
                            ' Group-by rows carry no record data, so only data rows launch a
                            ' record; the ART cell supplies the view name, followed by the table
                            ' name and the SID.
                            If Not .IsGroupByRow Then
                                ShowcRMEntry(CStr(.Cells("ART").Value), CStr(.Cells("TABLE").Value), CStr(.Cells("SID").Value))
                            End If
                        End With
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub ConnectMail()

        ' All four collections are rebuilt from scratch on every call, so repeated calls (language
        ' change, before show, after the dialog) never accumulate rows.
        lstMailSIDs.Clear()
        lstMailLinks.Clear()
        lstMailDumps.Clear()
        cRMLinksDataSource.Rows.Clear()

        If objInspector Is Nothing Then
            Try
                ' InspectorObj may not be an Inspector or may throw; either way objInspector stays
                ' Nothing and nothing is loaded.
                objInspector = TryCast(Me.InspectorObj, Outlook.Inspector)
            Catch
            End Try
        End If

        If Not objInspector Is Nothing Then
            If Not objInspector.CurrentItem Is Nothing AndAlso _
               TypeName(objInspector.CurrentItem).ToLower() = "mailitem" Then
                ' Outlook collections are 1-based, so the loop runs from Count down to 1. Every
                ' property whose name starts with "cRMSID" contributes its value, so one mail can
                ' reference several communication records. SIDs end up in reverse property order.
                For c As Integer = objInspector.CurrentItem.UserProperties.Count To 1 Step -1
                    Try
                        ' Each property is read inside its own Try, so one unreadable property is
                        ' skipped without stopping the loop.
                        Dim objUserProp As Outlook.UserProperty = objInspector.CurrentItem.UserProperties.Item(c)
                        If objUserProp.Name.StartsWith("cRMSID") Then
                            lstMailSIDs.Add(objUserProp.Value.ToString())
                        End If
                        ' Releases the COM reference to each property as soon as it has been read.
                        modStandard.DisposeObject(objUserProp)
                    Catch
                    End Try
                Next

                If lstMailSIDs.Count > 0 Then
                    GetMailInfo()
                    ' Groups the grid Outlook-style and sorts it on "Ablage", the first value of
                    ' each data-source row. That value is the mail's row number for mail, person,
                    ' company, employee and appointment/task rows, and a link-type label for link
                    ' rows.
                    With grdcRMLinks.DisplayLayout
                        .Bands(0).Override.GroupByRowDescriptionMask = "[caption] [value]:"
                        .AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
                        .ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
                        .GroupByBox.Hidden = True
                        .Bands(0).SortedColumns.Add("Ablage", False, True)
                    End With
                    ' The button is shown under the same setting that makes GetMailInfo call
                    ' AddApptsTasks.
                    btnApptTaskDlg.Visible = objConnector.Settings.KOMM_RECID_KOMM.Length > 0
                    Me.RegionState = AddinExpress.OL.ADXRegionState.Minimized
                    Me.Activate()
                End If
            End If
        End If

        ' Drops the inspector reference so the next call fetches it again from the current window.
        objInspector = Nothing

    End Sub

    Private Sub GetMailInfo()

        Dim strSQL As String = String.Empty
        Dim strMails As String = String.Empty

        ' Without IDs no query is built and the grid stays empty.
        If lstMailSIDs.Count > 0 Then

            For i As Integer = 0 To lstMailSIDs.Count - 1
                ' Each SID is quoted, with embedded single quotes doubled, and prefixed by a
                ' comma. For example, A and O'B give ",'A','O''B'"; the leading comma is removed
                ' with Substring(1) in the WHERE clause.
                strMails &= ",'" & lstMailSIDs(i).Replace("'", "''") & "'"
            Next

            With objConnector.Settings
                ' Columns 0 to 7 are read by position in the reader loop, so their order here must
                ' match those reads.
                strSQL = "SELECT k." & ToFieldBracket(.KOMM_SID) & vbNewLine & _
                         "     , k." & ToFieldBracket(.KOMM_REL_Emp) & " AS [SID_M]" & vbNewLine & _
                         "     , k." & ToFieldBracket(.KOMM_SID_Firma) & " AS [SID_C]" & vbNewLine & _
                         "     , k." & ToFieldBracket(.KOMM_SID_Pers) & " AS [SID_P]" & vbNewLine & _
                         "     , m." & ToFieldBracket(.EMP_UserName) & " AS [NAME_USER]" & vbNewLine & _
                         "     , k." & ToFieldBracket(.KOMM_Betreff) & " AS [BETREFF]" & vbNewLine & _
                         "     , IsNULL(f." & ToFieldBracket(.FIRM_Firma1) & ", '') AS [NAME_FIRMA]" & vbNewLine & _
                         "     , LTRIM(RTRIM(IsNULL(p." & ToFieldBracket(.PERS_Vorname) & ", '') + ' ' + IsNULL(p." & ToFieldBracket(.PERS_Name) & ", ''))) AS [NAME_PERSON]"
                ' Each link index i with both a communication link field and a main ID configured
                ' adds three consecutive columns: the link SID, NAME_LINKi and LINK_INDEXi. These
                ' columns follow the eight base columns, in ascending order of i.
                For i As Integer = 1 To 10
                    If .KOMM_SID_Link(i).Trim.Length > 0 AndAlso .LINK_Main_ID(i).Trim.Length > 0 Then
                        ' Display text for a link comes from the Identifier field and, if
                        ' configured, the Info1 field, both formatted through
                        ' GetResultStringFormat. The two values are cast to nvarchar(4000) and
                        ' joined by a space, and nulls become empty strings.
                        Dim strFirstLinkField As String = objConnector.objDb.GetResultStringFormat(objConnector.Settings.LINK_Main_Table(i), "lm" & i.ToString & "." & ToFieldBracket(.LINK_Identifier(i)), "dd.mm.yyyy", "x", "", 0)
                        Dim strSecndLinkField As String = objConnector.objDb.GetResultStringFormat(objConnector.Settings.LINK_Main_Table(i), "lm" & i.ToString & "." & ToFieldBracket(.LINK_Info1(i)), "dd.mm.yyyy", "x", "", 0)
                        Dim strSecndLinkQuery As String = String.Empty
                        If .LINK_Info1(i).Length > 0 AndAlso strSecndLinkField.Length > 0 Then
                            strSecndLinkQuery = vbNewLine & "     , LTRIM(RTRIM(IsNULL(CAST(" & strFirstLinkField & " AS nvarchar(4000)), '') + ' ' + IsNULL(CAST(" & strSecndLinkField & " AS nvarchar(4000)), ''))) AS [NAME_LINK" & i.ToString & "]"
                        Else
                            strSecndLinkQuery = vbNewLine & "     , LTRIM(RTRIM(IsNULL(CAST(" & strFirstLinkField & " AS nvarchar(4000)), ''))) AS [NAME_LINK" & i.ToString & "]"
                        End If
                        strSQL &= vbNewLine & _
                                  "     , k." & ToFieldBracket(.KOMM_SID_Link(i)) & vbNewLine & _
                                   strSecndLinkQuery & vbNewLine & _
                                  "     , " & i.ToString & " AS [LINK_INDEX" & i.ToString & "]"
                    End If
                Next
                ' LEFT JOINs keep the mail row even when its employee, company or person is
                ' missing; those names then come back as null or empty.
                strSQL &= vbNewLine & _
                          "  FROM " & ToTableBracket(.Table_KOMMUNIKATION) & " k" & vbNewLine & _
                          "  LEFT JOIN " & ToTableBracket(.Table_EMP) & " m ON m." & ToFieldBracket(GetEmpRelField(.Table_KOMMUNIKATION, .KOMM_REL_Emp)) & " = k." & ToFieldBracket(.KOMM_REL_Emp) & vbNewLine & _
                          "  LEFT JOIN " & ToTableBracket(.Table_FIRMEN) & " f ON f." & ToFieldBracket(.FIRM_SID) & " = k." & ToFieldBracket(.KOMM_SID_Firma) & vbNewLine & _
                          "  LEFT JOIN " & ToTableBracket(.Table_PERSONEN) & " p ON p." & ToFieldBracket(.PERS_SID) & " = k." & ToFieldBracket(.KOMM_SID_Pers)
                For i As Integer = 1 To 10
                    If .KOMM_SID_Link(i).Trim.Length > 0 AndAlso .LINK_Main_ID(i).Trim.Length > 0 Then
                        ' Both link models create the alias lm{i} that the SELECT refers to. Model
                        ' 0 joins the main table directly on the communication link field. Any
                        ' other model joins the sub table ls{i} on that field, then the main table
                        ' through the sub table's main ID field.
                        If .LINK_Model(i) = 0 Then
                            ' model "Main only"
                            Dim strMainAliasName As String = "lm" & i.ToString
                            strSQL &= vbNewLine & _
                                      "  LEFT JOIN " & ToTableBracket(.LINK_Main_Table(i)) & " " & strMainAliasName & " ON " & strMainAliasName & "." & ToFieldBracket(.LINK_Main_ID(i)) & " = k." & ToFieldBracket(.KOMM_SID_Link(i))
                        Else
                            ' model "Main & Sub"
                            Dim strSubAliasName As String = "ls" & i.ToString
                            Dim strMainAliasName As String = "lm" & i.ToString
                            strSQL &= vbNewLine & _
                                      "  LEFT JOIN " & ToTableBracket(.LINK_Sub_Table(i)) & " " & strSubAliasName & " ON " & strSubAliasName & "." & ToFieldBracket(.LINK_Sub_ID(i)) & " = k." & ToFieldBracket(.KOMM_SID_Link(i))
                            strSQL &= vbNewLine & _
                                      "  LEFT JOIN " & ToTableBracket(.LINK_Main_Table(i)) & " " & strMainAliasName & " ON " & strMainAliasName & "." & ToFieldBracket(.LINK_Main_ID(i)) & " = " & strSubAliasName & "." & ToFieldBracket(.LINK_Sub_MAINID(i))
                        End If
                    End If
                Next
                strSQL &= vbNewLine & _
                          " WHERE (k." & ToFieldBracket(.KOMM_SID) & " IN (" & strMails.Substring(1) & "))"

            End With

            Dim objReader As clsSQL_Reader = New clsSQL_Reader(objConnector.objDb)

            Try

                ' The complete SQL is logged at debug level before it runs.
                objLogger.Write("Retrieving mail details (SQL = " & strSQL & ")", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                objReader.Get_QueryResult(strSQL)

                With objReader
                    Dim intMailRowIndex As Integer = 0
                    If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                        While .ResultSet.Read
                            ' Numbers each returned communication row from 1. All records found
                            ' for that mail are grouped under this number.
                            intMailRowIndex += 1
                            ' cRM Communication record
                            Dim strSID_KOMM As String = IsNullOrNothing(.ResultSet.Item(0), "").ToString().Trim()
                            Dim strSID_USER As String = IsNullOrNothing(.ResultSet.Item(1), "").ToString().Trim()
                            Dim strSID_CMPY As String = IsNullOrNothing(.ResultSet.Item(2), "").ToString().Trim()
                            Dim strSID_PERS As String = IsNullOrNothing(.ResultSet.Item(3), "").ToString().Trim()
                            Dim strName_User As String = IsNullOrNothing(.ResultSet.Item(4), "").ToString().Trim()
                            Dim strBetreff As String = IsNullOrNothing(.ResultSet.Item(5), "").ToString().Trim()
                            Dim strName_Cmpy As String = IsNullOrNothing(.ResultSet.Item(6), "").ToString().Trim()
                            Dim strName_Pers As String = IsNullOrNothing(.ResultSet.Item(7), "").ToString().Trim()
                            lstMailDumps.Add(New clsMailDumpInfo(strSID_KOMM, strBetreff, strSID_CMPY, strSID_PERS, strSID_USER, strName_Cmpy, "", strName_Pers, "", "", "", ""))
                            ' The "SID#Table" key makes a record appear only once even when
                            ' several mails reference it; it stays in the group of the first mail
                            ' that returned it.
                            If strSID_KOMM.Length > 0 AndAlso Not lstMailLinks.Contains(strSID_KOMM & "#" & objConnector.Settings.Table_KOMMUNIKATION) Then
                                lstMailLinks.Add(strSID_KOMM & "#" & objConnector.Settings.Table_KOMMUNIKATION)
                                ' Each data-source row holds five values: group key, view name
                                ' (the configured view, else the table), caption, table name and
                                ' SID. ShowcRMEntry later reads the last three by cell name.
                                Me.cRMLinksDataSource.Rows.Add(New Object() _
                                    {intMailRowIndex.ToString, _
                                     IIf(objConnector.Settings.cRM_CommView.Trim.Length > 0, objConnector.Settings.cRM_CommView, objConnector.Settings.Table_KOMMUNIKATION), _
                                     GetCultureString("000283"), _
                                     objConnector.Settings.Table_KOMMUNIKATION, _
                                     strSID_KOMM})
                            End If
                            ' cRM Person record
                            If strSID_PERS.Length > 0 AndAlso Not lstMailLinks.Contains(strSID_PERS & "#" & objConnector.Settings.Table_PERSONEN) Then
                                lstMailLinks.Add(strSID_PERS & "#" & objConnector.Settings.Table_PERSONEN)
                                Me.cRMLinksDataSource.Rows.Add(New Object() _
                                    {intMailRowIndex.ToString, _
                                     IIf(objConnector.Settings.cRM_PersonView.Trim.Length > 0, objConnector.Settings.cRM_PersonView, objConnector.Settings.Table_PERSONEN), _
                                     GetCultureString("000278").Replace("@target", strName_Pers), _
                                     objConnector.Settings.Table_PERSONEN, _
                                     strSID_PERS})
                            End If
                            ' cRM Company record
                            If strSID_CMPY.Length > 0 AndAlso Not lstMailLinks.Contains(strSID_CMPY & "#" & objConnector.Settings.Table_FIRMEN) Then
                                lstMailLinks.Add(strSID_CMPY & "#" & objConnector.Settings.Table_FIRMEN)
                                Me.cRMLinksDataSource.Rows.Add(New Object() _
                                    {intMailRowIndex.ToString, _
                                     IIf(objConnector.Settings.cRM_CompanyView.Trim.Length > 0, objConnector.Settings.cRM_CompanyView, objConnector.Settings.Table_FIRMEN), _
                                     GetCultureString("000278").Replace("@target", strName_Cmpy), _
                                     objConnector.Settings.Table_FIRMEN, _
                                     strSID_CMPY})
                            End If
                            ' cRM employee record
                            If strSID_USER.Length > 0 AndAlso Not lstMailLinks.Contains(strSID_USER & "#" & objConnector.Settings.Table_EMP) Then
                                lstMailLinks.Add(strSID_USER & "#" & objConnector.Settings.Table_EMP)
                                Me.cRMLinksDataSource.Rows.Add(New Object() _
                                    {intMailRowIndex.ToString, _
                                     IIf(objConnector.Settings.cRM_EmployeeView.Trim.Length > 0, objConnector.Settings.cRM_EmployeeView, objConnector.Settings.Table_EMP), _
                                     GetCultureString("000279").Replace("@target", strName_User), _
                                     objConnector.Settings.Table_EMP, _
                                     strSID_USER})
                            End If

                            ' Possible link(s)
                            Dim intLinkFieldOffset As Integer = 7
                            ' k counts link column groups present in the result, not the settings
                            ' index. offset starts at 7 and grows by 2 per group: k=1 reads
                            ' columns 8, 9, 10, and k=2 reads 11, 12, 13. With eight base columns
                            ' and n link groups FieldCount is 8+3n, so the check lets exactly k =
                            ' 1 to n through.
                            For k As Integer = 1 To 10
                                If .ResultSet.FieldCount >= (intLinkFieldOffset + 2 + k) Then
                                    Dim strSID_Link As String = IsNullOrNothing(.ResultSet.Item(intLinkFieldOffset + k), "").ToString().Trim
                                    Dim strNAME_Link As String = IsNullOrNothing(.ResultSet.Item(intLinkFieldOffset + 1 + k), "").ToString().Trim
                                    ' The settings index comes from the LINK_INDEX column, because
                                    ' skipped link slots make it differ from k. For example, if
                                    ' only links 2 and 5 are configured, k=1 reads link 2.
                                    Dim intLinkIndex As Integer = IsNullOrNothing(.ResultSet.Item(intLinkFieldOffset + 2 + k), 0)
                                    intLinkFieldOffset += 2
                                    If strSID_Link.Length > 0 Then
                                        Dim strTable As String = String.Empty
                                        Dim strView As String = String.Empty
                                        ' Chooses the table and view that match the link model
                                        ' used in the join: the main table for model 0, otherwise
                                        ' the sub table.
                                        If objConnector.Settings.LINK_Model(intLinkIndex) = 0 Then
                                            strTable = objConnector.Settings.LINK_Main_Table(intLinkIndex)
                                            strView = objConnector.Settings.cRM_LinkView(intLinkIndex)
                                        Else
                                            strTable = objConnector.Settings.LINK_Sub_Table(intLinkIndex)
                                            strView = objConnector.Settings.cRM_LinkSubView(intLinkIndex)
                                        End If
                                        If strView.Length = 0 Then
                                            strView = strTable
                                        End If
                                        If Not lstMailLinks.Contains(strSID_Link & "#" & strTable) Then
                                            lstMailLinks.Add(strSID_Link & "#" & strTable)
                                            ' Link rows are grouped by a label plus the link's
                                            ' singular name rather than by mail number, so links
                                            ' from all mails of the same type share one group.
                                            Me.cRMLinksDataSource.Rows.Add(New Object() _
                                                {GetCultureString("000284") & " " & objConnector.Settings.LINK_Name_Singular(intLinkIndex), _
                                                 strView, _
                                                 strNAME_Link, _
                                                 strTable, _
                                                 strSID_Link})
                                        End If
                                    End If
                                End If
                            Next

                            If objConnector.Settings.KOMM_RECID_KOMM.Length > 0 Then
                                ' AddApptsTasks puts SID_Mail into its WHERE clause without adding
                                ' quotes, so the value passed here must already be in SQL literal
                                ' form.
                                AddApptsTasks(objConnector.objDb.GetSQLGUID(strSID_KOMM), intMailRowIndex)
                            End If

                        End While
                    Else
                        objLogger.Write("No records found for query = " & strSQL, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                    End If
                End With

            Catch ex As Exception
                ' A failure is logged. Rows added before the exception stay in the grid.
                objLogger.Write(ex, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            Finally
                ' The reader is disposed whether the query succeeded or failed.
                objReader.Dispose()
            End Try

        End If

    End Sub

    Private Sub btnApptTaskDlg_Click(sender As Object, e As EventArgs) Handles btnApptTaskDlg.Click

        Dim objForm As New frmAssignApptTask
        With objForm
            ' The dialog receives references to the same list instances, not copies.
            .lstMailDumps = lstMailDumps
            .lstMailLinks = lstMailLinks
            ' Fill parameters ...
            Try
                ' The inspector is fetched again here because ConnectMail resets objInspector to
                ' Nothing.
                objInspector = TryCast(Me.InspectorObj, Outlook.Inspector)
            Catch
            End Try
            ' Build dump of the current mail ...
            If objInspector IsNot Nothing Then
                If objInspector.CurrentItem IsNot Nothing AndAlso _
                   TypeName(objInspector.CurrentItem).ToLower() = "mailitem" Then
                    Try
                        Dim objMail As Outlook.MailItem = TryCast(objInspector.CurrentItem, Outlook.MailItem)
                        If objMail IsNot Nothing Then
                            .strSubject = objMail.Subject
                            ' The HTML body is used when it is not blank; otherwise the plain body
                            ' is used.
                            .strMailBody = CStr(IIf(objMail.HTMLBody.Trim.Length > 0, objMail.HTMLBody, objMail.Body))
                        End If
                    Catch
                    End Try
                End If
            End If
            objInspector = Nothing
            .LoadData()
            ' The dialog is shown only if LoadData reports it ready. After OK, the grid is
            ' reloaded because the assignment may have changed the related records.
            If .FormReady Then
                ' Show form ...
                Dim rstDlg As DialogResult = objFormsManager.ShowForm(objForm, True)
                Select Case rstDlg
                    Case DialogResult.OK
                        ConnectMail()
                End Select
            End If
        End With

    End Sub

    ''' <summary>
    ''' Show cRM record of the corresponding employee, company/company person.
    ''' </summary>
    ''' <param name="TableName">Name of the corresponding table to be used for the corresponding form/group box selection</param>
    ''' <param name="SID">SID value of the corresponding employee, company or company person</param>
    ''' <remarks></remarks>
    Private Sub ShowcRMEntry(ByVal ViewName As String, ByVal TableName As String, ByVal SID As String)
        Try
            ' Find corresponding ID field ...
            Dim strIDFieldName As String = String.Empty
            ' Select Case takes the first match, so a link table with the same name as a standard
            ' table is resolved as the standard table.
            Select Case TableName
                Case objConnector.Settings.Table_FIRMEN
                    strIDFieldName = objConnector.Settings.FIRM_SID
                Case objConnector.Settings.Table_PERSONEN
                    strIDFieldName = objConnector.Settings.PERS_SID
                Case objConnector.Settings.Table_KOMMUNIKATION
                    strIDFieldName = objConnector.Settings.KOMM_SID
                Case objConnector.Settings.Table_EMP
                    ' For employees the ID field is chosen by GetEmpRelFieldByValue from the SID
                    ' value, not from the table name.
                    strIDFieldName = GetEmpRelFieldByValue(SID)
                Case Else
                    ' Searches link slots 1 to 10 in order, testing the main table before the sub
                    ' table for each slot. Exit Select ends the search at the first match; with no
                    ' match the field stays empty.
                    For i As Integer = 1 To 10
                        With objConnector.Settings
                            If TableName = .LINK_Main_Table(i) Then
                                strIDFieldName = objConnector.Settings.LINK_Main_ID(i)
                                Exit Select
                            ElseIf TableName = .LINK_Sub_Table(i) Then
                                strIDFieldName = objConnector.Settings.LINK_Sub_ID(i)
                                Exit Select
                            End If
                        End With
                    Next
            End Select

            ' Display cRM record ...
            If ViewName.Length > 0 AndAlso strIDFieldName.Length > 0 AndAlso SID.Length > 0 Then
                Dim crxFile As String = GetcRXFile(objConnector.Current_cRMProject_ID, ViewName, strIDFieldName, SID)
                If crxFile.Length > 0 Then
                    ShowcRMRecord(crxFile)
                Else
                    objLogger.Write("Corresponding record can't be shown in cRM (CRX file creation failed)", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If
            Else
                objLogger.Write("Corresponding record can't be shown in cRM (insufficient parameters)", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
            End If
        Catch ex As Exception
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

    End Sub

    Private Sub AddApptsTasks(ByVal SID_Mail As String, ByVal RowIndex As Integer)

        Dim strSQL As String = String.Empty

        With objConnector.Settings
            ' Two SELECTs return the same five columns in the same order so that UNION can combine
            ' them. The first returns appointments with the literal type 'Termin'; the second
            ' returns tasks with 'Aufgabe'. UNION also removes identical rows.
            strSQL = "SELECT k.[" & .KOMM_SID & "]" & vbNewLine & _
                     "     , 'Termin' AS [TYPENAME]" & vbNewLine & _
                     "     , k.[" & .KOMM_Status & "]" & vbNewLine & _
                     "     , u.[" & .EMP_UserName & "] AS [ZUSTÄNDIG]" & vbNewLine & _
                     "     , NULL AS [DELEGIERT]" & vbNewLine & _
                     "  FROM [dbo].[" & .Table_KOMMUNIKATION & "] k" & vbNewLine & _
                     "    LEFT JOIN [dbo].[" & .Table_EMP & "] u ON u.[" & GetEmpRelField(.Table_KOMMUNIKATION, .KOMM_REL_Emp) & "] = k.[" & .KOMM_REL_Emp & "]" & vbNewLine & _
                     " WHERE (k.[" & .KOMM_RECID_KOMM & "] = " & SID_Mail & ")" & vbNewLine & _
                     "   AND (k.[" & .KOMM_Typ & "] = '" & .TypeID_Appt & "')" & vbNewLine & _
                     "UNION" & vbNewLine & _
                     "SELECT k.[" & .KOMM_SID & "]" & vbNewLine & _
                     "     , 'Aufgabe' AS [TYPENAME]" & vbNewLine & _
                     "     , k.[" & .KOMM_Status & "]" & vbNewLine & _
                     "     , u.[" & .EMP_UserName & "] AS [ZUSTÄNDIG]" & vbNewLine & _
                     "     , " & IIf(.KOMM_REL_Deleg.Length > 0, "d.[" & .EMP_UserName & "]", "NULL") & " AS [DELEGIERT]" & vbNewLine & _
                     "  FROM [dbo].[" & .Table_KOMMUNIKATION & "] k" & vbNewLine & _
                     "    LEFT JOIN [dbo].[" & .Table_EMP & "] u ON u.[" & GetEmpRelField(.Table_KOMMUNIKATION, .KOMM_REL_Emp) & "] = k.[" & .KOMM_REL_Emp & "]" & vbNewLine & _
                     IIf(.KOMM_REL_Deleg.Length > 0, _
                     "    LEFT JOIN [dbo].[" & .Table_EMP & "] d ON d.[" & GetEmpRelField(.Table_KOMMUNIKATION, .KOMM_REL_Deleg) & "] = k.[" & .KOMM_REL_Deleg & "]", "") & vbNewLine & _
                     " WHERE (k.[" & .KOMM_RECID_KOMM & "] = " & SID_Mail & ")" & vbNewLine & _
                     "   AND (k.[" & .KOMM_Typ & "] = '" & .TypeID_Task & "')"
        End With

        Dim objReader As clsSQL_Reader = New clsSQL_Reader(objConnector.objDb, 0)

        Try
            ' Only one result set is expected, since the UNION produces a single one.
            objReader.Get_QueryResult(strSQL, CommandBehavior.SingleResult)
            With objReader
                If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                    While .ResultSet.Read
                        ' Corresponding Appointment/Task
                        Dim strSID_Link As String = IsNullOrNothing(.ResultSet.Item(0), "").ToString().Trim()
                        Dim strType As String = IsNullOrNothing(.ResultSet.Item(1), "").ToString().Trim()
                        Dim strState As String = IsNullOrNothing(.ResultSet.Item(2), "").ToString().Trim()
                        Dim strUser As String = IsNullOrNothing(.ResultSet.Item(3), "").ToString().Trim()
                        Dim strDeleg As String = IsNullOrNothing(.ResultSet.Item(4), "").ToString().Trim()
                        ' Rows go into the calling mail's group, using RowIndex. They are not
                        ' checked against lstMailLinks, so nothing stops duplicates here. Caption
                        ' 000282 takes the type, the delegate if present (otherwise the
                        ' responsible user), and the status.
                        Me.cRMLinksDataSource.Rows.Add(New Object() _
                            {RowIndex.ToString, _
                             IIf(objConnector.Settings.cRM_CommView.Trim.Length > 0, objConnector.Settings.cRM_CommView, objConnector.Settings.Table_KOMMUNIKATION), _
                             GetCultureString("000282").Replace("@target", strType).Replace("@user", CStr(IIf(strDeleg.Length > 0, strDeleg, strUser))).Replace("@state", strState), _
                             objConnector.Settings.Table_KOMMUNIKATION, _
                             strSID_Link})
                    End While
                Else
                    objLogger.Write("No related appointments or tasks found for query = " & strSQL, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_DEBUG_INFO, System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString())
                End If
            End With
        Catch ex As Exception
            ' A failure is logged and the rows already added stay; the reader is disposed in
            ' Finally either way.
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Finally
            objReader.Dispose()
        End Try

    End Sub

End Class
