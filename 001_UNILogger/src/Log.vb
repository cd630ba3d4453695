' Buffers log lines from any thread in one shared collection and lets a background worker append
' them to a file in batches. Write filters each message by level, builds one line of
' "°|°"-separated fields and adds it to the buffer under a lock on the collection. Each round, the
' worker reloads the XML settings, waits, copies the oldest messages, appends them to the file and
' only then removes them. The constructor loads the settings and starts the worker, and Dispose
' stops it before optionally flushing what is left. Show opens a viewer form that is handed the
' parent assembly's name, version and paths.
Option Explicit On

Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

''' <summary>
''' The buffer colMessages is shared between callers of Write, the worker thread and Dispose, and it
''' also serves as their lock object. objSettings is replaced by the worker on every round while
''' Write and Show read it.
''' </summary>
Public Class Log
    Implements IDisposable

#Region "Nested Types"

    ''' <summary>
    ''' Lower numbers are more severe. Write drops a message when its number exceeds
    ''' Settings.DebugLevel: with DebugLevel 2, Error (0), State (1) and Warning (2) are kept, while
    ''' Info (3) and Detail (4) are dropped. Every alias below carries one of these five values, so
    ''' Write's Select Case treats an alias exactly like its base level.
    ''' </summary>
    Public Enum UNILOG_MSGLEVEL As Integer ' Nachrichtenstufen
        [Error] = 0
        State = 1
        Warning = 2
        Info = 3
        Detail = 4
        ' Namen, unter denen die Aufrufer dieselben Stufen schreiben
        UNILOG_ERROR = [Error]
        UNILOG_ERR = [Error]
        UNILOG_ERROR_MSG = [Error]
        UNILOG_MSGLEVEL_ERROR = [Error]
        UNILOG_MSGLEVELERROR = [Error]
        UNILOG_DB_ERROR = [Error]
        UNILOG_CONNECTION_FAILED = [Error]
        UNILOG_FATAL = [Error]
        UNILOG_MSGLEVEL_FATAL_ERROR = [Error]
        UNILOG_MSGLEVEL_UNEXPECTED = [Error]
        LOGLEVEL_ERROR = [Error]
        LEVEL_ERROR = [Error]
        LL_ERROR = [Error]
        UL_ERROR = [Error]
        FAILURE = [Error]
        Disaster = [Error]
        UNILOG_WARNING = Warning
        UNILOG_WARN = Warning
        UNILOG_WARNING_MSG = Warning
        UNILOG_WARNING_L1 = Warning
        UNILOG_MSGLEVEL_WARNING = Warning
        LEVEL_WARNING = Warning
        LL_WARNING = Warning
        WARNING_MSG = Warning
        UNILOG_INFO = Info
        UNILOG_INFO_MSG = Info
        UNILOG_INFORMATION_MSG = Info
        UNILOG_MSGLEVEL_INFO = Info
        UNILOG_MSGLEVELINFO = Info
        UNILOG_MSGLEVELNOTE = Info
        UNILOG_SYSTEMINFO = Info
        UNILOG_MESSAGE = Info
        UNILOG_LEVEL_MESSAGE = Info
        LOG_INFO = Info
        LL_INFO = Info
        ElseMsg = Info
        UNILOG_DEBUG = Detail
        UNILOG_DEBUG2 = Detail
        UNILOG_DEBUG_INFO = Detail
        UNILOG_DEBUG_INFO_L3 = Detail
        UNILOG_TRACE = Detail
        UNILOG_CONFIG = Detail
        UNILOG_MESSAGEDETAIL = Detail
        UNILOG_MSGLEVEL_FINEST = Detail
        LOGLEVEL_DEBUG = Detail
        LEVEL_DEBUG = Detail
        DEBUG_VERBOSE = Detail
    End Enum

    ''' <summary>
    ''' Konfigurations-Klasse
    ''' </summary>
    <Serializable, System.Xml.Serialization.XmlRoot(ElementName:="Settings")>
    Public Class Settings
        Private _LogFilePath As String = ""
        ''' <summary>
        ''' With the default 0, Write's filter still lets level-0 (Error) messages through. A value
        ''' of -1 makes the worker empty the buffer on each round instead of writing it.
        ''' </summary>
        Private _DebugLevel As Integer = 0
        Private _PauseSeconds As Integer = 1
        Private _MaxMessagesPerWrite As Integer = 500
        Private _LogFileMode As String = "MaxSize"
        Private _LogFileMaxMbs As Integer = 3
        Private _SafeLog As Boolean = False
        ''' <summary>
        ''' This is the encoding for every append and rewrite of the log file. The XML file sets it
        ''' through EncodingXML.
        ''' </summary>
        Private _Encoding As Encoding = Encoding.Unicode

        ''' <summary>
        ''' Dateipfad für das Log
        ''' </summary>
        Public Property LogFilePath As String
            Get
                Return _LogFilePath
            End Get
            Set(value As String)
                _LogFilePath = value
            End Set
        End Property

        ''' <summary>
        ''' Detailtiefe des Logging (0=kein Logging, Default=0)
        ''' </summary>
        Public Property DebugLevel As Integer
            Get
                Return _DebugLevel
            End Get
            Set(value As Integer)
                _DebugLevel = value
            End Set
        End Property

        ''' <summary>
        ''' Pause [Sekunden] für den TraceWorker-Thread (1)
        ''' </summary>
        Public Property PauseSeconds As Integer
            Get
                Return _PauseSeconds
            End Get
            Set(value As Integer)
                _PauseSeconds = value
            End Set
        End Property

        ''' <summary>
        ''' Max. Anzahl an Log-Zeilen, die in einer Iteration bearbeitet werden
        ''' </summary>
        Public Property MaxMessagesPerWrite As Integer
            Get
                Return _MaxMessagesPerWrite
            End Get
            Set(value As Integer)
                _MaxMessagesPerWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Methode zur Logdatei-Pfadversion 
        ''' (HOURLY=pro Stunde eine Datei, DAILY=pro Tag eine Datei,
        ''' WEEKLY=pro Woche eine Datei, MONTHLY=pro Monat eine Datei
        ''' MAXSIZE=begrenzte Dateigröße (Default))
        ''' </summary>
        Public Property LogFileMode As String
            Get
                Return _LogFileMode
            End Get
            Set(value As String)
                _LogFileMode = value
            End Set
        End Property

        ''' <summary>
        ''' Max Bytes der Logdatei nach Anzahl MB in LogFileMaxMbs
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property LogFileMaxBytes As Long
            Get
                ' Multiplies by 1024 twice, so the default 3 gives 3,145,728. The product is
                ' formed in Integer before it is widened to Long, so LogFileMaxMbs stays within
                ' 2047.
                Return _LogFileMaxMbs * 1024 * 1024
            End Get
        End Property

        ''' <summary>
        ''' Max. Logdateigröße in MB bei LogFileMode = MAXSIZE (3)
        ''' </summary>
        Public Property LogFileMaxMbs As Integer
            Get
                Return _LogFileMaxMbs
            End Get
            Set(value As Integer)
                _LogFileMaxMbs = value
            End Set
        End Property

        ''' <summary>
        ''' Werden beim Beenden noch gepufferte Nachrichten weggeschrieben? (1/True oder 0/False)
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property SafeLog As Boolean
            Get
                Return _SafeLog
            End Get
        End Property
        ''' <summary>
        ''' XmlSerializer only writes read/write properties, so this integer twin carries the
        ''' read-only SafeLog. Reading gives 1 or 0. On writing, any nonzero value means True, so 2
        ''' also turns SafeLog on.
        ''' </summary>
        <XmlElement(ElementName:="SafeLog")>
        Public Property SafeLogXML As Integer
            Get
                Return IIf(_SafeLog, 1, 0)
            End Get
            Set(value As Integer)
                _SafeLog = IIf(value = 0, False, True)
            End Set
        End Property

        ''' <summary>
        ''' LogFile-Kodierung
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property Encoding As Encoding
            Get
                Return _Encoding
            End Get
        End Property

        ''' <summary>
        ''' The setter trims and upper-cases the name, so " utf8 " selects UTF8 and is written back
        ''' as "UTF8". Any unknown name, including "Default", selects Encoding.Default. The getter
        ''' returns "Default" for any encoding not listed here.
        ''' </summary>
        <XmlElement(ElementName:="Encoding")>
        Public Property EncodingXML As String
            Get
                If _Encoding.Equals(Encoding.ASCII) Then Return "ASCII"
                If _Encoding.Equals(Encoding.BigEndianUnicode) Then Return "BigEndianUnicode"
                If _Encoding.Equals(Encoding.Unicode) Then Return "Unicode"
                If _Encoding.Equals(Encoding.UTF32) Then Return "UTF32"
                If _Encoding.Equals(Encoding.UTF7) Then Return "UTF7"
                If _Encoding.Equals(Encoding.UTF8) Then Return "UTF8"
                Return "Default"
            End Get
            Set(value As String)
                Select Case value.Trim.ToUpper
                    Case "ASCII" : _Encoding = Encoding.ASCII
                    Case "BIGENDIANUNICODE" : _Encoding = Encoding.BigEndianUnicode
                    Case "UNICODE" : _Encoding = Encoding.Unicode
                    Case "UTF32" : _Encoding = Encoding.UTF32
                    Case "UTF7" : _Encoding = Encoding.UTF7
                    Case "UTF8" : _Encoding = Encoding.UTF8
                    Case Else : _Encoding = Encoding.Default
                End Select
            End Set
        End Property
    End Class
#End Region

#Region "privates"
    Private strParentName As String = ""
    Private strParentPath As String = ""
    Private strParentVersion As String = ""
    ''' <summary>
    ''' This running number is stamped into every line so lines can be ordered even with equal
    ''' timestamps. If the Long increment in Write overflows, it restarts at 1.
    ''' </summary>
    Private lngCounter As Long = 0
    Private frmLog As frmDebLog = Nothing
    ''' <summary>
    ''' This is a VB Collection, so items are 1-based. New messages go to the end and the worker
    ''' removes from index 1, which keeps the order oldest first.
    ''' </summary>
    Private colMessages As Collection = Nothing
    ''' <summary>
    ''' The worker sets this to the file it computed on its last round, and Dispose appends the
    ''' SafeLog leftovers there. It stays empty until the worker has run its first round.
    ''' </summary>
    Private strLogFile As String = ""
    Private objSettings As Log.Settings = Nothing
    Private thrdLogTracer As Thread
    ''' <summary>
    ''' GetSettings sets this to True and nothing resets it. The constructor reads it after the
    ''' first load.
    ''' </summary>
    Private bolConfigFound As Boolean = False
    ''' <summary>
    ''' Dispose sets this, and the worker's loop condition tests it before each round.
    ''' </summary>
    Private bolStopLogWorker As Boolean = False
    Private bolDisposed As Boolean

