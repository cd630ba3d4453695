Imports AddinExpress.MSO

''' <summary>The add-in loaded by the host example, started and shut down.</summary>
Public Class StartTests

    Public Sub New()
        NewProcess()
    End Sub

    <Fact>
    Public Sub Start_InitializesConnectorAndRibbon_QuitTerminates()
        Dim addin As AddinModule = StartAddin()
        Dim app As Outlook.Application = addin.OutlookApp
        ' AddinInitialize: the module, forms manager, culture and connector
        Assert.Same(addin, objOLAddinModule)
        Assert.NotNull(objFormsManager)
        Assert.True(objConnector.Ready)
        ' AddinStartupComplete: the toolbar's modes, the ribbon in the explorer with its captions
        Assert.True(addin.AdxRibbonDropDown1.Items.Count > 0)
        Dim wnd As Form = app.ActiveExplorer().Window
        Assert.NotEqual("", addin.AdxRibbonButton7.Caption)
        Assert.Contains(addin.AdxRibbonButton7.Caption, AllTexts(wnd))
        ' closing the explorer raises Quit: TerminateAddIn and the framework disconnects
        wnd.Close()
        Application.DoEvents()
        Assert.Null(addin.HostApplication)
    End Sub

    ''' <summary>An error in one of the add-in's handlers reaches the framework's OnError, which logs it
    ''' (here: the colour scheme's style file held open by another program).</summary>
    <Fact>
    Public Sub HandlerError_ReachesOnError_Logged()
        Dim addin As AddinModule = StartAddin()
        Dim strStyle As String = Path.Combine(App_CommonPath(AppDataPath.Styles), "Office2010Black.isl")
        Dim dtLog As Date = Now
        Try
            Using New FileStream(strStyle, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
                addin.ChangeOfficeColorScheme(OfficeColorScheme.Black)
            End Using
            WaitForLog("AddinModule.AddinModule_OnError°|°Fehler°|°Sharing violation", dtLog)
        Finally
            File.Delete(strStyle)
            CloseInactive(addin)
        End Try
    End Sub

    Private Function AllTexts(ctl As Control) As IEnumerable(Of String)
        Return {ctl.Text}.Concat(ctl.Controls.Cast(Of Control).SelectMany(Function(c) AllTexts(c)))
    End Function

End Class
