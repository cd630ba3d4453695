' Wires two form buttons: one calls ConnectFolder, the other opens the first entry of lstMailSIDs
' through ShowcRMEntry, using the KOMMUNIKATION table setting.
#Region "Imports"


Imports AddinExpress.OL

#End Region ' Imports

Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

#Region "Member"

#End Region ' Member

#Region "Events"

    Private Sub btnLoad_Click(sender As Object, e As EventArgs) Handles btnLoad.Click
        Call ConnectFolder()
    End Sub

    Private Sub btnShowMails_Click(sender As Object, e As EventArgs) Handles btnShowMails.Click

        Dim intMailCount As Integer
        Dim intSelectedMail As Integer

        ' -1 means no mail, so an empty list shows nothing.
        intSelectedMail = -1
        intMailCount = lstMailSIDs.Count

        ' One mail or several both select index 0.
        Select Case intMailCount
            Case 0

            Case 1
                intSelectedMail = 0

            Case Else
                intSelectedMail = 0

        End Select

        If intSelectedMail >= 0 Then
            ' Single quotes are stripped from the SID before it is passed.
            Call ShowcRMEntry(modConnector.objConnector.Settings.Table_KOMMUNIKATION, lstMailSIDs(intSelectedMail).Replace("'", ""))
        End If

    End Sub

#End Region ' Events

End Class