#End Region

#Region "ctor/dtor"
    ''' <summary>
    ''' The parent name and path must be filled before GetSettings runs, because the config path and
    ''' the default log folder are built from them. The settings and the buffer must exist before
    ''' the worker starts, because its first round locks the buffer. As a background thread, the
    ''' worker does not keep the process alive.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' GetCallingAssembly is evaluated inside the constructor, so it names the assembly whose
        ' code called New, not this library.
        strParentName = Assembly.GetCallingAssembly.GetName.Name
        strParentVersion = GetAssemblyversion(Assembly.GetCallingAssembly.FullName)
        strParentPath = Path.GetDirectoryName(Assembly.GetCallingAssembly.Location)

        objSettings = GetSettings() ' neue Settings laden
        colMessages = New Collection

        ' LogTracer-Thread erstellen
        thrdLogTracer = New Thread(AddressOf LogTracer)
        With thrdLogTracer
            .SetApartmentState(ApartmentState.STA)
            .Priority = ThreadPriority.Normal
            .IsBackground = True
            .Start()
        End With

        ' Fehler protokollieren, falls keine Konfig-Datei gefunden wurde
        If bolConfigFound = False Then
            ' This goes through the normal buffer, so it reaches the file on the worker's first
            ' flush. It uses level Error, so it passes the filter even with the default DebugLevel
            ' 0.
            Write("No config file found in " & Path.Combine(strParentPath, "UNI_Logger.config"), UNILOG_MSGLEVEL.Error, "UNI-Logger", "ctor")
        End If
    End Sub
    ''' <summary>
    ''' Only the first call does any work. With disposing False, only the flag is set. The worker is
    ''' stopped before the leftover buffer is written, so the two cannot append the same messages at
    ''' once.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.bolDisposed Then
            If disposing Then
                ' Release managed resources.

                ' Thread stoppen
                If Not Me.objSettings Is Nothing Then
                    Try
                        If Not thrdLogTracer Is Nothing Then
                            ' Abort is repeated until the worker reaches a terminal state. Each
                            ' round waits up to 1 second in Join. Mono keeps AbortRequested beside
                            ' Stopped, so the state is tested by its flags.
                            Do Until (Me.thrdLogTracer.ThreadState And (ThreadState.Aborted Or ThreadState.Stopped Or ThreadState.Unstarted)) <> 0
                                ' Setting the flag first lets a worker between rounds leave its
                                ' loop normally. Abort interrupts a worker inside Sleep, and its
                                ' ThreadAbortException handler ends the loop.
                                bolStopLogWorker = True
                                Me.thrdLogTracer.Abort()
                                thrdLogTracer.Join(1000)
                            Loop
                            thrdLogTracer = Nothing
                        End If
                    Catch
                    End Try

                    ' Messages löschen
                    Try
                        If Not (Me.colMessages Is Nothing) Then
                            ' When SafeLog is off, any messages still buffered are discarded by
                            ' the Clear below.
                            If colMessages.Count > 0 AndAlso objSettings.SafeLog Then
                                ' wenn SafeLog und noch Daten vorhanden sind, diese wegschreiben
                                Dim strData As String = ""
                                Dim strMessage As String
                                SyncLock colMessages
                                    ' Leftover lines are joined with vbNewLine, oldest first, and
                                    ' written in one append.
                                    For Each strMessage In colMessages
                                        strData &= strMessage & vbNewLine
                                    Next
                                End SyncLock

                                ' LogFilePath is the log folder; the file is the one the worker wrote last.
                                My.Computer.FileSystem.WriteAllText(strLogFile, strData, True, objSettings.Encoding)
                            End If

                            Me.colMessages.Clear()
                            Me.colMessages = Nothing
                        End If
                    Catch
                    End Try

                    ' LogFileSettings
                    Me.objSettings = Nothing
                    GC.Collect()
                End If
            End If
        End If
        ' This is set even when disposing is False, so later Write calls return at once and the
        ' worker's loop condition fails.
        bolDisposed = True
    End Sub
    Public Overloads Sub Dispose() _
              Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in the
        ' Dispose(ByVal disposing As Boolean) Sub above.
        Dispose(True)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Casts DebugLevel directly, so -1 or any value above 4 comes back as an enum value with no
    ''' name.
    ''' </summary>
    Public ReadOnly Property LogLevel As UNILOG_MSGLEVEL
        Get
            Return CType(objSettings.DebugLevel, UNILOG_MSGLEVEL)
        End Get
    End Property
    ''' <summary>
    ''' This is the same file GetSettings reads on every worker round.
    ''' </summary>
    Public ReadOnly Property ConfigPath As String
        Get
            Return Path.Combine(strParentPath, "UNI_Logger.config")
        End Get
    End Property
    ''' <summary>
    ''' Returns the fallback folder rather than the configured one. Calling it may create that
    ''' folder.
    ''' </summary>
    Public ReadOnly Property LogPath As String
        Get
            Return GetDefaultLogPath()
        End Get
    End Property
