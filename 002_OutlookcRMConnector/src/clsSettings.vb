' Holds per-user settings for the connector. Most properties read or write one named value in a
' registry section through GetRegistryValue and SetRegistryValue, while administrator switches
' come read-only from GetWinRegistryValue under Master\Admin. The constructor applies the stored
' language's culture, reads the template version and initializes the profile, and Ready reports
' whether that sequence finished without an exception. The form helpers save and restore window
' geometry under a key built from the form name plus an optional suffix, and splitter positions
' under their own names. After Dispose the value buffer and the crypting helper are set to
' Nothing.
Option Explicit On

Imports Microsoft.Win32
Imports UNI_Logger

Partial Public Class clsSettings
    Implements IDisposable

#Region "Properties"
    Public Event AllowedModesChanged As AllowedModesChangedEventHandler
    Public Event FolderWatchChanged As FolderWatchChangedEventHandler

    Public NetworkAvailable As Boolean = False

    Private Const SettingsVersion As Integer = 12
    ''' <summary>
    ''' Read from General\TemplateVersion in the constructor. It stays 0 when the value is absent or
    ''' not numeric, because Val returns 0 for those.
    ''' </summary>
    Private intTemplateSettingsVersion As Integer = 0
    'Key, Value
    Private ValueBuffer As New Collection
    Private objCrypting As New clsCryptString

    ''' <summary>
    ''' Set only after InitializeProfile returns, so it stays False when any step of the constructor
    ''' throws.
    ''' </summary>
    Private bolIsReady As Boolean = False
    Private bolInvalidOptions As Boolean = False
    Private strInvalidOptionsInfo As String = String.Empty

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' Mail dump modes (DumpMode_Net, DumpMode_Local)
    Public Const ModeDumpNone As Integer = 0
    Public Const ModeDumpFolder As Integer = 1
    Public Const ModeDumpDatabase As Integer = 2
    Public Const ModeDumpDMS As Integer = 3
#End Region

