Friend Class frmSelectcRMProject
    ''' <summary>
    ''' Empty means no project was chosen; only OK with a selected entry sets a path.
    ''' </summary>
    Friend SelectedProject As String = String.Empty

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Language_Changed-Handler hinzufügen
        AddHandler modLanguage.LanguageChanged, AddressOf Me.Language_Changed
        ' Sprache aktualisieren
        Call Language_Changed()

    End Sub

    Private Sub Language_Changed()

        Me.Text = GetCultureString("000197")
        Label1.Text = GetCultureString("000198")
        Button3.Text = GetCultureString("000199")
        Button2.Text = GetCultureString("000102")
        Button1.Text = GetCultureString("000101")

    End Sub

    Private Sub frmSelectcRMProject_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

        ' Language_Changed-Handler entfernen
        RemoveHandler modLanguage.LanguageChanged, AddressOf Me.Language_Changed

    End Sub

    Private Sub frmSelectcRMProject_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint

        ' Read again on every paint so a theme change shows without reopening the dialog.
        Me.BackColor = objOLAddinModule.ThemeBackColor

    End Sub

    Friend Sub Fill_ProjectCombo(ByVal ProjectPaths() As String)

        Dim intCounter As Integer

        ' Cleared so a reused instance never returns a choice from an earlier showing.
        SelectedProject = ""

        With Me.ComboBox1
            .Items.Clear()
            ' An empty array leaves the list empty with no selection, so OK then returns an empty
            ' string.
            If ProjectPaths.Length > 0 Then
                For intCounter = 0 To ProjectPaths.GetUpperBound(0)
                    .Items.Add(ProjectPaths(intCounter))
                Next
                .SelectedIndex = 0
            End If
        End With

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        SelectedProject = ""

        ' Dialogresult auf Cancel stellen
        Me.DialogResult = DialogResult.Cancel
        '
        ' Form allerdings nicht schließen...
        ' z.B. kann das ja ein User-Free-Form sein,
        ' welches von der aufrufenden Instanz noch
        ' auf ein anderes zu öffnendes Form "beliehen"
        ' wird; in diesem Fall kommt es z.B. zu einem
        ' doppelten Unload des gemeinsam genutzten Form,
        ' was oft zu merkwürdigen Ergebnissen führt...
        ' => das übernimmt hier ausschließlich der Aufrufer 
        Me.Hide()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        'Projekt ermitteln
        With Me.ComboBox1
            ' With no selection the result is an empty string, never Nothing.
            If .SelectedIndex > -1 Then
                SelectedProject = .Items.Item(.SelectedIndex).ToString
            Else
                SelectedProject = ""
            End If
        End With

        ' Dialogresult auf OK stellen
        Me.DialogResult = DialogResult.OK
        '
        ' Form allerdings nicht schließen...
        ' z.B. kann das ja ein User-Free-Form sein,
        ' welches von der aufrufenden Instanz noch
        ' auf ein anderes zu öffnendes Form "beliehen"
        ' wird; in diesem Fall kommt es z.B. zu einem
        ' doppelten Unload des gemeinsam genutzten Form,
        ' was oft zu merkwürdigen Ergebnissen führt...
        ' => das übernimmt hier ausschließlich der Aufrufer 
        Me.Hide()

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        Dim dlg As OpenFileDialog
        Dim intIndex As Integer
        Dim strInitialDirectory As String = String.Empty

        Try
            dlg = Me.OpenFileDialog1
            ' Tries the projects folder first, then the solutions folder, and falls back to the
            ' Program Files root, so the file dialog always opens in a folder that exists.
            strInitialDirectory = AddSlash(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)) & "combit\projekte\"
            If Not My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                strInitialDirectory = AddSlash(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)) & "combit\crm\solutions\"
                If Not My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    strInitialDirectory = AddSlash(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles))
                End If
            End If
            dlg.InitialDirectory = strInitialDirectory

            If dlg.ShowDialog(CType(Me, IWin32Window)) = DialogResult.OK Then
                'Neues Projekt erstellen
                intIndex = ComboBox1.Items.Add(dlg.FileName)
                ComboBox1.SelectedIndex = intIndex
                Dim objEnvironment As New clscRM_Environment
            End If
        Catch ex As Exception
            ' Any failure is only logged; the form stays open and the list is unchanged.
            objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

    End Sub

End Class
