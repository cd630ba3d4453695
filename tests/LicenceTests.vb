Imports System.Reflection

''' <summary>CheckLicenses and clsLicense on keys the program itself wrote (its trial); the about box;
''' the heartbeat.</summary>
Public Class LicenceTests

    Public Sub New()
        NewProcess()
    End Sub

    Private Const Lic As String = "selratec_WELROTRA_DbSys"

    ''' <summary>The about box and the trial's rules: the key the program wrote reads as its own version, 3 users, 30 days;
    ''' the about box shows it; a database that had a trial gets no second one.</summary>
    <Fact>
    Public Sub Trial_ReadByLicense_ShownInAboutBox_NotWrittenTwice()
        Dim addin As AddinModule = StartActive("crm_lic1")
        Try
            Dim objLic As New clsLicense(CStr(SqlValue("crm_lic1", "SELECT Info FROM " & Lic & " WHERE EntryType = 'License'")))
            Assert.True(objLic.IsValid)
            Assert.False(objLic.IsExceeded)
            Assert.Equal(ProgramVersion.Major, objLic.MainVersion)
            Assert.Equal(3, objLic.ConcurrentUsers)
            Assert.Equal(Today.AddDays(30), objLic.ValidUntil.Value)
            Dim objBad As New clsLicense("-1")
            Assert.False(objBad.IsValid OrElse objBad.IsExceeded)

            ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton8.Caption)
            Dim frm As frmAboutBox = Application.OpenForms.OfType(Of frmAboutBox).Single
            Assert.Contains(GetCultureString("000035") & " " & Today.AddDays(30).ToString("dd.MM.yyyy"), frm.LicenseInfo)
            Assert.Contains(GetCultureString("000038") & " 3", frm.LicenseInfo)
            frm.Close()

            ' the trial marked the database: without its licence row the next check finds no valid licence
            PickMode(addin, clsConnector.ConnectorMode.InActive)
            SqlValue("crm_lic1", "DELETE FROM " & Lic & " WHERE EntryType = 'License'")
            Using d As New DialogAnswerer(DialogResult.OK)
                PickMode(addin, clsConnector.ConnectorMode.Network)
                Assert.Contains(GetCultureString("000465"), d.Messages)
            End Using
            Assert.Equal(clsConnector.ConnectorMode.InActive, objConnector.CurrentMode)
            Assert.Equal(0, CInt(SqlValue("crm_lic1", "SELECT COUNT(*) FROM " & Lic & " WHERE EntryType = 'License'")))
        Finally
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>More clients at work than the trial allows: the mode is refused with the program's message.</summary>
    <Fact>
    Public Sub MoreClientsThanLicensed_UsersExceeded()
        Dim addin As AddinModule = StartActive("crm_lic2")
        Try
            ' four other clients, their access rows as this client's was written
            For i As Integer = 1 To 4
                SqlValue("crm_lic2", "INSERT INTO " & Lic & " (SID, Product, EntryType, Info, TimeStamp) SELECT newid(), Product, EntryType, @p0, TimeStamp FROM " & Lic & " WHERE EntryType = 'Access'",
                         "PC" & i & "\user" & i)
            Next
            PickMode(addin, clsConnector.ConnectorMode.InActive)
            Using d As New DialogAnswerer(DialogResult.OK)
                PickMode(addin, clsConnector.ConnectorMode.Network)
                Assert.Contains(GetCultureString("000466"), d.Messages)
            End Using
            Assert.Equal(clsConnector.ConnectorMode.InActive, objConnector.CurrentMode)
        Finally
            CloseInactive(addin)
        End Try
    End Sub

    ''' <summary>The 5-minute timer's tick refreshes this client's access row and drops the abandoned ones.</summary>
    <Fact>
    Public Sub Heartbeat_RefreshesOwnAccessRow_DropsStaleOnes()
        Dim addin As AddinModule = StartActive("crm_lic3")
        Try
            Dim tmr As Timers.Timer = CType(GetType(clsConnector).GetProperty("objLicTimer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objConnector), Timers.Timer)
            Assert.True(tmr.Enabled)
            Assert.Equal(300000.0, tmr.Interval)
            ' 4 minutes went by for this client; another one stopped 10 minutes ago
            SqlValue("crm_lic3", "INSERT INTO " & Lic & " (SID, Product, EntryType, Info, TimeStamp) SELECT newid(), Product, EntryType, @p0, DATEADD(minute, -10, TimeStamp) FROM " & Lic & " WHERE EntryType = 'Access'", "PC9\gone")
            SqlValue("crm_lic3", "UPDATE " & Lic & " SET TimeStamp = DATEADD(minute, -4, TimeStamp) WHERE EntryType = 'Access' AND Info <> @p0", "PC9\gone")
            GetType(clsConnector).GetMethod("objLicTimer_Elapsed", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objConnector, {tmr, Nothing})
            Assert.Equal(1, CInt(SqlValue("crm_lic3", "SELECT COUNT(*) FROM " & Lic & " WHERE EntryType = 'Access'")))
            Dim datStamp As Date = CDate(SqlValue("crm_lic3", "SELECT TimeStamp FROM " & Lic & " WHERE EntryType = 'Access'"))
            Assert.InRange((Date.UtcNow - datStamp).TotalSeconds, -60, 60)
            Assert.Equal(clsConnector.ConnectorMode.Network, objConnector.CurrentMode)
            PickMode(addin, clsConnector.ConnectorMode.InActive)
            Assert.False(tmr.Enabled)
        Finally
            CloseInactive(addin)
        End Try
    End Sub

End Class
