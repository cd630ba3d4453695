' Stand-in for the add-in framework's module (AddinExpress.MSO.ADXAddinModule) and its error arguments and colour
' schemes. ConnectTo(application) does what Outlook and the framework do when Outlook loads an add-in, against the Outlook
' stand-in (stubs/Outlook): HostApplication is set, AddinInitialize runs, the module's own components (ribbon tabs,
' context menus, keyboard shortcuts, backstage commands, folder pages, Outlook events, forms managers) are built into the
' explorer and every inspector, then AddinStartupComplete runs. Closing the explorer raises Quit on the module's
' ADXOutlookAppEvents and disconnects (Disconnect). An exception escaping an add-in handler called by the framework is
' handed to OnError.
Namespace AddinExpress.MSO

    ''' <summary>Office colour schemes (values as Office keeps them in the registry value "UI Theme").</summary>
    Public Enum OfficeColorScheme
        Blue = 1
        Silver = 2
        Black = 3
        DarkGray = 4
        LightGray = 6
        White = 7
    End Enum

    Public Class ADXErrorEventArgs
        Inherits EventArgs
        Friend Sub New(ex As Exception)
            ADXError = ex
        End Sub
        Public ReadOnly Property ADXError As Exception
    End Class

    ''' <summary>Owner of the module list (Modules.Owner): the Outlook session the add-in runs in.</summary>
    Public Class ADXModules
        Friend Sub New(owner As ADXAddinModule)
            Me.Owner = owner
        End Sub
        Public ReadOnly Property Owner As ADXAddinModule
    End Class

    Public Class ADXAddinModule
        Inherits Component

        Public Event AddinInitialize As EventHandler
        Public Event AddinStartupComplete As EventHandler
        Public Event OnError(e As ADXErrorEventArgs)
        Public Event OfficeColorSchemeChanged(sender As Object, theme As Global.AddinExpress.MSO.OfficeColorScheme)

        Private m_app As Olk._Application
        Private m_scheme As Global.AddinExpress.MSO.OfficeColorScheme = Global.AddinExpress.MSO.OfficeColorScheme.White
        Private ReadOnly m_windows As New List(Of OfficeWindow)
        Private ReadOnly m_folderPages As New List(Of ADXOlFolderPage)

        Public Property AddinName As String = ""
        Public Property Description As String = ""
        Public Property PageTitle As String = ""
        Public Property RegisterForAllUsers As Boolean
        Public Property SupportedApps As ADXOfficeHostApp = ADXOfficeHostApp.ohaOutlook
        ''' <summary>Keyboard shortcuts (ADXKeyboardShortcut) work only while this is on.</summary>
        Public Property HandleShortcuts As Boolean
        ''' <summary>Images for ribbon controls without an ImageList of their own.</summary>
        Public Property Images As ImageList

        Public ReadOnly Property FolderPages As List(Of ADXOlFolderPage)
            Get
                Return m_folderPages
            End Get
        End Property

        ''' <summary>The Outlook application the module is connected to (Nothing when not connected).</summary>
        Public ReadOnly Property HostApplication As Object
            Get
                Return m_app
            End Get
        End Property

        Public ReadOnly Property OfficeColorScheme As Global.AddinExpress.MSO.OfficeColorScheme
            Get
                Return m_scheme
            End Get
        End Property

        Public ReadOnly Property Modules As ADXModules
            Get
                Return New ADXModules(Me)
            End Get
        End Property

        ''' <summary>The name of the Outlook profile of the connected session.</summary>
        Public ReadOnly Property OutlookProfileName As String
            Get
                If m_app Is Nothing Then Return ""
                Return m_app.Session.CurrentProfileName
            End Get
        End Property

        ''' <summary>The container that holds the module's components (the designer's components).</summary>
        Public Overridable Function GetContainer() As IContainer
            Return Nothing
        End Function

        ''' <summary>Removes the module's controls (ribbon, menus, shortcuts) from every window.</summary>
        Public Overridable Sub UninstallControls()
            For Each w As OfficeWindow In m_windows.ToList()
                w.Release()
            Next
            m_windows.Clear()
        End Sub

        Private Function Components() As List(Of IComponent)
            Dim c As IContainer = GetContainer()
            If c Is Nothing Then Return New List(Of IComponent)
            Return c.Components.Cast(Of IComponent)().ToList()
        End Function

        Friend Function ComponentsOf(Of T)() As List(Of T)
            Return Components().OfType(Of T)().ToList()
        End Function

        ''' <summary>Runs add-in code called by the framework; an exception goes to OnError.</summary>
        Friend Sub Guard(action As Action)
            Try
                action()
            Catch ex As Exception
                Try
                    RaiseEvent OnError(New ADXErrorEventArgs(ex))
                Catch
                End Try
            End Try
        End Sub

#Region "Registration"

        Private Shared Function ProgIdOf(t As Type) As String
            Dim a As Runtime.InteropServices.ProgIdAttribute =
                CType(Attribute.GetCustomAttribute(t, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
            Return If(a IsNot Nothing, a.Value, t.FullName)
        End Function

        Private Shared Function AddinsKey(allUsers As Boolean) As Microsoft.Win32.RegistryKey
            Dim root As Microsoft.Win32.RegistryKey = If(allUsers, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
            Return root.CreateSubKey("Software\Microsoft\Office\Outlook\Addins")
        End Function

        ''' <summary>Registers the add-in with Outlook: key Software\Microsoft\Office\Outlook\Addins\ProgId (per machine when
        ''' RegisterForAllUsers) with FriendlyName, Description, LoadBehavior 3 (load at start) and the assembly path.</summary>
        Public Shared Sub ADXRegister(t As Type)
            Dim name As String = t.Name, description As String = "", allUsers As Boolean = False
            Try
                Using m As ADXAddinModule = DirectCast(Activator.CreateInstance(t), ADXAddinModule)
                    name = m.AddinName
                    description = m.Description
                    allUsers = m.RegisterForAllUsers
                End Using
            Catch
            End Try
            Using key As Microsoft.Win32.RegistryKey = AddinsKey(allUsers).CreateSubKey(ProgIdOf(t))
                key.SetValue("FriendlyName", name)
                key.SetValue("Description", description)
                key.SetValue("LoadBehavior", 3)
                key.SetValue("Assembly", t.Assembly.Location)
            End Using
        End Sub

        ''' <summary>Removes what ADXRegister wrote (for this user and per machine).</summary>
        Public Shared Sub ADXUnregister(t As Type)
            For Each allUsers As Boolean In {False, True}
                Try
                    AddinsKey(allUsers).DeleteSubKeyTree(ProgIdOf(t), False)
                Catch
                End Try
            Next
        End Sub

#End Region

#Region "Connect and disconnect"

        ''' <summary>Loads the add-in into the running Outlook stand-in, as Outlook does at start: HostApplication,
        ''' AddinInitialize, the module's UI in the explorer and open inspectors (and in every inspector opened later), the
        ''' forms of the forms managers, then AddinStartupComplete. Closing the explorer raises Quit and disconnects.</summary>
        Public Sub ConnectTo(application As Object)
            If m_app IsNot Nothing Then Throw New InvalidOperationException("The add-in is already connected.")
            m_app = DirectCast(application, Olk._Application)
            m_scheme = SchemeFromRegistry()
            Guard(Sub() RaiseEvent AddinInitialize(Me, EventArgs.Empty))
            If m_app Is Nothing Then Return
            Dim explorer As Olk.Explorer = m_app.ActiveExplorer()
            If explorer IsNot Nothing Then m_windows.Add(New OfficeWindow(Me, explorer))
            For Each inspector As Olk.Inspector In m_app.Inspectors
                m_windows.Add(New OfficeWindow(Me, inspector))
            Next
            AddHandler m_app.Inspectors.NewInspector, AddressOf OnNewInspector
            AddHandler m_app.Quit, AddressOf OnQuit
            Guard(Sub() RaiseEvent AddinStartupComplete(Me, EventArgs.Empty))
            For Each w As OfficeWindow In m_windows.ToList()
                w.ShowForms()
            Next
        End Sub

        ''' <summary>Unloads the add-in: panes are hidden and disposed, the module's controls are removed from the windows,
        ''' HostApplication becomes Nothing. Does nothing when not connected.</summary>
        Public Sub Disconnect()
            If m_app Is Nothing Then Return
            RemoveHandler m_app.Inspectors.NewInspector, AddressOf OnNewInspector
            RemoveHandler m_app.Quit, AddressOf OnQuit
            UninstallControls()
            m_app = Nothing
        End Sub

        Private Sub OnNewInspector(inspector As Olk.Inspector)
            Dim w As New OfficeWindow(Me, inspector)
            m_windows.Add(w)
            w.ShowForms()
        End Sub

        Friend Sub WindowClosed(w As OfficeWindow)
            m_windows.Remove(w)
            w.Release()
        End Sub

        ''' <summary>The explorer was closed: Quit on the module's Outlook events, then the add-in is disconnected.</summary>
        Private Sub OnQuit()
            Dim app As Object = m_app
            For Each events As ADXOutlookAppEvents In ComponentsOf(Of ADXOutlookAppEvents)()
                Guard(Sub() events.RaiseQuit(app))
            Next
            Disconnect()
        End Sub

#End Region

#Region "Colour scheme"

        ''' <summary>Office's theme as kept in HKCU\Software\Microsoft\Office\(version).0\Common, value "UI Theme".</summary>
        Private Function SchemeFromRegistry() As Global.AddinExpress.MSO.OfficeColorScheme
            Try
                Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(
                        "Software\Microsoft\Office\" & CInt(Val(m_app.Version)).ToString() & ".0\Common")
                    If key IsNot Nothing AndAlso key.GetValue("UI Theme") IsNot Nothing Then
                        Return CType(CInt(key.GetValue("UI Theme")), Global.AddinExpress.MSO.OfficeColorScheme)
                    End If
                End Using
            Catch
            End Try
            Return Global.AddinExpress.MSO.OfficeColorScheme.White
        End Function

        ''' <summary>What Office does when the user picks another theme: the module's OfficeColorScheme changes and
        ''' OfficeColorSchemeChanged is raised.</summary>
        Public Sub ChangeOfficeColorScheme(scheme As Global.AddinExpress.MSO.OfficeColorScheme)
            m_scheme = scheme
            Dim app As Object = m_app
            Guard(Sub() RaiseEvent OfficeColorSchemeChanged(app, scheme))
        End Sub

#End Region

    End Class

End Namespace
