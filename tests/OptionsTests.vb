''' <summary>Job 10: the options dialog.</summary>
Public Class OptionsTests

    Public Sub New()
        NewProcess()
    End Sub

    <Fact(Skip:="Passes alone (-class Tests.OptionsTests); in the whole run the options dialog stays open: cause not found yet")>
    Public Sub Ribbon_PickDatabaseTestConnection_ReadBackAtNextStart()
        Dim db As String = CrmSetup.NewDb("opt")
        CrmSetup.Exec(db, "SELECT 1")
        Dim addin As AddinModule = StartAddin()
        UseNetworkDb("")
        Using d As New DialogAnswerer(Function(f) If(TypeOf f Is frmOptions, DialogResult.None, DialogResult.OK))
            OnModal(Of frmOptions)(Sub() ClickButton(addin.OutlookApp.ActiveExplorer().Window, addin.AdxRibbonButton9.Caption),
                Sub(frm)
                    ' the stand-in's databases listed, one picked, the connection tested
                    Dim cmbDb As ComboBox = Named(Of ComboBox)(frm, "cmbDatabase_Net")
                    Assert.Contains(db, cmbDb.Items.Cast(Of String))
                    cmbDb.SelectedIndex = cmbDb.Items.IndexOf(db)
                    frm.btnConnTest_Net.PerformClick()
                    frm.Close()
                End Sub)
            Assert.Contains(GetCultureString("000503").Replace("@dbname", db), d.Messages)
        End Using
        CloseOutlook(addin)
        addin = StartAddin()
        Assert.Equal(db, objConnector.Settings.SQL_NetDb)
        CloseOutlook(addin)
    End Sub

    Friend Shared Function Named(Of T As Control)(Root As Control, Name As String) As T
        Return FindControls(Of T)(Root, Function(c) c.Name = Name).Single
    End Function

    ''' <summary>Opens a modal form with Open and acts in it (on its UI thread) once it shows.</summary>
    Friend Shared Sub OnModal(Of T As Form)(Open As Action, Act As Action(Of T))
        Dim exFault As Exception = Nothing
        Dim frmDone As T = Nothing
        Using tmr As New Threading.Timer(Sub(state)
                                             Dim frm As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible AndAlso f.Modal)
                                             If frm Is Nothing OrElse frm Is frmDone Then Return
                                             frmDone = frm
                                             frm.BeginInvoke(New MethodInvoker(Sub()
                                                                                   Try
                                                                                       Act(frm)
                                                                                   Catch ex As Exception
                                                                                       exFault = ex
                                                                                       frm.Close()
                                                                                   End Try
                                                                               End Sub))
                                         End Sub, Nothing, 300, 300)
            Open()
        End Using
        If exFault IsNot Nothing Then Throw New Exception("in the dialog", exFault)
    End Sub

End Class
