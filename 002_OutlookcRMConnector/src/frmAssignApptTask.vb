' Turns a mail into an appointment or task record in the communication table. LoadData fills a
' read-only grid with one row per mail dump, fills the user, delegate and priority lists, and
' prefills the subject and mail body. The grid's active row supplies the source record id and the
' company and person ids. Each save runs CreatecRMEntry, which validates the inputs and builds one
' INSERT statement from column names held in the settings. It appends link columns from
' lstMailLinks, which LoadMailLinks fills once when the caller supplies none, while the start and
' end pickers keep their distance as the start moves and captions follow the language event.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Threading

Public Class frmAssignApptTask


#Region "inner classes"

    ''' <summary>
    ''' Combo item that pairs an employee SID with the text to show; ToString returns Name so the
    ''' ComboBox displays it, and SID stays an Object because it is taken as is from the employee
    ''' table's SID column.
    ''' </summary>
    Private Class clsUserData
        Public Property SID As Object = ""
        Public Property Name As String = String.Empty


        Public Sub New(EMP_SID As Object, EMP_Name As String)

            SID = EMP_SID
            Name = EMP_Name
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

#End Region


#Region "variables"

    ''' <summary>
    ''' Public inputs read by LoadData: each mail dump becomes one grid row, and strSubject and
    ''' strMailBody prefill the subject box and the browser.
    ''' </summary>
    Public lstMailDumps As List(Of clsMailDumpInfo) = Nothing
    ''' <summary>
    ''' Entries of the form id#table that become link columns of the insert; if left Nothing, the
    ''' first save fills it from the selected record and every later save reuses it.
    ''' </summary>
    Public lstMailLinks As List(Of String) = Nothing
    Public strSubject As String = String.Empty
    Public strMailBody As String = String.Empty

    ''' <summary>
    ''' Entry for the logged-in user, shown under the system account caption; it is created once and
    ''' reused so both combos and ClearMask select the same object by reference.
    ''' </summary>
    Private objCurrUser As clsUserData = Nothing
    ''' <summary>
    ''' Set after a successful Save &amp; New so that leaving through the exit button still reports
    ''' OK to the caller.
    ''' </summary>
    Private bolSaved As Boolean = False

    ''' <summary>
    ''' Last start and end values seen, used to carry the appointment length over when the start
    ''' changes; both start empty, which selects the 30 minute default.
    ''' </summary>
    Private datOldStartDate As Date? = Nothing
    Private datOldEndDate As Date? = Nothing

#End Region


#Region "form handling"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed

        ' Set all captions from dictionary
        Language_Changed()

    End Sub

    ''' <summary>
    ''' The language event lives in a module, so without removing the handler the module would keep
    ''' a reference to this form and could call Language_Changed on it after disposal.
    ''' </summary>
    Private Sub frmAssignApptTask_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub

    ''' <summary>
    ''' Setting the start to Now fires udtStart_ValueChanged, which on this first call has no old
    ''' values and places the end 30 minutes later.
    ''' </summary>
    Private Sub frmAssignApptTask_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Set last used form position/dimension
        objConnector.Settings.Form_SetPosition(Me)

        With grdDumps.DisplayLayout.Override
            ' Free row sizing lets each grid row take its own height, with at least 30 pixels so
            ' the multi-part contact text has room.
            .RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Free
            .CellAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
            .MinRowHeight = 30
        End With

        udtStart.Value = Now

    End Sub

    Private Sub Language_Changed()

        Me.Text = GetCultureString("000241") ' Termine und/oder Aufgaben zur Mail erstellen

        btnSaveAndNew.Text = GetCultureString("000242") ' Speichern && Neu
        btnSaveAndClose.Text = GetCultureString("000243") ' Speichern && Schließen
        btnExit.Text = GetCultureString("000244") ' Schließen

        grdDumps.Text = GetCultureString("000245") ' Für die Mail ''
        grdDumps.DisplayLayout.Bands(0).Columns("Contact").Header.Caption = GetCultureString("000246") ' Kontakt

        ' Refilling keeps the items in the current language, which the Select Case in
        ' CreatecRMEntry relies on. The selected type stays selected.
        Dim intType As Integer = cmbType.SelectedIndex
        With cmbType.Items
            .Clear()
            .Add(GetCultureString("000247")) ' Termin
            .Add(GetCultureString("000248")) ' Aufgabe
        End With
        cmbType.SelectedIndex = intType
        ' The user lists are reloaded from the database, so any user or delegate chosen before a
        ' language change is replaced by the current user and an empty delegate.
        Fill_UserList(cmbUser, True)
        Fill_UserList(cmbDel)

        Label1.Text = GetCultureString("000249") ' erstellen für
        Label5.Text = GetCultureString("000250") ' delegiert an
        Label2.Text = GetCultureString("000251") ' Betreff
        Label3.Text = GetCultureString("000252") ' Beginn
        Label4.Text = GetCultureString("000253") ' Ende
        Label6.Text = GetCultureString("000254") ' Priorität
        Label7.Text = GetCultureString("000255") ' Bemerkungen

        uegMailBody.Text = GetCultureString("000333") ' Mail-Text

    End Sub

    Private Sub frmAssignApptTask_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' The theme color is applied only while the add-in module exists; otherwise the designer
        ' color stays.
        If objOLAddinModule IsNot Nothing Then

            BackColor = objOLAddinModule.ThemeBackColor

        End If

    End Sub

    Private Sub frmAssignApptTask_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        With objConnector

            ' Stores the current size and position so the next Load can restore them through
            ' Form_SetPosition.
            .Settings.Form_SavePosition(Me)

        End With

    End Sub

#End Region


#Region "input check"

    Private Sub cmbType_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbType.SelectedIndexChanged

        ' Delegate controls appear only for tasks; comparing against the culture string works
        ' because Language_Changed rebuilds the items in the current language.
        Dim bolShowDel As Boolean = (cmbType.SelectedItem.ToString = GetCultureString("000248")) ' Aufgabe

        Label5.Visible = bolShowDel
        cmbDel.Visible = bolShowDel

    End Sub

#End Region


#Region "event handling"

    Private Sub btnSaveAndNew_Click(sender As Object, e As EventArgs) Handles btnSaveAndNew.Click

        ' The mask is cleared only after a successful insert; on failure the inputs stay so the
        ' user can correct them and save again.
        If CreatecRMEntry() Then
            bolSaved = True
            ClearMask()
        End If

    End Sub

    Private Sub btnSaveAndClose_Click(sender As Object, e As EventArgs) Handles btnSaveAndClose.Click

        If CreatecRMEntry() Then

            'Close form

            DialogResult = Windows.Forms.DialogResult.OK
            Close()

        End If

    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click

        ' Reports OK if at least one Save & New succeeded during this session, Cancel otherwise.
        DialogResult = IIf(bolSaved, Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Cancel)

        Close()

    End Sub

    Private Sub udtEnd_ValueChanged(sender As Object, e As EventArgs) Handles udtEnd.ValueChanged

        ' Every end change is remembered, including the one set by udtStart_ValueChanged, so the
        ' next start change uses the current length.
        datOldEndDate = udtEnd.Value

    End Sub

    Private Sub udtStart_ValueChanged(sender As Object, e As EventArgs) Handles udtStart.ValueChanged

        Try

            ' With both old values known the length is kept: old start 10:00 and old end 10:45
            ' give 2700 seconds, so moving the start to 14:00 sets the end to 14:45.
            If datOldStartDate.HasValue AndAlso datOldEndDate.HasValue Then

                Dim datChanged As Date = udtStart.Value

                udtEnd.Value = datChanged.AddSeconds(DateDiff(DateInterval.Second, datOldStartDate.Value, datOldEndDate.Value))

            Else

                ' Without a previous pair the end becomes the new start plus 30 minutes, for
                ' example 09:00 gives 09:30.
                datOldEndDate = udtStart.Value
                datOldEndDate = datOldEndDate.Value.AddMinutes(30)
                udtEnd.Value = datOldEndDate.Value

            End If

        Catch
        End Try

        ' Stored after the end was adjusted, so the next change measures its length from this
        ' start; any exception above is swallowed and this line still runs.
        datOldStartDate = udtStart.Value

    End Sub

    Private Sub grdDumps_BeforeEnterEditMode(sender As Object, e As CancelEventArgs) Handles grdDumps.BeforeEnterEditMode

        ' Cancelling every edit request keeps the grid read-only, so the cells that CreatecRMEntry
        ' reads by position keep the values LoadData put there.
        e.Cancel = True

    End Sub

#End Region


#Region "create"

    ''' <summary>
    ''' Does nothing when lstMailDumps is Nothing; otherwise it adds the rows, sets the type to
    ''' appointment and reloads the user and priority lists.
    ''' </summary>
    Public Sub LoadData()

        If lstMailDumps Is Nothing Then Exit Sub

        Dim bolGridTextInit As Boolean = False

        For Each objMailDump As clsMailDumpInfo In lstMailDumps

            Dim strContactCompany As String = String.Empty
            Dim strContactPerson As String = String.Empty
            ' The separator starts as a single space, so a dump with no company but a person name
            ' produces a leading space before the name.
            Dim strCombine As String = " "

            With objMailDump

                ' Worked example: company Co, name Ann Lee, street Main 1, ZIP 123 and city Town
                ' give "Co, Ann Lee, Main 1, 123 Town"; strContactPerson is reused as scratch text
                ' for the ZIP and city part.
                If .Company.Length > 0 Then

                    strContactCompany = .Company
                    strCombine = ", "

                End If

                strContactPerson = (.FirstName & " " & .LastName).Trim
                If strContactPerson.Length > 0 Then

                    strContactCompany &= strCombine & strContactPerson
                    strCombine = ", "
                    strContactPerson = ""

                End If

                If .Street.Length > 0 Then

                    strContactCompany &= strCombine & .Street
                    strCombine = ", "

                End If

                strContactPerson = (.ZIP & " " & .City).Trim
                If strContactPerson.Length > 0 Then

                    strContactCompany &= strCombine & strContactPerson

                End If

                ' Only the first dump's subject is placed in the grid caption.
                If Not bolGridTextInit Then

                    bolGridTextInit = True
                    grdDumps.Text = GetCultureString("000245") & " '" & .Subject & "'" ' Für die Mail

                End If

            End With

            ' Cell order matters: CreatecRMEntry reads the SID from cell 0, the company id from
            ' cell 2 and the person id from cell 3.
            udsDumps.Rows.Add(New Object() {objMailDump.SID, objMailDump.Subject, objMailDump.RECID_Comp, objMailDump.RECID_Pers, objMailDump.RECID_Emp, "- " & strContactCompany})

        Next

        ' Index 0 is the appointment caption, so the SelectedIndexChanged handler hides the
        ' delegate controls.
        cmbType.SelectedIndex = 0
        Fill_UserList(cmbUser, True)
        Fill_UserList(cmbDel)
        Fill_PrioList()

        txtSubject.Text = strSubject
        WebBrowser1.DocumentText = strMailBody

    End Sub

    ''' <summary>
    ''' True once LoadData has added at least one row; it stays False when lstMailDumps is Nothing
    ''' or empty.
    ''' </summary>
    Public ReadOnly Property FormReady As Boolean
        Get

            Return udsDumps.Rows.Count > 0

        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the INSERT ran; every failing check or failed command shows a message
    ''' and returns False. Checks run in order: active grid row, non-empty subject, selected user.
    ''' Each value string starts as the literal NULL, so anything not filled in is written as SQL
    ''' NULL.
    ''' </summary>
    Private Function CreatecRMEntry() As Boolean

        CreatecRMEntry = False

        Dim strTable As String = String.Empty
        Dim strSID_K As String = "NULL"
        Dim strRECID_Comp As String = "NULL"
        Dim strRECID_Pers As String = "NULL"
        Dim strTypeID As String = "NULL"
        Dim strSID_Emp As String = "NULL"
        Dim strSID_EmpDel As String = "NULL"
        Dim strState As String = "NULL"
        Dim strPrio As String = "NULL"
        Dim strDir As String = "NULL"
        Dim strSubject As String = "NULL"
        Dim strNotes As String = "NULL"
        Dim strBeginnDate As String = "NULL"
        Dim strBeginnTime As String = "NULL"
        Dim strEndeDate As String = "NULL"
        Dim strEndeTime As String = "NULL"
        Dim strUser As String = "NULL"
        Dim strDate As String = "NULL"
        Dim strErrorMsg As String = String.Empty

        Dim bolWriteBeginn As Boolean = True
        Dim bolWriteEnde As Boolean = True

        'get contact and data

        Dim objActiveRow As Infragistics.Win.UltraWinGrid.UltraGridRow = Nothing

        Try

            ' Reading ActiveRow is guarded; if it fails or no row is active, nothing is written
            ' and the "no record selected" message is shown.
            objActiveRow = grdDumps.ActiveRow

        Catch
        End Try

        If objActiveRow IsNot Nothing Then

            With objConnector

                'create recorcord in Kommunikation

                strTable = .Settings.Table_KOMMUNIKATION

                ' Values become SQL literals through objDb helpers that are given the target table
                ' and column; ids go through GetSQLGUID instead.
                strUser = .objDb.GetSQLValue(.Current_cRMUser_Name, strTable, .Settings.KOMM_ErfUser)
                strDate = .objDb.GetSQLDate(Now, True)

                ' The grid cells are converted to GUID literals: cell 0 is the mail dump SID,
                ' cells 2 and 3 the company and person ids.
                strSID_K = .objDb.GetSQLGUID(objActiveRow.Cells(0).Value.ToString)
                strRECID_Comp = .objDb.GetSQLGUID(objActiveRow.Cells(2).Value.ToString)
                strRECID_Pers = .objDb.GetSQLGUID(objActiveRow.Cells(3).Value.ToString)

                strNotes = .objDb.GetSQLValue(txtNotes.Text.Trim, strTable, .Settings.KOMM_Bemerkung)
                ' State is always the not-started value and direction is always the internal type
                ' id.
                strState = .objDb.GetSQLValue(objConnector.Settings.State_NotStarted, strTable, .Settings.KOMM_Status)
                strPrio = .objDb.GetSQLValue(cmbPrio.SelectedItem.ToString, strTable, .Settings.KOMM_Prio)
                strDir = .objDb.GetSQLGUID(objConnector.Settings.TypeID_DirInternal)

                strSubject = txtSubject.Text.Trim
                If strSubject.Length > 0 Then
                    strSubject = .objDb.GetSQLValue(strSubject, strTable, .Settings.KOMM_Betreff)
                Else
                    strErrorMsg = GetCultureString("000256") ' Es ist kein Betreff eingegeben worden
                End If

                If strErrorMsg.Length = 0 Then

                    ' Matched against the current captions; if the item matches neither, the type
                    ' id stays NULL.
                    Select Case cmbType.SelectedItem.ToString
                        Case GetCultureString("000247") ' Termin
                            strTypeID = .objDb.GetSQLGUID(.Settings.TypeID_Appt)
                        Case GetCultureString("000248") ' Aufgabe
                            strTypeID = .objDb.GetSQLGUID(.Settings.TypeID_Task)
                    End Select

                    If cmbUser.SelectedIndex > -1 Then

                        ' How the employee is stored depends on the column type: a
                        ' uniqueidentifier column gets the user's SID as a GUID, any other type
                        ' gets the user's name as text. An item that is not a clsUserData makes
                        ' the Try fail, which leaves NULL.
                        If .objDb.FieldType(.Settings.Table_KOMMUNIKATION, .Settings.KOMM_REL_Emp).ToLower = "uniqueidentifier" Then

                            Try

                                strSID_Emp = .objDb.GetSQLGUID(TryCast(cmbUser.SelectedItem, clsUserData).SID.ToString.Trim)

                            Catch
                            End Try

                        Else

                            Try

                                strSID_Emp = TryCast(cmbUser.SelectedItem, clsUserData).Name.Trim

                            Catch
                            End Try

                            ' The current user is listed under the system account caption, so the
                            ' caption is swapped back for the real user name before it is written.
                            If strSID_Emp = GetCultureString("000263") Then ' System Account

                                strSID_Emp = objConnector.Current_cRMUser_Name

                            End If

                            strSID_Emp = .objDb.GetSQLValue(strSID_Emp, .Settings.Table_KOMMUNIKATION, .Settings.KOMM_REL_Emp)

                        End If

                    Else
                        ' The @target placeholder in the message is replaced by the chosen type
                        ' caption, such as the task caption.
                        strErrorMsg = GetCultureString("000257").Replace("@target", cmbType.SelectedItem.ToString) ' Es ist kein Benutzer für die @target ausgewählt worden
                    End If

                    If strErrorMsg.Length = 0 Then

                        'delegiert an

                        If cmbDel.SelectedIndex > -1 Then

                            ' The delegate is optional and stays NULL without a selection; it
                            ' follows the same column-type rule, checked on the employee column
                            ' KOMM_REL_Emp.
                            If .objDb.FieldType(.Settings.Table_KOMMUNIKATION, .Settings.KOMM_REL_Emp).ToLower = "uniqueidentifier" Then

                                Try

                                    strSID_EmpDel = .objDb.GetSQLGUID(TryCast(cmbDel.SelectedItem, clsUserData).SID.ToString.Trim)

                                Catch
                                End Try

                            Else

                                Try

                                    strSID_EmpDel = TryCast(cmbDel.SelectedItem, clsUserData).Name.Trim

                                Catch
                                End Try

                                If strSID_EmpDel = GetCultureString("000263") Then ' System Account

                                    strSID_EmpDel = objConnector.Current_cRMUser_Name

                                End If

                                strSID_EmpDel = .objDb.GetSQLValue(strSID_EmpDel, .Settings.Table_KOMMUNIKATION, .Settings.KOMM_REL_Emp)

                            End If

                        End If

                        'Beginn

                        bolWriteBeginn = (objConnector.Settings.KOMM_BeginnStd.Length > 0)

                        ' When a start-time column is configured, the time is written there with
                        ' culture string 000258 passed to GetSQLValue, and GetSQLDate gets False;
                        ' without that column GetSQLDate gets True.
                        strBeginnDate = .objDb.GetSQLDate(udtStart.Value, Not bolWriteBeginn)
                        If bolWriteBeginn Then
                            strBeginnTime = .objDb.GetSQLValue(udtStart.Value, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_BeginnStd, False, GetCultureString("000258"), True)
                        End If

                        'Ende

                        bolWriteEnde = (objConnector.Settings.KOMM_EndeStd.Length > 0)

                        ' The end follows the same rule as the start, using the end-time column
                        ' setting.
                        strEndeDate = .objDb.GetSQLDate(udtEnd.Value, Not bolWriteEnde)
                        If bolWriteEnde Then
                            strEndeTime = .objDb.GetSQLValue(udtEnd.Value, objConnector.Settings.Table_KOMMUNIKATION, objConnector.Settings.KOMM_EndeStd, False, GetCultureString("000258"), True)
                        End If

                    End If ' errmsg.Length = 0

                End If 'errmsg.Length = 0

            End With

            If strErrorMsg.Length = 0 Then

                Dim strSQL_Fields As String = ""
                Dim strSQL_Values As String = ""
                Dim strSQL As String = ""

                With objConnector

                    ' Fields and values are built as two lists in the same order; each optional
                    ' column (start time, end time, delegate, source record id) is added to both
                    ' under the same condition, so they stay aligned. Both lists are left unclosed
                    ' so link columns can be appended.
                    strSQL_Fields = "INSERT INTO [dbo].[" & strTable & "]" & vbNewLine & _
                                    "        ([" & .Settings.KOMM_Status & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_Prio & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_Beginn & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_Ende & "]" & vbNewLine & _
                                    IIf(bolWriteBeginn, "        ,[" & .Settings.KOMM_BeginnStd & "]", "") & vbNewLine & _
                                    IIf(bolWriteEnde, "        ,[" & .Settings.KOMM_EndeStd & "]", "") & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_Betreff & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_Bemerkung & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_ErfUser & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_ErfDat & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_LastUser & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_LastDat & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_SID & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_SID_Firma & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_SID_Pers & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_REL_Emp & "]" & vbNewLine & _
                                    IIf(.Settings.KOMM_REL_Deleg.Length > 0, "        ,[" & .Settings.KOMM_REL_Deleg & "]", "") & vbNewLine & _
                                    IIf(.Settings.KOMM_RECID_KOMM.Length > 0, "        ,[" & .Settings.KOMM_RECID_KOMM & "]", "") & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_Dir & "]" & vbNewLine & _
                                    "        ,[" & .Settings.KOMM_Typ & "]"

                    ' Creation and last-change columns get the same user and date; the new
                    ' record's key comes from newid() in the database, and the source record
                    ' column receives the selected grid row's SID.
                    strSQL_Values = "VALUES (" & strState & vbNewLine & _
                                    "        ," & strPrio & vbNewLine & _
                                    "        ," & strBeginnDate & vbNewLine & _
                                    "        ," & strEndeDate & vbNewLine & _
                                    IIf(bolWriteBeginn, "        ," & strBeginnTime, "") & vbNewLine & _
                                    IIf(bolWriteEnde, "        ," & strEndeTime, "") & vbNewLine & _
                                    "        ," & strSubject & vbNewLine & _
                                    "        ," & strNotes & vbNewLine & _
                                    "        ," & strUser & vbNewLine & _
                                    "        ," & strDate & vbNewLine & _
                                    "        ," & strUser & vbNewLine & _
                                    "        ," & strDate & vbNewLine & _
                                    "        ,newid()" & vbNewLine & _
                                    "        ," & strRECID_Comp & vbNewLine & _
                                    "        ," & strRECID_Pers & vbNewLine & _
                                    "        ," & strSID_Emp & vbNewLine & _
                                    IIf(.Settings.KOMM_REL_Deleg.Length > 0, "        ," & strSID_EmpDel, "") & vbNewLine & _
                                    IIf(.Settings.KOMM_RECID_KOMM.Length > 0, "        ," & strSID_K, "") & vbNewLine & _
                                    "        ," & strDir & vbNewLine & _
                                    "        ," & strTypeID

                End With

                'add links
                If lstMailLinks Is Nothing Then
                    ' The list is created before the lookup, so a lookup that fails or finds
                    ' nothing leaves it empty, and later saves do not repeat it.
                    lstMailLinks = New List(Of String)
                    LoadMailLinks(strSID_K)
                End If

                If lstMailLinks IsNot Nothing Then

                    For Each strLink As String In lstMailLinks

                        ' Each entry is id#table: part 0 is the id written to the column and part
                        ' 1 the table name used to find the slot.
                        Dim strLinkData As String() = strLink.Split(New Char() {"#"c})

                        With objConnector.Settings

                            ' The table is compared with the main and sub table of each of the ten
                            ' link slots; the first match picks the column that receives the id,
                            ' and a table that matches no slot adds nothing.
                            For intIndex As Integer = 1 To 10

                                Dim strTable_check As String = strLinkData(1)

                                If strTable_check = .LINK_Main_Table(intIndex) OrElse strTable_check = .LINK_Sub_Table(intIndex) Then

                                    strSQL_Fields &= vbNewLine & "        ,[" & .KOMM_SID_Link(intIndex) & "]"
                                    strSQL_Values &= vbNewLine & "," & objConnector.objDb.GetSQLGUID(strLinkData(0))

                                    Exit For

                                End If

                            Next

                        End With

                    Next

                End If

                ' Closes both the field list and the value list, which were left open for the link
                ' columns.
                strSQL = strSQL_Fields & ")" & vbNewLine & _
                         " " & strSQL_Values & ")"

                With objConnector

                    If .objDb.Execute_Command(strSQL) Then

                        CreatecRMEntry = True

                    Else

                        ' The database's last error is appended to the message so the cause of the
                        ' failed insert is shown.
                        MyMsgBox(GetCultureString("000259") & " " & .objDb.LastError, MsgBoxStyle.Exclamation, GetCultureString("000260")) ' Fehler beim Zuordnen: ' Erstellen von Kommunikations-Datensatz

                    End If

                End With

            Else

                MyMsgBox(strErrorMsg, MsgBoxStyle.Exclamation, GetCultureString("000261")) ' Ungültige Eingabe

            End If

        Else

            MyMsgBox(GetCultureString("000262"), MsgBoxStyle.Exclamation, GetCultureString("000261")) ' Kein Datensatz ausgewählt ' Ungültige Eingabe

        End If

    End Function

    ''' <summary>
    ''' Collects the ids linked to the existing communication record SID_K as id#table entries in
    ''' lstMailLinks; SID_K must already be an SQL literal because it is placed into the WHERE
    ''' clause unchanged.
    ''' </summary>
    Private Sub LoadMailLinks(SID_K As String)

        Dim strSQL As String = String.Empty
        Dim objCmd As clsSQL_Reader

        With objConnector.Settings

            ' Fixed columns by position: 0 the record SID, 1 the employee reference, 2 the company
            ' id, 3 the person id; the reader relies on these positions.
            strSQL = "SELECT k.[" & .KOMM_SID & "]" & vbNewLine & _
                     "     , k.[" & .KOMM_REL_Emp & "] AS [SID_M]" & vbNewLine & _
                     "     , k.[" & .KOMM_SID_Firma & "] AS [SID_C]" & vbNewLine & _
                     "     , k.[" & .KOMM_SID_Pers & "] AS [SID_P]" & vbNewLine

            ' Each slot with both a link column and a main id configured adds two columns, the
            ' link value and its slot number as a constant; for slot 3 that is k.[link column]
            ' followed by 3 AS [LINK_INDEX3].
            For intIndex As Integer = 1 To 10

                If .KOMM_SID_Link(intIndex).Trim.Length > 0 AndAlso _
                   .LINK_Main_ID(intIndex).Trim.Length > 0 Then

                    strSQL &= "     , k.[" & .KOMM_SID_Link(intIndex) & "]" & vbNewLine & _
                              "     , " & intIndex.ToString & " AS [LINK_INDEX" & intIndex.ToString & "]" & vbNewLine

                End If

            Next

            strSQL &= "  FROM [dbo].[" & .Table_KOMMUNIKATION & "] k" & vbNewLine & _
                    "  LEFT JOIN [dbo].[" & .Table_EMP & "] m ON m.[" & GetEmpRelField(.Table_KOMMUNIKATION, .KOMM_REL_Emp) & "] = k.[" & .KOMM_REL_Emp & "]" & vbNewLine & _
                    "  LEFT JOIN [dbo].[" & .Table_FIRMEN & "] f ON f.[" & .FIRM_SID & "] = k.[" & .KOMM_SID_Firma & "]" & vbNewLine & _
                    "  LEFT JOIN [dbo].[" & .Table_PERSONEN & "] p ON p.[" & .PERS_SID & "] = k.[" & .KOMM_SID_Pers & "]"

            'add join for extra links

            For intIndex As Integer = 1 To 10

                If .KOMM_SID_Link(intIndex).Trim.Length > 0 AndAlso _
                   .LINK_Main_ID(intIndex).Trim.Length > 0 Then

                    ' Model 0 joins the main table directly on the link column; any other model
                    ' joins the sub table on the link column and then the main table through the
                    ' sub table's main-id column.
                    If .LINK_Model(intIndex) = 0 Then

                        Dim strAlias_M As String = "lm" & intIndex.ToString

                        strSQL &= vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Main_Table(intIndex) & "] " & strAlias_M & " ON " & strAlias_M & ".[" & .LINK_Main_ID(intIndex) & "] = k.[" & .KOMM_SID_Link(intIndex) & "]"

                    Else

                        Dim strAlias_S As String = "ls" & intIndex.ToString
                        Dim strAlias_M As String = "lm" & intIndex.ToString

                        strSQL &= vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Sub_Table(intIndex) & "] " & strAlias_S & " ON " & strAlias_S & ".[" & .LINK_Sub_ID(intIndex) & "] = k.[" & .KOMM_SID_Link(intIndex) & "]"
                        strSQL &= vbNewLine & "  LEFT JOIN [dbo].[" & .LINK_Main_Table(intIndex) & "] " & strAlias_M & " ON " & strAlias_M & ".[" & .LINK_Main_ID(intIndex) & "] = " & strAlias_S & ".[" & .LINK_Sub_MAINID(intIndex) & "]"

                    End If

                End If

            Next

            strSQL &= " WHERE (k.[" & .KOMM_SID & "] = " & SID_K & ")"

        End With

        'get links
        objCmd = New clsSQL_Reader(objConnector.objDb)
        Try

            objCmd.Get_QueryResult(strSQL, Data.CommandBehavior.SingleResult)

            With objCmd

                If .ResultSet IsNot Nothing AndAlso .ResultSet.HasRows Then

                    Dim lngRows As Integer = 0

                    While .ResultSet.Read
                        lngRows += 1

                        ' Positions map to tables: column 0 pairs with the communication table, 3
                        ' with persons, 2 with firms and 1 with the employee table. The Contains
                        ' checks keep each id#table entry only once.
                        Dim strTmpSID_M As String = IsNullOrNothing(.ResultSet(0), "").ToString.Trim
                        Dim strTmpSID_C As String = IsNullOrNothing(.ResultSet(2), "").ToString.Trim
                        Dim strTmpSID_P As String = IsNullOrNothing(.ResultSet(1), "").ToString.Trim
                        Dim strTmpSID_L As String = IsNullOrNothing(.ResultSet(3), "").ToString.Trim

                        If strTmpSID_M.Length > 0 Then

                            If Not lstMailLinks.Contains(strTmpSID_M & "#" & objConnector.Settings.Table_KOMMUNIKATION) Then
                                lstMailLinks.Add(strTmpSID_M & "#" & objConnector.Settings.Table_KOMMUNIKATION)
                            End If

                        End If

                        If strTmpSID_L.Length > 0 Then

                            If Not lstMailLinks.Contains(strTmpSID_L & "#" & objConnector.Settings.Table_PERSONEN) Then
                                lstMailLinks.Add(strTmpSID_L & "#" & objConnector.Settings.Table_PERSONEN)
                            End If

                        End If

                        If strTmpSID_C.Length > 0 Then

                            If Not lstMailLinks.Contains(strTmpSID_C & "#" & objConnector.Settings.Table_FIRMEN) Then
                                lstMailLinks.Add(strTmpSID_C & "#" & objConnector.Settings.Table_FIRMEN)
                            End If

                        End If

                        If strTmpSID_P.Length > 0 Then

                            If Not lstMailLinks.Contains(strTmpSID_P & "#" & objConnector.Settings.Table_EMP) Then
                                lstMailLinks.Add(strTmpSID_P & "#" & objConnector.Settings.Table_EMP)
                            End If

                        End If

                        '... and extra links
                        Dim intIdx As Integer = 3

                        ' The pairs follow those added to the SELECT: i = 1 reads columns 4 and 5,
                        ' then intIdx becomes 4; i = 2 reads 6 and 7; i = 3 reads 8 and 9.
                        For i As Integer = 1 To 10

                            If .ResultSet.FieldCount >= intIdx + 1 + i Then

                                Dim strTmpSID_Link As String = IsNullOrNothing(.ResultSet(intIdx + i), "").ToString.Trim
                                Dim lngTmpIdxLink As Integer = IsNullOrNothing(.ResultSet(intIdx + 1 + i), 0)

                                intIdx += 1

                                If strTmpSID_Link.Length > 0 Then

                                    Dim strTable As String = String.Empty

                                    ' The slot number read from the row chooses the table name,
                                    ' the main table for model 0 and the sub table otherwise,
                                    ' matching the slot lookup in CreatecRMEntry.
                                    If objConnector.Settings.LINK_Model(lngTmpIdxLink) = 0 Then
                                        strTable = objConnector.Settings.LINK_Main_Table(lngTmpIdxLink)
                                    Else
                                        strTable = objConnector.Settings.LINK_Sub_Table(lngTmpIdxLink)
                                    End If

                                    If Not lstMailLinks.Contains(strTmpSID_Link & "#" & strTable) Then
                                        lstMailLinks.Add(strTmpSID_Link & "#" & strTable)
                                    End If

                                End If

                            End If

                        Next

                    End While

                Else

                    ' With no matching record a warning with the full SQL is logged and the list
                    ' stays as it was.
                    objLogger.Write("No records found (SQL = " & strSQL & ")", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_WARNING, MethodBase.GetCurrentMethod().DeclaringType.Name, MethodBase.GetCurrentMethod().Name, Thread.CurrentThread.ManagedThreadId.ToString)

                End If 'result set

            End With

        Catch ex As Exception

            objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

        End Try

    End Sub

