' Handles grid actions on the mail assignment form. Enter or double-click on a row opens that
' row's record in cRM through ShowcRMEntry, which maps the row's Table value to a SID field and
' view number from objConnector.Settings, then hands the file from GetcRXFile to ShowcRMRecord.
' The remove buttons delete the active row of the cRM contact or link grid once the user confirms.
' Splitter drags store the group widths in settings, and Set_SplitterPos restores them, falling
' back to half the form width when nothing is stored.
Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

#Region "Declarations"

    ' ******************************************************************************
    ' ***** Declarations ***********************************************************
    ' ******************************************************************************

    Private Class MailConcern
        ''' <summary>
        ''' Holds one mail participant with its dump, person and company SIDs. The two flags record
        ''' separately whether the participant is on the mail and whether it is on the cRM side.
        ''' </summary>
        Public DumpSID As String = String.Empty
        Public PersonSID As String = String.Empty
        Public CompanySID As String = String.Empty
        Public Name As String = String.Empty
        Public EMail As String = String.Empty
        Public IsMailAttendee As Boolean = False
        Public IscRMAttendee As Boolean = False

        Public Sub New(ByVal Dump_SID As String, Person_SID As String, Company_SID As String, Fullname As String, E_Mail As String, MailAttendee As Boolean, cRMAttendee As Boolean)
            DumpSID = Dump_SID
            PersonSID = Person_SID
            CompanySID = Company_SID

            Name = Fullname
            EMail = E_Mail
            IsMailAttendee = MailAttendee
            IscRMAttendee = cRMAttendee
        End Sub

        ''' <summary>
        ''' The e-mail address is what appears whenever the object is shown as text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return EMail
        End Function
    End Class

    Private Class MailLink
        Public DumpSID As String = String.Empty
        Public LinkSID As String = String.Empty
        Public LinkMainSID As String = String.Empty
        Public Name As String = String.Empty
        Public LinkIndex As Integer = 0

        ''' <summary>
        ''' LinkMain_SID is optional, so a link built without it keeps an empty LinkMainSID.
        ''' </summary>
        Public Sub New(ByVal Dump_SID As String, Link_SID As String, Link_Name As String, Index As Integer, Optional LinkMain_SID As String = "")
            DumpSID = Dump_SID
            LinkSID = Link_SID
            Name = Link_Name
            LinkIndex = Index
            LinkMainSID = LinkMain_SID
        End Sub

        ''' <summary>
        ''' The link name is what appears whenever the object is shown as text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' NoChange sits at zero, with NotSelected and Selected signed on either side of it.
    ''' </summary>
    Private Enum CheckState
        NotSelected = -1
        NoChange = 0
        Selected = 1
    End Enum

#End Region

#Region "Control Events"

    ' ------------------------------------------------------------------------------------
    ' --- Control Events -------------------------------------------------------------
    ' ------------------------------------------------------------------------------------

    Private Sub grdcRMLinks_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdcRMLinks.KeyPress
        Select Case e.KeyChar
            ' Chr(13) is the Enter key, which opens the active row just as a double-click does. If
            ' no row is active, nothing happens.
            Case Chr(13)
                If Me.grdcRMLinks.ActiveRow IsNot Nothing Then
                    ShowcRMEntry(Me.grdcRMLinks.ActiveRow.Cells("Table").Value, Me.grdcRMLinks.ActiveRow.Cells("SID").Value)
                End If
        End Select
    End Sub

    Private Sub grdcRMLinks_DoubleClick(sender As Object, e As EventArgs) Handles grdcRMLinks.DoubleClick
        If Me.grdcRMLinks.ActiveRow IsNot Nothing Then
            ShowcRMEntry(Me.grdcRMLinks.ActiveRow.Cells("Table").Value, Me.grdcRMLinks.ActiveRow.Cells("SID").Value)
        End If
    End Sub

    Private Sub grdContacts_DoubleClick(sender As Object, e As EventArgs) Handles grdContacts.DoubleClick, grdcRMContacts.DoubleClick
        ' Both contact grids share this handler. Casting sender picks the grid whose active row is
        ' opened, so each grid needs both a Table column and a SID column.
        Dim grd As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
        If grd.ActiveRow IsNot Nothing Then ShowcRMEntry(grd.ActiveRow.Cells("Table").Value, grd.ActiveRow.Cells("SID").Value)
    End Sub

    Private Sub grdContacts_KeyPress(sender As Object, e As KeyPressEventArgs) Handles grdContacts.KeyPress, grdcRMContacts.KeyPress
        ' This reuses the double-click handler. The KeyPressEventArgs is passed where EventArgs is
        ' expected, and the handler does not read it.
        If e.KeyChar = Chr(13) Then grdContacts_DoubleClick(sender, e)
    End Sub

    Private Sub cRMContact_Remove_Click(sender As Object, e As EventArgs) Handles cRMContact_Remove.Click
        RemovecRMContact()
    End Sub

    Private Sub RemovecRMContact()
        If Me.grdcRMContacts.ActiveRow IsNot Nothing Then
            ' Both remove actions use the same confirmation title and text, looked up by culture
            ' key.
            If MsgBox(GetCultureString("000073"), MsgBoxStyle.YesNo + MsgBoxStyle.Question, GetCultureString("000074")) = MsgBoxResult.Yes Then
                ' Delete(False) suppresses the grid's own delete prompt, because the MsgBox has
                ' already asked.
                Me.grdcRMContacts.ActiveRow.Delete(False)
            End If
        End If
    End Sub

    Private Sub cRMLink_Remove_Click(sender As Object, e As EventArgs) Handles cRMLink_Remove.Click
        RemovecRMLink()
    End Sub

    Private Sub RemovecRMLink()
        If Me.grdcRMLinks.ActiveRow IsNot Nothing Then
            If MsgBox(GetCultureString("000073"), MsgBoxStyle.YesNo + MsgBoxStyle.Question, GetCultureString("000074")) = MsgBoxResult.Yes Then
                Me.grdcRMLinks.ActiveRow.Delete(False)
            End If
        End If
    End Sub

    Private Sub UltraSplitter1_SplitterDragCompleted(sender As Object, e As Infragistics.Win.Misc.SplitterDragCompletedEventArgs) Handles UltraSplitter1.SplitterDragCompleted
        ' Stores the width after each drag so Set_SplitterPos can restore it on a later call.
        objConnector.Settings.MailZuordnung_Kontakte = grpContacts.Width
    End Sub

    Private Sub UltraSplitter2_SplitterDragCompleted(sender As Object, e As Infragistics.Win.Misc.SplitterDragCompletedEventArgs) Handles UltraSplitter2.SplitterDragCompleted
        objConnector.Settings.MailZuordnung_Links = grpLinks.Width
    End Sub

