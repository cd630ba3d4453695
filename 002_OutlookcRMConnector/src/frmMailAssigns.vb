' A dialog that shows a mail's link configurations in a grid and lets the user resolve or refresh
' each link's target through a button in the row. The caller passes the clsDumpMail with SetSyncer
' and the links with SetLinkInfos, shows the form, and after OK or Cancel reads the same
' collection back with GetLinkInfos. Each of these three methods re-invokes itself on the UI
' thread when called from another thread. A button click lets objDumpMail update that row's
' clsLinkConfig in place. GetTargetName then builds a SQL query from the link's table and field
' names to show a readable target.
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDataSource

Public Class frmMailAssigns

    ''' <summary>
    ''' These delegates let SetSyncer, SetLinkInfos and GetLinkInfos call themselves again through
    ''' Invoke on the form's thread.
    ''' </summary>
    Private Delegate Sub delegateSetSyncer(ByRef SyncInstance As clsDumpMail)
    Private Delegate Sub delegateSetLinkInfos(ByVal MailLinks As Collection)
    Private Delegate Function delegateGetLinkInfos() As Collection

    ''' <summary>
    ''' This holds the caller's Collection instance, not a copy, so changes made to its
    ''' clsLinkConfig items by the button handler are visible through GetLinkInfos.
    ''' </summary>
    Private colMailLinks As New Collection

    ''' <summary>
    ''' This must be set through SetSyncer before any Action button is clicked, because the click
    ''' handler calls it directly.
    ''' </summary>
    Private objDumpMail As clsDumpMail = Nothing

    Public Sub New()
        InitializeComponent()

        ' The handler is attached to a module-level event, so the Disposed handler removes it
        ' again.
        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        Me.Language_Changed()
    End Sub

    Private Sub frmMailAssigns_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub
    Private Sub Language_Changed()
        Me.Text = modLanguage.GetCultureString("000210")
        Button1.Text = modLanguage.GetCultureString("000114")
        Button3.Text = modLanguage.GetCultureString("000119")
    End Sub

    Private Sub frmMailAssigns_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Me.BackColor = modConnector.objOLAddinModule.ThemeBackColor
    End Sub

    Public Sub SetSyncer(ByRef SyncInstance As clsDumpMail)
        If Me.InvokeRequired Then
            Dim d As New delegateSetSyncer(AddressOf SetSyncer)
            Me.Invoke(d, New Object() {SyncInstance})
        Else
            Me.objDumpMail = SyncInstance
        End If

    End Sub
    Public Sub SetLinkInfos(ByVal MailLinks As Collection)
        If Me.InvokeRequired Then
            Dim d As New delegateSetLinkInfos(AddressOf SetLinkInfos)
            Me.Invoke(d, New Object() {MailLinks})
        Else

            ' The saved window position is restored here, and both buttons save it again before
            ' hiding.
            objConnector.Settings.Form_SetPosition(Me, "")

            Dim DataSource As UltraDataSource
            Dim MailLink As clsLinkConfig
            Dim intCount As Integer = 1
            Dim strTargetName As String

            Me.colMailLinks = MailLinks
            DataSource = UltraDataSource1
            With DataSource
                ' The columns are cleared and re-added so that the index-based column settings
                ' below match this order: 0 colKey, 1 Target, 2 SubTarget, 3 LinkName, 4
                ' TargetName, 5 Action.
                .Band.Columns.Clear()
                .Band.Columns.Add("colKey", GetType(String))
                .Band.Columns.Add("Target", GetType(String))
                .Band.Columns.Add("SubTarget", GetType(String))
                .Band.Columns.Add("LinkName", GetType(String))
                .Band.Columns.Add("TargetName", GetType(String))
                .Band.Columns.Add("Action", GetType(String))
                For Each MailLink In Me.colMailLinks
                    If MailLink.IsUsed Then
                        strTargetName = String.Empty
                        ' Only the first entry of each SID array is used. A database lookup is
                        ' only made when a main or a sub SID is present, and an empty name selects
                        ' text 000211 instead of 000212 in the Action column.
                        If IsNullOrNothing(MailLink.Rec_MainSIDs(0), "").ToString.Length > 0 _
                            Or IsNullOrNothing(MailLink.Rec_SubSIDs(0), "").ToString.Length > 0 Then
                            strTargetName = GetTargetName(MailLink)
                        End If
                        .Rows.Add(New Object() {intCount.ToString,
                                     IsNullOrNothing(MailLink.Rec_MainSIDs(0), "").ToString,
                                     IsNullOrNothing(MailLink.Rec_SubSIDs(0), "").ToString,
                                     MailLink.LinkName_Singular,
                                     strTargetName,
                                     IIf(strTargetName.Length = 0, GetCultureString("000211"), GetCultureString("000212"))})
                    End If
                    ' The counter also advances for unused links, so a row's key stays the item's
                    ' 1-based position. For example, if link 1 is unused and link 2 is used, the
                    ' only row gets key "2".
                    intCount += 1
                Next
                .AllowAdd = False
                .AllowDelete = False
                ' Editing is still blocked by cancelling BeforeEnterEditMode, so rows change only
                ' through the Action button.
                .ReadOnly = False
            End With

            With Me.UltraGrid1
                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.PreloadRows
                .DataSource = UltraDataSource1
                .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns

                ' The key and the raw SID columns stay hidden. The link name, target name and
                ' Action button remain visible.
                .DisplayLayout.Bands(0).Columns(0).Hidden = True
                .DisplayLayout.Bands(0).Columns(1).Hidden = True
                .DisplayLayout.Bands(0).Columns(2).Hidden = True
                .DisplayLayout.Bands(0).Columns(5).Style = ColumnStyle.Button
                .DisplayLayout.Bands(0).Columns(5).ButtonDisplayStyle = ButtonDisplayStyle.Always
                ' intCount is reused here as the column index from 0 to 5.
                For intCount = 0 To 5
                    .DisplayLayout.Bands(0).Columns(intCount).AutoSizeMode = ColumnAutoSizeMode.AllRowsInBand
                    .DisplayLayout.Bands(0).Columns(intCount).PerformAutoResize(PerformAutoSizeType.VisibleRows)
                Next
                .DisplayLayout.Bands(0).ColHeadersVisible = False
            End With
        End If


    End Sub

    Public Function GetLinkInfos() As Collection
        If Me.InvokeRequired Then
            Dim d As New delegateGetLinkInfos(AddressOf GetLinkInfos)
            GetLinkInfos = CType(Me.Invoke(d), Collection)
        Else
            GetLinkInfos = Me.colMailLinks
        End If

    End Function



    ''' <summary>
    ''' Hide instead of Close keeps the form and its collection available to the caller after the
    ''' dialog result is set.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        objConnector.Settings.Form_SavePosition(Me, "")
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        objConnector.Settings.Form_SavePosition(Me, "")
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub UltraGrid1_BeforeEnterEditMode(sender As Object, e As CancelEventArgs) Handles UltraGrid1.BeforeEnterEditMode
        e.Cancel = True
    End Sub

    Private Sub UltraGrid1_ClickCellButton(sender As Object, e As CellEventArgs) Handles UltraGrid1.ClickCellButton
        ' The colKey text is passed to the Collection as a string key, so this lookup depends on
        ' the items having been added under keys equal to their position text.
        Dim objLinkInfo As clsLinkConfig = CType(colMailLinks(e.Cell.Row.Cells("colKey").Value.ToString), clsLinkConfig)
        Dim strTargetName As String = String.Empty

        Cursor = Cursors.WaitCursor

        ' The wait cursor is shown during this call. The row is then rebuilt from objLinkInfo's
        ' SIDs, so it reflects whatever Get_LinkInfos stored there.
        objDumpMail.Get_LinkInfos(objLinkInfo, True)

        Cursor = Cursors.Default

        If IsNullOrNothing(objLinkInfo.Rec_MainSIDs(0), "").ToString.Length > 0 _
                Or IsNullOrNothing(objLinkInfo.Rec_SubSIDs(0), "").ToString.Length > 0 Then
            strTargetName = GetTargetName(objLinkInfo)
        End If

        With e.Cell.Row
            .Cells("Target").Value = IsNullOrNothing(objLinkInfo.Rec_MainSIDs(0), "").ToString
            .Cells("SubTarget").Value = IsNullOrNothing(objLinkInfo.Rec_SubSIDs(0), "").ToString
            .Cells("TargetName").Value = strTargetName
            .Cells("Action").Value = IIf(strTargetName.Length = 0, GetCultureString("000211"), GetCultureString("000212"))
        End With

    End Sub

    ''' <summary>
    ''' The name is built from the first result row: column 0 alone, or "col0 - col1" when at least
    ''' two display fields are configured. Without a matching row the result is an empty string.
    ''' </summary>
    Private Function GetTargetName(ByRef objLinkInfo As clsLinkConfig) As String
        Dim strSQL As String = String.Empty
        Dim strDBFldN As String = String.Empty
        Dim strFldList As String = String.Empty

        Dim objReader As New clsSQL_Reader(objConnector.objDb, 0)


        ' Up to four configured main-table fields are joined with commas. For example, Name
        ' "Company" and Info "City" give "M.[Company],M.[City]".
        If objLinkInfo.DbFldMain_Name.Trim.Length > 0 Then strDBFldN = "M.[" & objLinkInfo.DbFldMain_Name & "]"
        If objLinkInfo.DbFldMain_Info.Trim.Length > 0 Then strDBFldN += IIf(strDBFldN.Length > 0, ",", "") & "M.[" & objLinkInfo.DbFldMain_Info & "]"
        If objLinkInfo.DbFldMain_Info2.Trim.Length > 0 Then strDBFldN += IIf(strDBFldN.Length > 0, ",", "") & "M.[" & objLinkInfo.DbFldMain_Info2 & "]"
        If objLinkInfo.DbFldMain_Info3.Trim.Length > 0 Then strDBFldN += IIf(strDBFldN.Length > 0, ",", "") & "M.[" & objLinkInfo.DbFldMain_Info3 & "]"

        ' A sub SID takes priority over the main SID. The sub table is joined back to the main
        ' table so that the main record's fields are shown for the sub record.
        If IsNullOrNothing(objLinkInfo.Rec_SubSIDs(0), "").ToString.Length > 0 Then
            strSQL = "SELECT " & strDBFldN & "  FROM [" & objLinkInfo.DbTblMain & "] M" _
                & " LEFT JOIN [" & objLinkInfo.DbTblSub & "] S ON M.[" & objLinkInfo.DbFldMain_SID & "] = S.[" & objLinkInfo.DbFldSub_MainSID & "]" _
                & " WHERE S.[" & objLinkInfo.DbFldSub_SID & "] = " & objConnector.objDb.GetSQLValue(objLinkInfo.Rec_SubSIDs(0), objLinkInfo.DbTblSub, objLinkInfo.DbFldSub_SID, False, "", False)
        Else
            strSQL = "SELECT " & strDBFldN & "  FROM [" & objLinkInfo.DbTblMain & "] M" _
                & " WHERE M.[" & objLinkInfo.DbFldMain_SID & "] = " & objConnector.objDb.GetSQLValue(objLinkInfo.Rec_MainSIDs(0), objLinkInfo.DbTblMain, objLinkInfo.DbFldMain_SID, False, "", False)
        End If

        ' Only a single row is requested, since only the first record is read.
        objReader.Get_QueryResult(strSQL, System.Data.CommandBehavior.SingleRow)

        With objReader
            If .ResultSet IsNot Nothing AndAlso .ResultSet.HasRows Then
                If .ResultSet.Read Then
                    GetTargetName = IsNullOrNothing(.ResultSet(0), "").ToString
                    ' The ",M.[" separator only appears when two or more fields were added. For
                    ' example, "Acme" and "Berlin" give "Acme - Berlin", and any third or fourth
                    ' field is not shown.
                    If strDBFldN.Contains("],M.[") Then
                        GetTargetName = GetTargetName & " - " & IsNullOrNothing(.ResultSet(1), "").ToString
                    End If
                Else
                    GetTargetName = ""
                End If
            Else
                GetTargetName = ""
            End If
        End With
        ' The reader is closed on both the found and the not-found path before the function
        ' returns.
        objReader.Close()
        objReader = Nothing
    End Function

End Class
