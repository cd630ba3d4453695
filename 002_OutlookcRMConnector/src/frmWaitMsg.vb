''' <summary>
''' Hinweisfenster "Bitte warten" mit Fortschrittsbalken, das während langer Ladevorgänge auf dem
''' UI-Thread angezeigt wird. Da der Thread dabei blockiert ist, zeichnet sich das Fenster bei
''' ShowMessage und Percent selbst neu.
''' </summary>
Public Class frmWaitMsg

    Public Sub New()
        MyBase.New()

        'Das Formular verwendet den Windows Form-Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Zeigt das Fenster (nicht modal) mit der Meldung an.
    ''' </summary>
    Public Sub ShowMessage(ByVal Message As String)
        lblMessage.Text = IsNullOrNothing(Message, "").ToString
        ProgressBar1.Value = 0
        If Not Me.Visible Then Me.Show()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Fortschritt in Prozent (0 bis 100); Werte außerhalb werden begrenzt.
    ''' </summary>
    Public Property Percent As Integer
        Get
            Return ProgressBar1.Value
        End Get
        Set(ByVal value As Integer)
            If value > ProgressBar1.Maximum Then
                value = ProgressBar1.Maximum
            ElseIf value < ProgressBar1.Minimum Then
                value = ProgressBar1.Minimum
            End If
            ProgressBar1.Value = value
            If Me.Visible Then Me.Refresh()
        End Set
    End Property

#Region "Theme"
    Private Sub frmWaitMsg_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If objOLAddinModule IsNot Nothing Then Me.BackColor = objOLAddinModule.ThemeBackColor
    End Sub
#End Region

End Class
