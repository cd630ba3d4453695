''' <summary>
''' A reusable, localized replacement for MsgBox that sets the title, icon and up to three buttons
''' from MsgBoxStyle flags and hands back the choice through DialogResult. ShowMessage must be
''' called before the form is shown: it stores the button to focus in btnFocus, which the Shown
''' handler applies once and clears. The resize handler grows and centers the window around the
''' label. Each button's click handler maps its localized caption back to a DialogResult and hides
''' the form, so the same instance can be reused.
''' </summary>
Public Class frmMsgBox
    Private btnFocus As Button = Nothing
    Private intBaseHeight As Integer = 0
    Private intBaseWidth As Integer = 0

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' The designer size is captured right after InitializeComponent as the minimum the resize
        ' logic grows from.
        intBaseHeight = Me.Height
        intBaseWidth = Me.Width

        Label1.MaximumSize = New Size(My.Computer.Screen.WorkingArea.Width - 205, My.Computer.Screen.WorkingArea.Height - 187)
        Me.DialogResult = DialogResult.None
    End Sub

    Private Sub frmMsgBox_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing without a button click, for example with the window's close box, reports Abort
        ' instead of None.
        If Me.DialogResult = DialogResult.None Then Me.DialogResult = DialogResult.Abort
    End Sub

    Private Sub frmMsgBox_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        If Not objOLAddinModule Is Nothing Then
            Me.BackColor = objOLAddinModule.ThemeBackColor
        End If
    End Sub

    Private Sub frmMsgBox_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize, Label1.SizeChanged
        ' The form only ever grows. With a base height of 150, a label 80 high and a picture box
        ' 48 high, the height becomes at least 150 + 32 = 182.
        If Label1.Height > PictureBox1.Height Then
            If Me.Height < intBaseHeight + (Label1.Height - PictureBox1.Height) Then Me.Height = intBaseHeight + (Label1.Height - PictureBox1.Height)
        End If

        If Label1.Width > 179 Then
            If Me.Width < intBaseWidth + (Label1.Width - 179) Then Me.Width = intBaseWidth + (Label1.Width - 179)
        End If

        ' The window is recentered in the screen's working area on every resize or label size
        ' change.
        Me.Location = New System.Drawing.Point(CInt((My.Computer.Screen.WorkingArea.Width - Me.Width) / 2), CInt((My.Computer.Screen.WorkingArea.Height - Me.Height) / 2))
    End Sub

    Private Sub frmMsgBox_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        If Not btnFocus Is Nothing Then
            btnFocus.Focus()
            ' Clearing btnFocus means focus is forced only on the first Shown after each
            ' ShowMessage call.
            btnFocus = Nothing
        End If
    End Sub

    Public Sub ShowMessage(Optional Prompt As String = "", Optional Flags As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional Title As String = "")
        ' The form is reused, so a result from the previous call is reset here.
        Me.DialogResult = DialogResult.None

        If Title.Length = 0 Then
            Title = My.Application.Info.ProductName.Replace("_", "-")
        End If

        Me.Text = Title
        Label1.Text = Prompt

        ' Exclamation (48) contains the bits of Critical (16) and Question (32), so it must be
        ' tested first. Information (64) and a plain value both fall through to the Information
        ' icon.
        If (Flags And MsgBoxStyle.Exclamation) = MsgBoxStyle.Exclamation Then
            PictureBox1.Image = ImageList1.Images("Exclamation")
        ElseIf (Flags And MsgBoxStyle.Question) = MsgBoxStyle.Question Then
            PictureBox1.Image = ImageList1.Images("Question")
        ElseIf (Flags And MsgBoxStyle.Critical) = MsgBoxStyle.Critical Then
            PictureBox1.Image = ImageList1.Images("Critical")
        Else
            PictureBox1.Image = ImageList1.Images("Information")
        End If

        ' The order of these tests matters because the button styles overlap bitwise. RetryCancel
        ' (5) holds the bits of OkCancel (1) and YesNo (4), and YesNoCancel (3) holds those of
        ' OkCancel and AbortRetryIgnore (2). For Flags = 3, the tests against 5 and 4 fail, and
        ' the YesNoCancel test then matches before the looser ones can.
        If (Flags And MsgBoxStyle.RetryCancel) = MsgBoxStyle.RetryCancel Then
            'Wiederholen/Abbrechen-Buttons
            Button2.Text = GetCultureString("000206") 'Wiederholen
            Button3.Text = GetCultureString("000114") 'Abbrechen

            Button1.Visible = False
            Button2.Visible = True
            Button3.Visible = True

            ' In two-button layouts, Button2 and Button3 are the visible pair, so DefaultButton2
            ' selects Button3.
            If (Flags And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                btnFocus = Button3
            ElseIf (Flags And MsgBoxStyle.OkOnly) = Nothing Then
                btnFocus = Button2
            End If
        ElseIf (Flags And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
            'Ja/Nein-Buttons 
            Button2.Text = GetCultureString("000208") 'Ja
            Button3.Text = GetCultureString("000209") 'Nein

            Button1.Visible = False
            Button2.Visible = True
            Button3.Visible = True

            If (Flags And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                btnFocus = Button3
            ElseIf (Flags And MsgBoxStyle.OkOnly) = Nothing Then
                btnFocus = Button2
            End If
        ElseIf (Flags And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
            'Ja/Nein/Abbrechen-Buttons 
            Button1.Text = GetCultureString("000208") 'Ja
            Button2.Text = GetCultureString("000209") 'Nein
            Button3.Text = GetCultureString("000114") 'Abbrechen

            Button1.Visible = True
            Button2.Visible = True
            Button3.Visible = True

            If (Flags And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                btnFocus = Button3
            ElseIf (Flags And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                btnFocus = Button2
            ElseIf (Flags And MsgBoxStyle.OkOnly) = Nothing Then
                btnFocus = Button1
            End If
        ElseIf (Flags And MsgBoxStyle.AbortRetryIgnore) = MsgBoxStyle.AbortRetryIgnore Then
            'Abbrechen/Wiederholen/Ignorieren-Buttons
            Button1.Text = GetCultureString("000114") 'Abbrechen
            Button2.Text = GetCultureString("000206") ' Wiederholen
            Button3.Text = GetCultureString("000207") 'Ignorieren

            Button1.Visible = True
            Button2.Visible = True
            Button3.Visible = True

            If (Flags And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                btnFocus = Button3
            ElseIf (Flags And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                btnFocus = Button2
            ElseIf (Flags And MsgBoxStyle.OkOnly) = Nothing Then
                btnFocus = Button1
            End If
        ElseIf (Flags And MsgBoxStyle.OkCancel) = MsgBoxStyle.OkCancel Then
            'OK/Abbrechen-Button

            Button2.Text = GetCultureString("000119") '"Ok"
            Button3.Text = GetCultureString("000114") ' "Abbrechen"

            Button1.Visible = False
            Button2.Visible = True
            Button3.Visible = True

            If (Flags And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                btnFocus = Button3
            ElseIf (Flags And MsgBoxStyle.OkOnly) = Nothing Then
                btnFocus = Button2
            End If
        Else
            Button2.Text = GetCultureString("000119") '"Ok" 

            Button1.Visible = False
            Button2.Visible = True
            Button3.Visible = False

            btnFocus = Button2
        End If

        ' This is true only when the MsgBoxSetForeground bit is already present in Flags.
        If (Flags Or MsgBoxStyle.MsgBoxSetForeground) = Flags Then
            Me.TopMost = True
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        ' The result is found by comparing the caption with the same localized strings ShowMessage
        ' assigned. A caption that matches none of them leaves DialogResult at None.
        Select Case Button1.Text
            Case GetCultureString("000208") 'Ja
                Me.DialogResult = DialogResult.Yes
            Case GetCultureString("000114") 'Abbrechen
                Me.DialogResult = DialogResult.Cancel
        End Select

        ' Hiding instead of disposing keeps the instance for the next ShowMessage call.
        Me.Hide()
    End Sub

    Private Sub Button2_Click(sender As Object, e As System.EventArgs) Handles Button2.Click
        ' Button2 can carry OK, Retry, Yes or No depending on the layout chosen in ShowMessage.
        Select Case Button2.Text
            Case GetCultureString("000119") '"Ok"
                Me.DialogResult = DialogResult.OK
            Case GetCultureString("000206") ' Wiederholen
                Me.DialogResult = DialogResult.Retry
            Case GetCultureString("000208") 'Ja
                Me.DialogResult = DialogResult.Yes
            Case GetCultureString("000209") 'Nein
                Me.DialogResult = DialogResult.No
        End Select

        Me.Hide()
    End Sub

    Private Sub Button3_Click(sender As Object, e As System.EventArgs) Handles Button3.Click
        ' Button3 carries Cancel, Ignore or No. In the RetryCancel, OkCancel and YesNoCancel
        ' layouts, Abbrechen maps to Cancel here.
        Select Case Button3.Text
            Case GetCultureString("000114") 'Abbrechen
                Me.DialogResult = DialogResult.Cancel
            Case GetCultureString("000207") 'Ignorieren
                Me.DialogResult = DialogResult.Ignore
            Case GetCultureString("000209") 'Nein
                Me.DialogResult = DialogResult.No
        End Select

        Me.Hide()
    End Sub
End Class
