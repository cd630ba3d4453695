' Handles the button that forces a database trigger update. It needs an existing configuration
' object whose connection connects; it then runs CheckUNITables under a wait cursor and reports
' the outcome in a system-modal message box.
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Triggerupdate"
    Private Sub btnForceTriggers_Click(sender As Object, e As EventArgs) Handles btnForceTriggers.Click
        '---------------------------------------------------------------------------------------
        ' Procedure : btnForceTriggers_Click
        ' Date      : 14.6.2024.
        ' Summary   : Forcet database triggers update
        '---------------------------------------------------------------------------------------

        If Not objDb_Config Is Nothing Then
            ' Connecting here is what separates the connection-failure message below from the
            ' missing-configuration one.
            If objDb_Config.Get_Connection.Connect() = True Then
                Cursor = Cursors.WaitCursor


                ' The boolean result alone picks the success or failure message; True is passed as
                ' the second argument.
                If CheckUNITables(objDb_Config, True) Then
                    'SUCCESS!
                    MyMsgBox(GetCultureString("001129"), vbInformation + vbSystemModal, GetCultureString("001127"))
                Else
                    ' Failure is logged with the reflected class name, method name and managed
                    ' thread id.
                    objLogger.Write("Failed to force trigger update", UNI_Logger.Log.UNILOG_MSGLEVEL.UL_ERROR, Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, Reflection.MethodBase.GetCurrentMethod().Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    MyMsgBox(GetCultureString("001130"), vbCritical + vbSystemModal, GetCultureString("001127"))
                End If


                ' Restores the cursor after either outcome of the check.
                Cursor = Cursors.Default
            Else
                ' Connection failed, so nothing is checked.
                MyMsgBox(GetCultureString("000499"), vbCritical + vbSystemModal, GetCultureString("001127"))
            End If

        Else
            MyMsgBox(GetCultureString("000500"), vbCritical + vbSystemModal, GetCultureString("001127"))
        End If

    End Sub

#End Region

End Class