#End Region


#Region "helper"


    ''' <summary>
    ''' Resets only user, delegate, subject and priority; type, dates, notes and the grid selection
    ''' stay for the next entry.
    ''' </summary>
    Private Sub ClearMask()

        cmbUser.SelectedItem = objCurrUser
        cmbDel.SelectedIndex = -1
        cmbDel.Text = ""

        txtSubject.Text = ""
        cmbPrio.SelectedItem = objConnector.Settings.Prio_Normal

    End Sub

    ''' <summary>
    ''' Fills a combo with all employees sorted by name, leaving it untouched when objDb is Nothing.
    ''' Loading runs only if Connect succeeds, and the Finally block disconnects and disposes that
    ''' connection in every case.
    ''' </summary>
    Private Sub Fill_UserList(ByRef cmb As ComboBox, Optional SetDefault As Boolean = False)

        If objConnector.objDb IsNot Nothing Then

            Dim objSQLcon As clsSQL_Connection = Nothing

            cmb.Items.Clear()
            cmb.Text = ""

            Try

                objSQLcon = objConnector.objDb.Get_Connection

                If objSQLcon.Connect Then

                    Dim objSettings As clsSettings = objConnector.Settings

                    Dim objUserlist As New clsSQL_Table(objConnector.objDb, "SELECT [" & objSettings.EMP_SID & "] AS [SID], [" & objSettings.EMP_UserName & "] As [NAME] FROM [" & objSettings.Table_EMP & "] ORDER BY [" & objSettings.EMP_UserName & "]", "cRMUsers")
                    Dim objUser As clsSQL_Table = objUserlist

                    If objUser.Load(Data.LoadOption.OverwriteChanges) Then

                        For lngIdx As Integer = 0 To objUser.RowCount - 1

                            ' Item column 0 is the SID and column 1 the name, following the column
                            ' order of the SELECT.
                            Dim objCurrSID As Object = objUser.Item(lngIdx, 0)
                            Dim strCurrUser_Name As String = IsNullOrNothing(objUser.Item(lngIdx, 1), "")

                            ' The current user's row is replaced by the shared objCurrUser entry,
                            ' created on the first fill with the caption current at that moment.
                            If strCurrUser_Name = objConnector.Current_cRMUser_Name Then

                                If objCurrUser Is Nothing Then
                                    objCurrUser = New clsUserData(objCurrSID, GetCultureString("000263")) ' System Account
                                End If

                                cmb.Items.Add(objCurrUser)

                            Else
                                cmb.Items.Add(New clsUserData(objCurrSID, strCurrUser_Name))
                            End If

                            ' The selection is repeated on each pass once objCurrUser exists, so
                            ' with SetDefault the current user ends up selected.
                            If SetDefault AndAlso objCurrUser IsNot Nothing Then
                                cmb.SelectedItem = objCurrUser
                            End If

                        Next

                    End If

                    objUser.Dispose()

                    objUser = Nothing

                End If 'objSQLcon.Connect

            Catch ex As Exception

                objLogger.Write(ex, "", Thread.CurrentThread.ManagedThreadId.ToString)

            Finally

                If objSQLcon IsNot Nothing Then

                    With objSQLcon

                        If .IsConnected Then .DisConnect()
                        .Dispose()

                    End With

                    objSQLcon = Nothing

                End If

            End Try

        End If 'objConnector.objDb IsNot Nothing

    End Sub

    ''' <summary>
    ''' Offers the three priority values from the settings with normal preselected; without settings
    ''' the list stays empty.
    ''' </summary>
    Private Sub Fill_PrioList()

        With cmbPrio
            .Items.Clear()
            .Text = ""

            If objConnector.Settings IsNot Nothing Then

                .Items.Add(objConnector.Settings.Prio_Low)
                .Items.Add(objConnector.Settings.Prio_Normal)
                .Items.Add(objConnector.Settings.Prio_High)

                .SelectedItem = objConnector.Settings.Prio_Normal

            End If

        End With

    End Sub


#End Region

End Class
