' Collects one line or a block of text from the user. ShowRequest resets the result and fills in
' the title, prompt and default text; the caller then shows the form and reads InputValue once it
' is hidden. Button3 yields OK and Button1 yields Cancel, while any other close yields Abort.
Imports System.ComponentModel
Public Class frmInput

    Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Button1.Text = GetCultureString("000114")
        Button3.Text = GetCultureString("000119")
    End Sub

    Public Sub ShowRequest(Optional ByVal Prompt As String = "", Optional ByVal Title As String = "", Optional ByVal DefaultValue As String = "", Optional ByVal AllowMultiLine As Boolean = False)
        ' Resetting to None lets FormClosing tell a window close apart from a button press, even
        ' when the form is reused.
        DialogResult = DialogResult.None

        Me.Text = Title
        UltraLabel1.Text = Prompt
        uteSupporttext.Text = DefaultValue

        If AllowMultiLine = True Then
            Me.uteSupporttext.Multiline = True
            Me.uteSupporttext.WordWrap = True

            Me.Height = 350
        Else
            Me.uteSupporttext.Multiline = False
            Me.uteSupporttext.WordWrap = False

            Me.Height = 168
        End If

    End Sub


    Private Sub frmInput_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        ' Static keeps this flag across activations of the instance, so the saved position is
        ' applied only on the first activation.
        Static firstTime As Boolean = False
        If firstTime = False Then
            objConnector.Settings.Form_SetPosition(Me, "")
            firstTime = True
        End If
    End Sub

    Public ReadOnly Property InputValue As String
        Get
            Return uteSupporttext.Text
        End Get
    End Property

    Private Sub frmInput_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close without a button choice becomes Abort; OK or Cancel set by the buttons are
        ' kept.
        If Me.DialogResult = Windows.Forms.DialogResult.None Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End If
    End Sub

#Region "Theme"
    Private Sub frmInput_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Me.BackColor = objOLAddinModule.ThemeBackColor
    End Sub
#End Region

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        objConnector.Settings.Form_SavePosition(Me, "")

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ' Hiding instead of closing leaves the text box readable through InputValue afterwards.
        Me.Hide()
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        objConnector.Settings.Form_SavePosition(Me, "")

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub
End Class