#End Region

#Region "Sendmessage()"
    ''' <summary>
    ''' Eine Message an das Log übergeben
    ''' </summary>
    ''' <param name="Message">Nachricht, die im Log abgestellt wird</param>
    ''' <param name="MessageLevel">Wichtungsgrad der Nachricht</param>
    ''' <param name="ModuleName">Name des aufrufenden Modules (Klasse/Formularname)</param>
    ''' <param name="ProcedureName">Name der aufrufenden Procedure</param>
    ''' <param name="ThreadID">ThreadID der aufrufenden procedure (macht nur in Ausnahmefällen einen Sinn anzugeben)</param>
    Public Overloads Sub Write(Message As String, Optional MessageLevel As UNILOG_MSGLEVEL = UNILOG_MSGLEVEL.Error, Optional ModuleName As String = "", Optional ProcedureName As String = "", Optional ThreadID As String = "")
        ' eingentliche Logging-Methode
        If bolDisposed = True Then Exit Sub
        ' relevant?
        If CInt(MessageLevel) > objSettings.DebugLevel Then Exit Sub

        ' Zähler hochsetzen (zwecks Übersicht bildschirmweit)
        Try
            ' The Catch only runs on Long overflow, which restarts numbering at 1.
            lngCounter += 1
        Catch
            lngCounter = 1
        End Try

        ' Nachrichtenwichtung steuern
        Dim strMessageState As String = String.Empty

        ' Aliases share their base value, so they land in the base case. Any number outside 0–4
        ' that passes the filter, such as 7 with DebugLevel 9, is labelled "Detail".
        Select Case MessageLevel
            Case UNILOG_MSGLEVEL.State : strMessageState = "Status-Meldung"
            Case UNILOG_MSGLEVEL.Error : strMessageState = "Fehler"
            Case UNILOG_MSGLEVEL.Warning : strMessageState = "Warnung"
            Case UNILOG_MSGLEVEL.Info : strMessageState = "Info"
            Case Else : strMessageState = "Detail"
        End Select


        ' The default is the caller's managed thread ID, taken here before the line is buffered,
        ' so it is never the worker's ID.
        If ThreadID.Length = 0 Then ThreadID = Thread.CurrentThread.ManagedThreadId().ToString()

        ' Zeilenumbrüche: alle einmal auf LF vereinheitlichen...
        Message = Message.Replace(vbCrLf, vbLf)
        ' The dot appears only when both names are given: "frmMain" and "Load" give
        ' "frmMain.Load", while "frmMain" alone gives "frmMain". An empty module and procedure
        ' leave the first field empty.
        Message = ModuleName & IIf(ModuleName.Length > 0 AndAlso ProcedureName.Length > 0, ".", "") & ProcedureName & "°|°" & strMessageState & "°|°" & Message

        ' The final field order is timestamp, counter, thread ID, MACHINE/USER, module.procedure,
        ' level text, message. The time format uses a colon before the milliseconds.
        Message = Now.ToString("dd.MM.yyyy HH:mm:ss:fff") & "°|°" & lngCounter.ToString & "°|°" & ThreadID & "°|°" & My.Computer.Name.ToUpper & "/" & My.User.Name.ToUpper & "°|°" & Message

        Try
            ' If the buffer cannot take the message, it is appended straight to the file together
            ' with the error. This is retried up to 101 times, 100 ms apart. The worker takes the
            ' buffer's lock as well.
            SyncLock colMessages
                colMessages.Add(Message)
            End SyncLock
        Catch ex2 As Exception
            ' Setting retry to 101 inside the Try is the exit: Next raises it past 100 and the
            ' loop ends. Only a failed write reaches Sleep and tries again, which can block the
            ' caller for about ten seconds.
            For retry As Integer = 0 To 100
                Try
                    Message = Now.ToString("dd.MM.yyyy HH:mm:ss:fff") & "°|°" & lngCounter.ToString & "°|°" & ThreadID & "°|°" & My.Computer.Name.ToUpper & "/" & My.User.Name.ToUpper & "°|°UNI_Logger.SetMessage°|°Fehler°|°" & ex2.Message.Replace(vbCrLf, vbLf) & vbLf & Message & vbCrLf
                    My.Computer.FileSystem.WriteAllText(objSettings.LogFilePath, Message, True, objSettings.Encoding)
                    retry = 101
                Catch
                    Thread.Sleep(100)
                End Try
            Next
        End Try

    End Sub

    ''' <summary>
    ''' Eine Exception-Message an das Log übergeben
    ''' </summary>
    ''' <param name="Ex">Exception-Object</param>
    ''' <param name="Title">Text (optional) der vor der Exception als Beschreibung angezeigt wird</param>
    ''' <param name="ThreadID">ThreadID der aufrufenden procedure (macht nur in Ausnahmefällen einen Sinn anzugeben)</param>
    Public Overloads Sub Write(Ex As Exception, Optional Title As String = "", Optional ThreadID As String = "")
        With Ex
            ' The title, when non-blank, goes on its own line ahead of the exception message and
            ' stack trace, joined with LF. Module and procedure come from the method that threw,
            ' and the level is always Error.
            Write(IIf(Title.Trim.Length > 0, Title & vbLf, "") & .Message & vbLf & .StackTrace, UNILOG_MSGLEVEL.Error, .TargetSite.DeclaringType.Name, .TargetSite.Name, ThreadID)
        End With
    End Sub
