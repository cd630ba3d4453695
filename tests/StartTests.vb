Imports AddinExpress.MSO

''' <summary>Job 1: the add-in loaded by the host example, started and shut down.</summary>
Public Class StartTests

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

    Private Function AllTexts(ctl As Control) As IEnumerable(Of String)
        Return {ctl.Text}.Concat(ctl.Controls.Cast(Of Control).SelectMany(Function(c) AllTexts(c)))
    End Function

End Class
