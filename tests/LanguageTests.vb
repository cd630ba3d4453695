''' <summary>The UI texts from the language file (lng.de.resources in App_CommonPath(Languages)).</summary>
Public Class LanguageTests

    Public Sub New()
        NewProcess()
    End Sub

    ''' <summary>A text read through GetCultureString after SetCulture, placeholders as the code replaces them.</summary>
    <Fact>
    Public Sub SetCulture_GetCultureStringReadsLanguageFile()
        SetCulture(SystemLanguage)
        Assert.Equal("de-DE", ActiveLanguage)
        Assert.Equal("Netzwerk", GetCultureString("000045"))
        Assert.Equal("dd.MM.yyyy", GetCultureString("000036"))
        Assert.Equal("Das Netzwerk ist verfügbar." & vbLf & "In den Netzwerk-Betrieb wechseln?", GetCultureString("000047"))
        Assert.Equal("", GetCultureString(""))
    End Sub

    ''' <summary>A language change recaptions the ribbon and the open dialogs.</summary>
    <Fact>
    Public Sub LanguageChanged_RecaptionsRibbonAndDialogs()
        Dim addin As AddinModule = StartAddin()
        Try
            Dim frm As New frmSelectcRMProject
            addin.AdxRibbonTab1.Caption = ""
            addin.AdxRibbonButton7.Caption = ""
            frm.Text = ""
            addin.AdxRibbonDropDown1.Items.Clear()
            SetCulture("de-AT")
            Assert.Equal("cRM-Synchronisation", addin.AdxRibbonTab1.Caption)
            Assert.Equal(GetCultureString("000016"), addin.AdxRibbonButton7.Caption)
            Assert.NotEqual("", addin.AdxRibbonButton7.Caption)
            Assert.Equal(3, addin.AdxRibbonDropDown1.Items.Count)
            Assert.Equal(GetCultureString("000197"), frm.Text)
            Assert.NotEqual("", frm.Text)
            frm.Dispose()
        Finally
            SetCulture(SystemLanguage)
            CloseInactive(addin)
        End Try
    End Sub

End Class
