Imports System.IO

''' <summary>
''' Log-Viewer: zeigt in Karteikarte Quick die Infos des Aufrufers und in Karteikarte Log die
''' Einträge der Logdatei(en) unter LogPath
''' </summary>
Public Class frmDebLog

    Public Property App_Title As String = ""
    Public Property App_Version As String = ""
    ''' <summary>Verzeichnis der Logdatei(en)</summary>
    Public Property LogPath As String = ""
    ''' <summary>Verzeichnis der Konfig-Datei UNI_Logger.config</summary>
    Public Property ConfigPath As String = ""
    ''' <summary>Eigene Info-Settings des Aufrufers (Karteikarte Quick)</summary>
    Public Property AppInfos As List(Of KeyValuePair(Of String, String))

    Private Sub frmDebLog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Text = App_Title & " " & App_Version & " - Log"

        ' Karteikarte Quick: eigene Daten, dann die des Aufrufers
        lvwQuick.Items.Clear()
        AddQuickInfo("Anwendung", App_Title)
        AddQuickInfo("Version", App_Version)
        AddQuickInfo("Logpfad", LogPath)
        AddQuickInfo("Konfig-Pfad", ConfigPath)
        If AppInfos IsNot Nothing Then
            For Each kvp As KeyValuePair(Of String, String) In AppInfos
                AddQuickInfo(kvp.Key, kvp.Value)
            Next
        End If

        ' Karteikarte Log: vorhandene Logdateien, die neueste zuerst
        cmbLogFile.Items.Clear()
        If Directory.Exists(LogPath) Then
            Dim aryFiles() As FileInfo = New DirectoryInfo(LogPath).GetFiles("*.log")
            Array.Sort(aryFiles, Function(a, b) b.LastWriteTime.CompareTo(a.LastWriteTime))
            For Each fi As FileInfo In aryFiles
                cmbLogFile.Items.Add(fi.Name)
            Next
        End If
        If cmbLogFile.Items.Count > 0 Then cmbLogFile.SelectedIndex = 0
    End Sub

    Private Sub AddQuickInfo(Key As String, Value As String)
        lvwQuick.Items.Add(New ListViewItem(New String() {Key, Value}))
    End Sub

    Private Sub cmbLogFile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLogFile.SelectedIndexChanged, btnRefresh.Click
        lvwLog.Items.Clear()
        If cmbLogFile.SelectedItem Is Nothing Then Exit Sub

        Dim strFile As String = Path.Combine(LogPath, cmbLogFile.SelectedItem.ToString)
        Dim strData As String
        Try
            ' Die Datei ist evtl. gerade vom Logger geöffnet
            Using fs As New FileStream(strFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), sr As New StreamReader(fs, True)
                strData = sr.ReadToEnd
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End Try

        ' Einträge enden mit CRLF, Felder sind mit "°|°" getrennt
        lvwLog.BeginUpdate()
        For Each strRecord As String In strData.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            lvwLog.Items.Add(New ListViewItem(strRecord.Split(New String() {"°|°"}, 7, StringSplitOptions.None)))
        Next
        lvwLog.EndUpdate()
    End Sub
End Class