#End Region

#Region "ShowDialog()"
    ''' <summary>
    ''' zeigt den Log-Viewer an (and.a. zu Debugging-Zwecken)
    ''' </summary>
    ''' <param name="AppInfos">Eigene Info-Settings die im Viewer in Karteikarte Quick angezeigt werden</param>
    ''' <param name="Modal">zeigt das Formular als Modal-Dialog an</param>
    ''' <param name="OwnerWindow">Owner-Form (kann Nothing sein)</param>
    Public Overloads Sub Show(Optional AppInfos As List(Of KeyValuePair(Of String, String)) = Nothing, Optional Modal As Boolean = False, Optional OwnerWindow As IWin32Window = Nothing)
        ' Form instanzieren...
        If frmLog Is Nothing OrElse frmLog.IsDisposed Then
            ' The parent data is set only when a form is created, so a form that is reused keeps
            ' the values from its first creation.
            frmLog = New frmDebLog
            With frmLog ' Parentdaten übergeben
                .App_Title = strParentName
                .App_Version = strParentVersion
                .LogPath = objSettings.LogFilePath
                .ConfigPath = strParentPath
            End With
        Else
            ' A form that is already visible is hidden first. WinForms refuses ShowDialog on a
            ' visible form, and hiding it lets either mode show it again.
            frmLog.Visible = False
        End If

        With frmLog
            ' The app infos are replaced on every call, even on a form that is reused.
            .AppInfos = AppInfos
            If Modal Then
                ' Modal mode blocks the caller until the form closes.
                .ShowDialog(OwnerWindow)
            Else
                .Show(OwnerWindow)
            End If
        End With
    End Sub