#End Region

#Region "Private Helper"

    ' ------------------------------------------------------------------------------------
    ' --- Privat Helper -------------------------------------------------------------
    ' ------------------------------------------------------------------------------------

    Private Sub ShowcRMEntry(ByVal TableName As String, ByVal SID As String)
        Try
            Dim FieldName As String = String.Empty
            Dim ViewNumber As String = String.Empty

            ' Both sides are uppercased, so the match ignores case. Select Case takes the first
            ' matching branch, so a name equal to two configured tables resolves to the earlier
            ' one.
            Select Case TableName.ToUpper
                Case objConnector.Settings.Table_FIRMEN.ToUpper
                    FieldName = objConnector.Settings.FIRM_SID
                    ViewNumber = objConnector.Settings.cRM_CompanyView

                Case objConnector.Settings.Table_PERSONEN.ToUpper
                    FieldName = objConnector.Settings.PERS_SID
                    ViewNumber = objConnector.Settings.cRM_PersonView

                Case objConnector.Settings.Table_KOMMUNIKATION.ToUpper
                    FieldName = objConnector.Settings.KOMM_SID
                    ViewNumber = objConnector.Settings.cRM_CommView

                Case objConnector.Settings.Table_EMP.ToUpper
                    ' For the employee table, the SID field is chosen from the SID value itself by
                    ' GetEmpRelFieldByValue.
                    FieldName = GetEmpRelFieldByValue(SID)
                    ViewNumber = objConnector.Settings.cRM_EmployeeView

                Case Else
                    ' Any other table is searched across link slots 1 to 10, and the first
                    ' matching slot wins. Within a slot, a match on the main table or plural name
                    ' is checked before the sub table. If no slot matches, FieldName and
                    ' ViewNumber stay empty and the insufficient-parameters error below is logged.
                    For i = 1 To 10
                        With objConnector.Settings
                            If TableName.ToUpper = .LINK_Main_Table(i).ToUpper OrElse TableName.ToUpper = .LINK_Name_Plural(i).ToUpper Then
                                TableName = .LINK_Main_Table(i)
                                FieldName = objConnector.Settings.LINK_Main_ID(i)
                                ViewNumber = objConnector.Settings.cRM_LinkView(i)
                                Exit For
                            ElseIf TableName.ToUpper = .LINK_Sub_Table(i).ToUpper Then
                                FieldName = objConnector.Settings.LINK_Sub_ID(i)
                                ViewNumber = objConnector.Settings.cRM_LinkSubView(i)
                                Exit For
                            End If
                        End With
                    Next
            End Select

            ' All three values must be non-empty. A row with an empty SID, for example, is logged
            ' as an error instead of reaching GetcRXFile.
            If ViewNumber.Length > 0 AndAlso FieldName.Length > 0 AndAlso SID.Length > 0 Then
                Dim cRXFile As String = GetcRXFile(objConnector.Current_cRMProject_ID, ViewNumber, FieldName, SID)

                ' An empty path from GetcRXFile is treated as failure.
                If cRXFile.Length > 0 Then
                    ShowcRMRecord(cRXFile)
                Else
                    objLogger.Write("Corresponding record can't be shown in cRM (CRX file creation failed)", UNI_Logger.Log.UNILOG_MSGLEVEL.UL_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                objLogger.Write("Corresponding record can't be shown in cRM (insufficient parameters)", UNI_Logger.Log.UNILOG_MSGLEVEL.UL_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            ' Any exception is logged and not rethrown, so the grid event that called this method
            ' does not fail. This includes a Nothing TableName or SID hitting ToUpper or Length.
            objLogger.Write(ex, , System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try
    End Sub

    Private Sub Set_SplitterPos()
        Dim Splitterpos As Integer = objConnector.Settings.MailZuordnung_Kontakte

        ' Zero means no width has been stored. Me.Width * 0.5 is a Double that becomes an Integer
        ' on assignment, so width 600 gives 300. Width 601 gives 300.5, which VB rounds half to
        ' even, giving 300.
        If Splitterpos = 0 Then Splitterpos = Me.Width * 0.5
        Me.grpContacts.Width = Splitterpos

        Splitterpos = objConnector.Settings.MailZuordnung_Links

        If Splitterpos = 0 Then Splitterpos = Me.Width * 0.5
        ' The links group applies the same zero fallback, independently of the contacts width.
        Me.grpLinks.Width = Splitterpos
    End Sub

#End Region

End Class
