Imports System.Threading
Imports UNI_Logger

''' <summary>
''' The logger as the add-in uses it: the config file beside the calling assembly, the worker
''' writing the buffered messages, the viewer opened by Show.
''' </summary>
Public Class LoggerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own temporary log folder, because xUnit creates a new class instance for
    ''' every test; the "N" format gives a GUID without dashes, and Dispose removes the folder
    ''' again.
    ''' </summary>
    Private ReadOnly strLogDir As String = Path.Combine(Path.GetTempPath(), "unilog_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The logger reads its settings from UNI_Logger.config beside the calling assembly, so every
    ''' test writes this one shared file, and Dispose deletes it.
    ''' </summary>
    Private ReadOnly strConfig As String = Path.Combine(Path.GetDirectoryName(GetType(LoggerTests).Assembly.Location), "UNI_Logger.config")

    ''' <summary>
    ''' Builds the settings XML: PauseSeconds 1 makes the worker's rounds one second apart, at most
    ''' 500 messages go out per write, and the file size limit defaults to 3 MB with SafeLog off.
    ''' </summary>
    Private Sub WriteConfig(DebugLevel As Integer, Mode As String, Optional MaxMbs As Integer = 3, Optional SafeLog As Integer = 0)
        Directory.CreateDirectory(strLogDir)
        ' written beside it and renamed over it: a worker reading a half-written file shows the XML error box
        File.WriteAllText(strConfig & ".new", "<Settings><LogFilePath>" & strLogDir & "</LogFilePath><DebugLevel>" & DebugLevel &
                          "</DebugLevel><PauseSeconds>1</PauseSeconds><MaxMessagesPerWrite>500</MaxMessagesPerWrite><LogFileMode>" & Mode &
                          "</LogFileMode><LogFileMaxMbs>" & MaxMbs & "</LogFileMaxMbs><SafeLog>" & SafeLog & "</SafeLog><Encoding>UTF8</Encoding></Settings>")
        ' File.Replace needs an existing target and File.Move fails on one, so the branch picks
        ' the call that fits; no backup copy is kept.
        If File.Exists(strConfig) Then File.Replace(strConfig & ".new", strConfig, Nothing) Else File.Move(strConfig & ".new", strConfig)
    End Sub

    ''' <summary>
    ''' Polls up to 100 times at 100 ms, about ten seconds, and returns the whole file once it
    ''' contains the text; otherwise it throws an xUnit exception naming the file, which fails the
    ''' test.
    ''' </summary>
    Private Function WaitForText(FileName As String, Text As String) As String
        Dim strFile As String = Path.Combine(strLogDir, FileName)
        For i As Integer = 1 To 100
            If File.Exists(strFile) Then
                Dim strData As String = File.ReadAllText(strFile)
                If strData.Contains(Text) Then Return strData
            End If
            Thread.Sleep(100)
        Next
        Throw New Xunit.Sdk.XunitException(Text & " not written to " & strFile)
    End Function

    <Fact>
    Public Sub Write_KeepsOnlyLevelsUpToDebugLevel()
        ' With DebugLevel 2, the test expects error and warning entries to be kept and info and
        ' debug entries to be dropped.
        WriteConfig(2, "MaxSize")
        Using objLog As New Log
            objLog.Write("detail-msg", Log.UNILOG_MSGLEVEL.UNILOG_DEBUG, "Mod", "Proc")
            objLog.Write("info-msg", Log.UNILOG_MSGLEVEL.UNILOG_MSGLEVEL_INFO, "Mod", "Proc")
            objLog.Write("error-msg", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, "Mod", "Proc")
            objLog.Write("warning-msg", Log.UNILOG_MSGLEVEL.LL_WARNING, "Mod", "Proc")
            ' Waits for the message written last, then checks that the earlier, filtered ones are
            ' absent.
            Dim strData As String = WaitForText("debug.log", "warning-msg")
            ' An entry joins module.procedure, the level's name and the message with the separator
            ' °|°.
            Assert.Contains("Mod.Proc°|°Fehler°|°error-msg", strData)
            Assert.Contains("°|°Warnung°|°warning-msg", strData)
            Assert.DoesNotContain("info-msg", strData)
            Assert.DoesNotContain("detail-msg", strData)
            ' messages from several threads while the worker takes them: each arrives once
            Dim lstThreads As List(Of Thread) = Enumerable.Range(1, 4).Select(Function(n) New Thread(Sub()
                                                                                                          For i As Integer = 1 To 1000
                                                                                                              objLog.Write("t" & n & "-" & i & "!", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, "Mod", "Proc")
                                                                                                          Next
                                                                                                      End Sub)).ToList
            lstThreads.ForEach(Sub(t) t.Start())
            lstThreads.ForEach(Sub(t) t.Join())
            ' The wait ends when every thread's 1000th message has arrived, so the count below
            ' sees a complete file.
            Assert.True(WaitFor(Function()
                                    strData = File.ReadAllText(Path.Combine(strLogDir, "debug.log"))
                                    Return Enumerable.Range(1, 4).All(Function(n) strData.Contains("t" & n & "-1000!"))
                                End Function, 20))
            ' 4 threads × 1000 messages = 4000 matches; a lost or doubled message changes the
            ' count. The leading ° keeps other text from matching.
            Assert.Equal(4000, Text.RegularExpressions.Regex.Matches(strData, "°t\d-\d+!").Count)
        End Using
        ' with SafeLog, what is still buffered at Dispose goes to the worker's file
        WriteConfig(2, "MaxSize", SafeLog:=1)
        Dim objSafe As New Log
        Thread.Sleep(300)
        objSafe.Write("buffered-msg", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, "Mod", "Proc")
        ' Dispose follows the Write well inside the one-second pause, and the next line reads the
        ' file without waiting, so the message must have been written by Dispose.
        objSafe.Dispose()
        Assert.Contains("buffered-msg", File.ReadAllText(Path.Combine(strLogDir, "debug.log")))
    End Sub

    <Fact>
    Public Sub LogFileMode_NamesTheFileByPeriod()
        Using objLog As New Log
            For Each kvp In {New KeyValuePair(Of String, String)("Hourly", Now.ToString("yyyy-MM-dd_HH") & ".log"),
                             New KeyValuePair(Of String, String)("Daily", Now.ToString("yyyy-MM-dd") & ".log"),
                             New KeyValuePair(Of String, String)("Monthly", Now.ToString("yyyy-MM") & ".log")}
                ' The 1500 ms sleep that follows is longer than the one-second PauseSeconds, so
                ' the worker has at least one round to read the new mode.
                WriteConfig(4, kvp.Key)
                Thread.Sleep(1500) ' der Worker lädt die Konfig in jeder Runde neu
                objLog.Write("mode-" & kvp.Key, Log.UNILOG_MSGLEVEL.Detail, "Mod", "Proc")
                WaitForText(kvp.Value, "mode-" & kvp.Key)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub MaxSize_CutsOldEntriesFromTheFileStart()
        ' A limit of 1 MB against 1200 entries of more than 1000 characters each, over 1.2 MB in
        ' all, forces at least one cut.
        WriteConfig(4, "MaxSize", 1)
        Using objLog As New Log
            Dim strBlock As New String("x"c, 1000)
            For i As Integer = 1 To 1200
                objLog.Write("entry" & i & " " & strBlock, Log.UNILOG_MSGLEVEL.Info, "Mod", "Proc")
            Next
            objLog.Write("last-entry", Log.UNILOG_MSGLEVEL.Info, "Mod", "Proc")
            ' the worker cuts the file right after the round's append, so the cut may come a moment later
            Dim strData As String = WaitForText("debug.log", "last-entry")
            Assert.True(WaitFor(Function()
                                    strData = File.ReadAllText(Path.Combine(strLogDir, "debug.log"))
                                    ' The message text is ASCII, so the character count stands in
                                    ' for the byte size checked against 1024 × 1024.
                                    Return strData.Contains("last-entry") AndAlso strData.Length <= 1024 * 1024
                                End Function, 10))
            ' The separator before it and the trailing space keep entry10 through entry1200 from
            ' matching.
            Assert.DoesNotContain("°|°entry1 ", strData)
            ' nach dem Schnitt beginnt die Datei mit einem ganzen Eintrag
            Assert.Matches("^\d\d\.\d\d\.\d{4} ", strData)
        End Using
    End Sub

    <Fact>
    Public Sub Show_OpensViewerWithAppInfosAndEntries()
        WriteConfig(4, "MaxSize")
        Using objLog As New Log
            objLog.Write("viewer-entry", Log.UNILOG_MSGLEVEL.Info, "Mod", "Proc")
            WaitForText("debug.log", "viewer-entry")
            ' The pairs passed to Show fill the viewer's quick-info list; DoEvents lets the form
            ' appear before it is looked up.
            objLog.Show(New List(Of KeyValuePair(Of String, String)) From {New KeyValuePair(Of String, String)("Modus", "Netzwerk")})
            Application.DoEvents()
            Dim frm As frmDebLog = Application.OpenForms.OfType(Of frmDebLog).Single
            Assert.True(frm.Visible)
            Assert.Contains(frm.lvwQuick.Items.Cast(Of ListViewItem), Function(it) it.Text = "Modus" AndAlso it.SubItems(1).Text = "Netzwerk")
            ' In the log list, sub-item 6 holds an entry's message text.
            Assert.Contains(frm.lvwLog.Items.Cast(Of ListViewItem), Function(it) it.SubItems(6).Text = "viewer-entry")
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The shared config is deleted so the next test starts without it; a failure to delete the log
    ''' folder is swallowed so that cleanup cannot fail the test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(strConfig)
        Try
            Directory.Delete(strLogDir, True)
        Catch
        End Try
    End Sub
End Class
