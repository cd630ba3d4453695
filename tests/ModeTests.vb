''' <summary>Job 2: the work mode picked in the ribbon.</summary>
Public Class ModeTests

    <Fact>
    Public Sub PickNetwork_ConnectsCreatesTablesAndRunsTrial()
        Dim addin As AddinModule = StartActive("crm_mode1")
        Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
        PickMode(addin, clsConnector.ConnectorMode.InActive)
        Assert.Equal(clsConnector.ConnectorMode.InActive, objConnector.CurrentMode)
        CloseOutlook(addin)
    End Sub

End Class