#End Region

    ''' <summary>
    ''' der Hauptthread, der die Message-Collection durchsucht und wegschreibt
    ''' </summary>
    Private Sub LogTracer()
        ' The flags are tested only between rounds. A worker inside Sleep leaves the loop through
        ' the abort from Dispose.
        Do Until bolStopLogWorker OrElse bolDisposed
            Dim strData As String = ""

            ' Config-Settings laden und Logpfad ermitteln
            objSettings = GetSettings()
            Dim logpath As String = objSettings.LogFilePath

            ' The mode is compared case-insensitively. Any mode not listed, MaxSize included,
            ' writes to "debug.log". Weekly uses the current culture's calendar with weeks
            ' starting Monday and the first four-day week, and the week number is not padded, so
            ' week 7 gives "<year>-7.log".
            Select Case objSettings.LogFileMode.ToLower
                Case "hourly" : logpath = Path.Combine(logpath, Now.ToString("yyyy-MM-dd_HH") & ".log")
                Case "daily" : logpath = Path.Combine(logpath, Now.ToString("yyyy-MM-dd") & ".log")
                Case "weekly" : logpath = Path.Combine(logpath, Now.ToString("yyyy-") & Globalization.CultureInfo.CurrentCulture().Calendar.GetWeekOfYear(Now, Globalization.CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday) & ".log")
                Case "monthly" : logpath = Path.Combine(logpath, Now.ToString("yyyy-MM") & ".log")
                Case Else : logpath = Path.Combine(logpath, "debug.log")
            End Select
            ' This is published for Dispose, which appends the SafeLog leftovers to this same
            ' file.
            strLogFile = logpath

            Try
                Dim nCount As Integer = 0
                ' Pause
                Thread.Sleep(objSettings.PauseSeconds * 1000)


                ' eigene Prüfung bzgl. Zuweisen des Loglevels auf NOLOG-Constant:
                If objSettings.DebugLevel = -1 Then
                    ' alle Meldungen aus dem Puffer löschen
                    SyncLock Me.colMessages
                        ' Messages are discarded without being written while DebugLevel is -1, yet
                        ' Write still accepts Error messages at that setting.
                        Me.colMessages.Clear()
                    End SyncLock
                Else ' ansonsten wie gewohnt: LogTracking durchführen

                    ' bis zu <MaxMessagesPerWrite> aus dem Buffer abholen
                    With Me.colMessages

                        ' The count is read before the lock is taken, so messages added meanwhile
                        ' wait for a later round.
                        Dim intCount As Integer = .Count
                        If intCount > 0 Then
                            ' This cap spreads a backlog over rounds: 1200 queued messages with a
                            ' limit of 500 are written as 500, 500 and 200, one batch after each
                            ' pause.
                            If intCount > objSettings.MaxMessagesPerWrite Then intCount = objSettings.MaxMessagesPerWrite
                            Try
                                SyncLock Me.colMessages
                                    ' Copies indices 1 to intCount, the oldest messages, each
                                    ' ending in CRLF. The buffer itself is left untouched here.
                                    For i As Integer = 1 To intCount
                                        nCount += 1
                                        strData += .Item(i) & vbCrLf
                                    Next
                                End SyncLock
                            Catch ex2 As Exception
                                ' If reading the buffer fails, a Debug line with counter 0 is
                                ' appended and this round's batch is dropped. The buffered
                                ' messages stay queued for the next round.
                                My.Computer.FileSystem.WriteAllText(logpath, Now.ToString("dd.MM.yyyy HH:mm:ss:fff") & "°|°0°|°" & Thread.CurrentThread.ManagedThreadId.ToString & "°|°" & My.Computer.Name.ToUpper & "/" & My.User.Name.ToUpper & "°|°UNI_Logger.LogTracer°|°Debug°|°" & ex2.Message & vbCrLf, True, objSettings.Encoding)
                                strData = ""
                                nCount = 0
                            End Try
                        End If
                    End With

                    ' Messages in die Log-Datei weiterleiten (wenn weiterleitbar), dann löschen
                    If nCount > 0 Then
                        Try
                            ' Messages are removed only after the append succeeds. If the write
                            ' fails, the empty Catch leaves them buffered and the same batch is
                            ' tried again next round.
                            My.Computer.FileSystem.WriteAllText(logpath, strData, True, objSettings.Encoding)
                            SyncLock Me.colMessages
                                While nCount > 0
                                    ' Removing index 1 nCount times drops exactly the oldest
                                    ' entries that were copied. Anything appended during the write
                                    ' stays in the buffer.
                                    Me.colMessages.Remove(1)
                                    nCount -= 1
                                End While
                            End SyncLock
                        Catch ex2 As Exception

                        End Try

                        ' Logdateigröße überprüfen und gegebenfalls Überlauf an den Dateianfang setzen
                        If objSettings.LogFileMode.ToLower = "maxsize" AndAlso objSettings.LogFileMaxMbs > 0 Then
                            With My.Computer.FileSystem
                                If .FileExists(logpath) Then
                                    Dim strFileData As String = ""
                                    If .GetFileInfo(logpath).Length > objSettings.LogFileMaxBytes Then
                                        strFileData = .ReadAllText(logpath)

                                        ' The cut is counted in characters of the decoded text.
                                        ' For example, 3,200,000 characters against the default
                                        ' 3,145,728 drops the first 54,272 characters.
                                        Dim intCutpos As Integer = CInt(strFileData.Length - objSettings.LogFileMaxBytes)
                                        If intCutpos > 0 Then
                                            ' Datei auf die Soll-Größe beschneiden (alte Daten am Dateianfang verwerfen)
                                            strFileData = strFileData.Substring(intCutpos, CInt(objSettings.LogFileMaxBytes))

                                            ' falls die Datei jetzt mitten-in-der-Zeile beginnen sollte, diese ab dem ersten Zeilenumbruch verwerfen
                                            Dim intLineBreakPosition As Integer = strFileData.IndexOf(vbCrLf)
                                            ' The first partial line is dropped only when a CRLF
                                            ' follows the start and some text remains after it.
                                            ' Otherwise the cut text is kept as is.
                                            If intLineBreakPosition > 0 AndAlso intLineBreakPosition + 2 < strFileData.Length Then
                                                strFileData = strFileData.Substring(intLineBreakPosition + 2)
                                            End If

                                            ' Datei überschreiben mit den um die alten Daten reduzierten Daten
                                            .WriteAllText(logpath, strFileData, False, objSettings.Encoding)
                                        End If
                                    End If
                                End If
                            End With
                        End If
                    End If
                End If

            Catch ex As ThreadAbortException
                ' This is where the abort from Dispose ends the worker.
                Exit Do
            Catch ex As Exception
                ' The same retry-exit trick as in Write applies. It logs the error and, when a
                ' batch had already been built, the batch text prefixed with "bei: ". The messages
                ' themselves stay in the buffer unless they were removed before the failure.
                For retry As Integer = 0 To 100
                    Try
                        My.Computer.FileSystem.WriteAllText(logpath, Now.ToString("dd.MM.yyyy HH:mm:ss:fff") & "°|°0°|°" & Thread.CurrentThread.ManagedThreadId.ToString & "°|°" & My.Computer.Name.ToUpper & "/" & My.User.Name.ToUpper & "°|°UNI_Logger.LogTracer°|°Fehler°|°" & ex.Message.Replace(vbCrLf, vbLf) & vbCrLf, True, objSettings.Encoding)
                        If strData.Length > 0 Then My.Computer.FileSystem.WriteAllText(logpath, Now.ToString("dd.MM.yyyy HH:mm:ss:fff") & "°|°0°|°" & Thread.CurrentThread.ManagedThreadId.ToString & "°|°" & My.Computer.Name.ToUpper & "/" & My.User.Name.ToUpper & "°|°UNI_Logger.LogTracer°|°Info°|°bei: " & strData, True, objSettings.Encoding)

                        retry = 101
                    Catch
                        Thread.Sleep(100)
                    End Try
                Next
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Logging- und eigene Standard-Settings laden
    ''' </summary>
    Private Function GetSettings() As Log.Settings
        ' Eigene Settings laden
        Dim cfgFile As String = Path.Combine(strParentPath, "UNI_Logger.config")
        ' This assigns the objSettings field directly and also returns it. The worker calls it
        ' every round, so the file's presence and content are checked anew each time.
        If My.Computer.FileSystem.FileExists(cfgFile) Then
            bolConfigFound = True
            Try
                Dim tr As TextReader = New StringReader(My.Computer.FileSystem.ReadAllText(cfgFile))
                Dim serializer As New XmlSerializer(GetType(Settings))
                objSettings = CType(serializer.Deserialize(tr), Settings)

                ' prüfen, ob die nötigen Pfade irgendwie erreichbar sind
                With objSettings
                    ' Logging directory prüfen und ggf. anlegen
                    If .LogFilePath.Trim.Length > 0 AndAlso My.Computer.FileSystem.DirectoryExists(Path.GetDirectoryName(.LogFilePath)) = False Then
                        My.Computer.FileSystem.CreateDirectory(Path.GetDirectoryName(.LogFilePath))
                    End If
                End With
            Catch ex2 As Exception
                ' The box is shown on the calling thread. Because the worker calls this every
                ' round, a malformed file shows the box again each round and blocks the worker
                ' until it is closed.
                MsgBox(ex2.Message, MsgBoxStyle.Critical, "XML-Fehler")
                ' Once any settings object exists, a failed parse keeps the previous instance, so
                ' the last valid settings stay in use. Only a failure before any load falls back
                ' to defaults.
                If objSettings Is Nothing Then
                    objSettings = New Settings
                End If
            End Try
        Else
            objSettings = New Settings
        End If

        ' Fallbacks
        If objSettings.LogFilePath.Trim.Length = 0 OrElse My.Computer.FileSystem.DirectoryExists(Path.GetDirectoryName(objSettings.LogFilePath)) = False Then
            objSettings.LogFilePath = GetDefaultLogPath()
        End If

        Return objSettings
    End Function

    ''' <summary>
    ''' Version eines Assemblies abholen
    ''' </summary>
    ''' <param name="AssemblyFullName">Assembly.FullName</param>
    ''' <returns>Version</returns>
    Private Function GetAssemblyversion(ByVal AssemblyFullName As String) As String
        Dim Version As String = ""
        ' Assembly.FullName lists comma-separated parts such as "Version=...", "Culture=..." and
        ' "PublicKeyToken=...". The first part that starts with "version" supplies the text after
        ' its "=". If no part matches, the result is an empty string.
        Dim astr() As String = AssemblyFullName.Split(CChar(","))
        If astr.Length > 0 Then
            For Each s As String In astr
                If s.Trim.ToLower.StartsWith("version") Then
                    Dim i As Integer = s.IndexOf("=")
                    If i > 0 Then
                        Try
                            Version = s.Substring(i + 1).Trim
                        Catch
                        End Try
                    End If
                    Exit For
                End If
            Next
        End If
        Return Version
    End Function

    ''' <summary>
    ''' beantworten, wo die Default-Logdatei liegen soll, wenn keine Konfig existiert
    ''' </summary>
    Private Function GetDefaultLogPath() As String
        Dim strResult As String = ""
        ' Tries five base folders in order: roaming app data, documents, local app data, common
        ' app data, then temp. Each is extended with "WELROTRA" and the parent assembly's name,
        ' and the folder is created if needed.
        For apath As Integer = 0 To 4
            Try
                Select Case apath
                    Case 0 : strResult = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    Case 1 : strResult = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                    Case 2 : strResult = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                    Case 3 : strResult = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                    Case 4 : strResult = My.Computer.FileSystem.SpecialDirectories.Temp
                End Select
                strResult = Path.Combine(strResult, "WELROTRA", strParentName)
                If My.Computer.FileSystem.DirectoryExists(strResult) = False Then
                    My.Computer.FileSystem.CreateDirectory(strResult)
                End If

                ' The first base whose folder can be created wins. An exception clears the result
                ' and moves on to the next base, and if all five fail the result is an empty
                ' string.
                If strResult.Length > 0 Then Exit For
            Catch
                strResult = ""
            End Try
        Next

        Return strResult
    End Function
End Class
