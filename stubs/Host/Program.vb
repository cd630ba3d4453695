' The host example (the program's start): does Outlook's part and no more. It opens the store file of the Outlook
' stand-in, creates the add-in module by its ProgId from the add-in's assembly (no COM: the type whose ProgIdAttribute
' matches), connects it (ADXAddinModule.ConnectTo), shows the explorer until it is closed, then disconnects.
'
'   Host.exe [store.xml] [Outlook_cRMConnector.dll]
' store.xml defaults to OutlookStore.xml in the user's folder (created with the default folders when missing); the add-in
' defaults to Outlook_cRMConnector.dll beside Host.exe.
Namespace Host

    Public Module Program

        Public Const AddinProgId As String = "Outlook_cRMConnector.AddinModule"

        <STAThread()>
        Public Function Main(args As String()) As Integer
            Dim storePath As String = If(args.Length > 0, args(0),
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "OutlookStore.xml"))
            Dim addinPath As String = If(args.Length > 1, args(1),
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Outlook_cRMConnector.dll"))

            Application.EnableVisualStyles()
            Dim outlook As New Microsoft.Office.Interop.Outlook.Application(Path.GetFullPath(storePath))
            Dim addin As AddinExpress.MSO.ADXAddinModule = CreateAddin(Path.GetFullPath(addinPath), AddinProgId)
            addin.ConnectTo(outlook)
            Application.Run(outlook.ActiveExplorer().Window)
            addin.Disconnect()
            Return 0
        End Function

        ''' <summary>Creates the add-in module registered under progId from the assembly at assemblyPath, as Outlook
        ''' creates an add-in by its ProgId.</summary>
        Public Function CreateAddin(assemblyPath As String, progId As String) As AddinExpress.MSO.ADXAddinModule
            Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(assemblyPath)
            Dim types As Type()
            Try
                types = asm.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            For Each t As Type In types
                Dim a As Runtime.InteropServices.ProgIdAttribute =
                    CType(Attribute.GetCustomAttribute(t, GetType(Runtime.InteropServices.ProgIdAttribute)), Runtime.InteropServices.ProgIdAttribute)
                If a IsNot Nothing AndAlso a.Value = progId Then Return DirectCast(Activator.CreateInstance(t), AddinExpress.MSO.ADXAddinModule)
            Next
            Throw New TypeLoadException("No add-in with the ProgId " & progId & " in " & assemblyPath)
        End Function

    End Module

End Namespace
