''' <summary>
''' Auswahl eines oder mehrerer Felder aus einer Werteliste (z. B. die Mail-Felder einer Tabelle
''' für die Sicht MAILADRESSEN). Dieselbe Instanz kann mehrmals mit ShowFields angezeigt werden.
''' </summary>
Public Class frmSelectField

    Private lstSelected As New List(Of String)

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        btnOK.Text = GetCultureString("000119")
        btnCancel.Text = GetCultureString("000114")
    End Sub

    ''' <summary>
    ''' Zeigt die Einträge der Werteliste zur Auswahl an (modal). Bei OK enthält SelectedFields die
    ''' Datenwerte der angehakten Einträge (auch keiner).
    ''' </summary>
    ''' <param name="Fields">Auswahlliste (Datenwert = Feldname)</param>
    ''' <param name="Caption">Fenstertitel</param>
    Public Function ShowFields(ByVal Fields As Infragistics.Win.ValueList, ByVal Caption As String) As DialogResult
        Dim enumResult As DialogResult = DialogResult.Cancel
        Dim lstValues As New List(Of String)

        lstSelected.Clear()
        lstFields.Items.Clear()
        Me.Text = IsNullOrNothing(Caption, "").ToString
        Me.DialogResult = DialogResult.None

        If Fields IsNot Nothing Then
            For Each objItem As Infragistics.Win.ValueListItem In Fields.ValueListItems
                lstFields.Items.Add(objItem.DisplayText, False)
                lstValues.Add(IsNullOrNothing(objItem.DataValue, objItem.DisplayText).ToString)
            Next
        End If

        If objFormsManager IsNot Nothing Then
            enumResult = objFormsManager.ShowForm(Me, True)
        Else
            enumResult = Me.ShowDialog()
        End If

        If enumResult = DialogResult.OK Then
            For Each intIndex As Integer In lstFields.CheckedIndices
                lstSelected.Add(lstValues(intIndex))
            Next
        End If

        Return enumResult
    End Function

    ''' <summary>
    ''' Die bei der letzten Anzeige gewählten Feldnamen
    ''' </summary>
    Public ReadOnly Property SelectedFields As List(Of String)
        Get
            Return lstSelected
        End Get
    End Property

    Private Sub btnOK_Click(sender As Object, e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
    End Sub

#Region "Theme"
    Private Sub frmSelectField_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If objOLAddinModule IsNot Nothing Then Me.BackColor = objOLAddinModule.ThemeBackColor
    End Sub
#End Region

End Class