#Region "Constructor/Destructor"

    Public Sub New()
        Try
            ' The culture is applied first, so work done later in the constructor already runs
            ' under the stored language. With no stored value, Language falls back to
            ' SystemLanguage.
            SetCulture(Language)

            intTemplateSettingsVersion = Val(GetRegistryValue("General", "TemplateVersion", "0", False))
            If objLogger IsNot Nothing Then objLogger.Write("Initializing user profile...", Log.UNILOG_MSGLEVEL.LOG_INFO, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            InitializeProfile()

            bolIsReady = True
        Catch ex As Exception
            ' Exceptions are logged and swallowed, and nothing is logged when no logger exists
            ' yet. Callers must check Ready instead of relying on the constructor to throw.
            If objLogger IsNot Nothing Then objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

    End Sub
    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag is set on every call, so later calls do nothing. The disposing argument is not
        ' consulted, and both fields are released either way.
        If Not Me.disposedValue Then
            If Not (objCrypting Is Nothing) Then
                objCrypting = Nothing
            End If
            If (ValueBuffer IsNot Nothing) Then
                ValueBuffer.Clear()
                ValueBuffer = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub
#End Region

#Region "Routinen zum direkten Lesen/Schreiben"

    Public ReadOnly Property Ready() As Boolean
        Get
            Return bolIsReady
        End Get
    End Property

    Public ReadOnly Property ShowOptions() As Boolean
        Get
            ' This is a read-once flag. Reading it returns the current value and resets it to
            ' False, so a second read returns False until the flag is set again.
            Dim ret As Boolean = bolInvalidOptions
            bolInvalidOptions = False
            Return ret
        End Get
    End Property

    Public ReadOnly Property ShowInfotext() As String
        Get
            ' This is read-once like ShowOptions. The text is handed out once and then cleared to
            ' an empty string.
            Dim ret As String = strInvalidOptionsInfo
            strInvalidOptionsInfo = ""
            Return ret
        End Get
    End Property

    Public Property TypDirModel As Integer
        Get
            TypDirModel = Val(GetRegistryValue("Database", "TypDirModel", "0", False))
        End Get
        Set(ByVal value As Integer)
            SetRegistryValue("Database", "TypDirModel", value.ToString, False)
        End Set
    End Property

    Public Property Language() As String
        Get
            Return GetRegistryValue("General", "Language", SystemLanguage, False)
        End Get
        Set(ByVal Value As String)
            strLogPath = Value
            SetRegistryValue("General", "Language", Value, False)
            SetCulture(Value) 'Hier nach dir Culture setzen
        End Set
    End Property

    Public ReadOnly Property SettingsEditable As Boolean
        Get
            Dim value As String = GetWinRegistryValue("Master", "Admin", "LockSettings")
            ' When LockSettings is missing or empty, settings are editable. Any value that parses
            ' to nonzero locks them, for example "1" gives Val 1, CBool True, and the property
            ' returns False.
            If Not value Is Nothing Then If value.Length > 0 Then Return Not CBool(Val(value))
            Return True
        End Get
    End Property

    Public ReadOnly Property TraceLogWriter As Boolean
        Get
            Dim value As String = GetWinRegistryValue("Master", "Admin", "TraceLogWriter")
            ' This defaults to False. A nonzero numeric value such as "1" turns it on, and
            ' non-numeric text parses to 0, so it stays off.
            If Not value Is Nothing Then If value.Length > 0 Then Return CBool(Val(value))
            Return False
        End Get
    End Property

    Public Property TooltippDelay As Integer
        Get
            Return Val(GetRegistryValue("General", "TooltippDelay", "500", False))
        End Get
        Set(ByVal value As Integer)
            SetRegistryValue("General", "TooltippDelay", value.ToString, False)
        End Set
    End Property

    Public Property TooltippDuration As Integer
        Get
            Return Val(GetRegistryValue("General", "TooltippDuration", "8000", False))
        End Get
        Set(ByVal value As Integer)
            SetRegistryValue("General", "TooltippDuration", value.ToString, False)
        End Set
    End Property

    Public ReadOnly Property DbWatcherTimeout As Integer
        Get
            Dim value As String = GetWinRegistryValue("Master", "Admin", "DbWatcherTimeout")
            ' The result is 0 when the admin value is missing or empty, and also when it is not
            ' numeric, because Val returns 0.
            If Not value Is Nothing Then If value.Length > 0 Then Return CInt(Val(value))
            Return 0
        End Get
    End Property

    Public ReadOnly Property KillThreads As Boolean
        Get
            Dim value As String = GetWinRegistryValue("Master", "Admin", "KillThreads")
            ' This is True only when the admin value is present and parses to zero. A missing or
            ' empty value gives False, and "1" gives False as well.
            If Not value Is Nothing Then If value.Length > 0 Then Return CBool(Val(value) = 0)
            Return False
        End Get
    End Property

    Public Property EvrilixLogin As Boolean
        Get
            Try
                ' CreateSubKey opens the key, or creates it when absent, so even reading this
                ' property may create the key.
                Using MyReg As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DalvaVan")
                    If Not MyReg Is Nothing Then
                        ' The stored value is the inverse of the property. When "Version" is
                        ' missing, CStr gives an empty string, Val gives 0, and CBool gives False,
                        ' so the property returns True.
                        Return Not CBool(Val(CStr(MyReg.GetValue("Version"))))
                    End If
                End Using
            Catch ex As Exception
                objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
            ' This is reached when the key cannot be opened or reading it throws, so the default
            ' is True.
            Return True
        End Get
        Set(ByVal value As Boolean)
            Try
                Using MyReg As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("Software\DalvaVan")
                    If Not MyReg Is Nothing Then
                        ' The boolean is negated before it is stored, so the getter's Not turns it
                        ' back.
                        MyReg.SetValue("Version", Val(Not value).ToString)
                    End If
                End Using
            Catch ex As Exception
                objLogger.Write(ex, "", Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End Set
    End Property

    Public Property cmbtLogger() As String
        Get
            Return GetRegistryValue("General", "cmbtLogger", "", False)
        End Get
        Set(ByVal Value As String)
            SetRegistryValue("General", "cmbtLogger", Value, False)
        End Set
    End Property

    Public Property cmbtLogger_Error() As String
        Get
            Return GetRegistryValue("General", "cmbtLogger_Error", "", False)
        End Get
        Set(ByVal Value As String)
            SetRegistryValue("General", "cmbtLogger_Error", Value, False)
        End Set
    End Property

    Public Property OfficePath() As String
        Get
            Return GetRegistryValue("General", "OfficePath", "", False)
        End Get
        Set(ByVal Value As String)
            SetRegistryValue("General", "OfficePath", Value, False)
        End Set
    End Property

    Public Property OfficeVersion() As Integer
        Get
            ' The string is converted implicitly instead of through Val. A stored non-numeric
            ' value therefore raises a conversion error instead of giving 0.
            Return GetRegistryValue("General", "OfficeVersion", "0", False)
        End Get
        Set(ByVal Value As Integer)
            SetRegistryValue("General", "OfficeVersion", Value.ToString, False)
        End Set
    End Property

    Public Property OfficeBitness() As Integer
        Get
            Return GetRegistryValue("General", "OfficeBitness", "32", False)
        End Get
        Set(ByVal Value As Integer)
            SetRegistryValue("General", "OfficeBitness", Value.ToString, False)
        End Set
    End Property
#End Region

#Region "Forms.."

    Public Sub Form_SetPosition(ByVal MyForm As System.Windows.Forms.Form, Optional ByVal NameExtension As String = "")
        Dim bolInsideBounds As Boolean = False
        Dim r As New Rectangle
        Dim DesktopBounds As Rectangle = New Rectangle
        Dim pnt As Point

        ' Integer.MinValue is the default for a form whose position was never saved. A point with
        ' that value lies on no screen, so the bounds check below skips restoring.
        DesktopBounds.X = Val(GetRegistryValue("Forms\" & MyForm.Name & NameExtension, "X", Integer.MinValue, False))
        DesktopBounds.Y = Val(GetRegistryValue("Forms\" & MyForm.Name & NameExtension, "Y", Integer.MinValue, False))

        pnt = New Point(DesktopBounds.X, DesktopBounds.Y)

        ' Saved geometry is applied only if the saved top-left corner lies on a current screen.
        ' For example, X=-1200 from a monitor that has since been removed matches no screen, and
        ' the form keeps its default start position.
        For Each scrn As System.Windows.Forms.Screen In Screen.AllScreens
            r = scrn.Bounds
            If r.Contains(pnt) Then
                bolInsideBounds = True
                Exit For
            End If
        Next

        If bolInsideBounds Then
            DesktopBounds.Width = Val(GetRegistryValue("Forms\" & MyForm.Name & NameExtension, "Width", MyForm.Width.ToString, False))
            DesktopBounds.Height = Val(GetRegistryValue("Forms\" & MyForm.Name & NameExtension, "Height", MyForm.Height.ToString, False))
            ' StartPosition must be Manual, or the form would ignore the assigned Bounds when it
            ' is shown.
            MyForm.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            MyForm.Bounds = DesktopBounds
            ' WindowState is saved as a number by Form_SavePosition. The default "Normal" has no
            ' digits, so Val gives 0, which is FormWindowState.Normal.
            MyForm.WindowState = Val(GetRegistryValue("Forms\" & MyForm.Name & NameExtension, "State", System.Windows.Forms.FormWindowState.Normal.ToString, False))
        End If
    End Sub

    Public Sub Form_SavePosition(ByVal MyForm As System.Windows.Forms.Form, Optional ByVal NameExtension As String = "")
        SetRegistryValue("Forms\" & MyForm.Name & NameExtension, "X", MyForm.Bounds.X.ToString, False)
        SetRegistryValue("Forms\" & MyForm.Name & NameExtension, "Y", MyForm.Bounds.Y.ToString, False)
        SetRegistryValue("Forms\" & MyForm.Name & NameExtension, "Width", MyForm.Bounds.Width.ToString, False)
        SetRegistryValue("Forms\" & MyForm.Name & NameExtension, "Height", MyForm.Bounds.Height.ToString, False)
        ' The window state is saved as its numeric value so that Val in Form_SetPosition can read
        ' it back. Note that Bounds are saved as they are, even when the form is minimized or
        ' maximized.
        SetRegistryValue("Forms\" & MyForm.Name & NameExtension, "State", Val(MyForm.WindowState).ToString, False)
    End Sub

    Public Property SplitterPos(ByVal SplitterName As String) As Integer
        Get
            ' Each splitter has its own value under the Splitter section, named by SplitterName. A
            ' splitter that was never saved gives 0.
            Return Val(GetRegistryValue("Splitter", SplitterName, "0", False))
        End Get
        Set(ByVal value As Integer)
            SetRegistryValue("Splitter", SplitterName, value.ToString, False)
        End Set
    End Property

#End Region

End Class
