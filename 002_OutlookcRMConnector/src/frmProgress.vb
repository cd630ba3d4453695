Public Class frmProgress

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'Das Formular verwendet den Windows Form-Designer.
        'Diese Anforderung ist für den Designer erforderlich.
        InitializeComponent()

        AddHandler modLanguage.LanguageChanged, AddressOf Language_Changed
        ' Called once directly so the button text is set before any language change occurs.
        Language_Changed()

    End Sub

#End Region

    Private Sub Language_Changed()
        Me.Button1.Text = GetCultureString("000102")
    End Sub
    Private Sub frmProgress_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler modLanguage.LanguageChanged, AddressOf Language_Changed
    End Sub
    Private Sub frmProgress_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        '
        ' If the user changes the Theme we need to change back colors
        ' So we don't look out of place on the parent form
        '
        Me.BackColor = objOLAddinModule.ThemeBackColor
    End Sub

    Public Property Value() As Integer
        Set(ByVal Pos As Integer)
            ' ProgressBar.Value throws outside Minimum..Maximum, so positions are clamped. With
            ' Maximum 100, a value of 150 shows as 100.
            If Pos > Me.ProgressBar1.Maximum Then
                Pos = Me.ProgressBar1.Maximum
            ElseIf Pos < Me.ProgressBar1.Minimum Then
                Pos = Me.ProgressBar1.Minimum
            End If

            Me.ProgressBar1.Value = Pos
        End Set
        Get
            Return Me.ProgressBar1.Value
        End Get
    End Property


    Public ParentProcess As clsSyncAll
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' Without a ParentProcess the button does nothing. The sync stops only when clsSyncAll
        ' checks AbortSync, and the form is hidden, not closed.
        If Not ParentProcess Is Nothing Then
            'Synchronisations-Klasse anweisen, die Arbeit abzubrechen:
            ParentProcess.AbortSync = True
            'Jetzt muss die Klasse ihre Arbeit einstellen.
            'Anzeige der Abarbeitung verstecken:
            Me.Hide()
        End If
    End Sub

    Private Sub frmProgress_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        'Den aktuellen Focus anzeigen:
        Refresh()
    End Sub

    Private Sub frmProgress_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        Refresh()
    End Sub

    Private Sub frmProgress_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Refresh()
    End Sub

End Class
