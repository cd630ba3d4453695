' Fills the link list for one mail item. Sender and recipient addresses are turned into a
' comma-joined SQL fragment, which feeds the link query. Each result row becomes a LinkDataSource
' row with an assigned flag. The links already stored in lstMailLinks are then added if the query
' did not return them. lstLinks holds a table-plus-SID key for every added row, so it blocks
' duplicates across both passes. Because the query rows go in first, a link found by both passes
' appears with its query text.
Imports System.Threading
Imports System.Linq
Imports Microsoft.Office.Interop

Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

    Private Sub AddLinks(ByRef Mail As Outlook.MailItem)
        ' When objCDO is Nothing nothing is added, including the already stored mail links.
        If Not (objCDO Is Nothing) Then
            Dim strSQL As String = String.Empty
            Dim strSender As String = IsNullOrNothing(objCDO.GetSenderAdress(Mail), "").ToString.Trim
            Dim strRecipients() As String = objCDO.GetRecipientAddresses(Mail)
            ' If no sender address came back, SentOnBehalfOfName is used instead; it only reaches
            ' the SQL when it contains "@".
            If strSender.Length = 0 Then strSender = Mail.SentOnBehalfOfName
            If strSender.Contains("@") Then strSQL = objConnector.objDb.GetSQLString(strSender, 0)
            If Not strRecipients Is Nothing Then
                If strRecipients.Length > 0 Then
                    For x As Integer = strRecipients.GetLowerBound(0) To strRecipients.GetUpperBound(0)
                        ' Each recipient fragment is appended with a leading comma. If the sender
                        ' had no "@", the string starts with a comma, which the next step strips;
                        ' for example ",A,B" becomes "A,B".
                        If strRecipients(x).Contains("@") Then strSQL = strSQL & "," & objConnector.objDb.GetSQLString(strRecipients(x), 0)
                    Next
                End If
            End If
            If strSQL.StartsWith(",") Then strSQL = strSQL.Substring(1)
            If strSQL.Length > 0 Then
                ' The query is built only when at least one address fragment exists, and it is run
                ' only if GetLinkQuery returns a non-empty string.
                Dim strQuery As String = Me.GetLinkQuery(strSQL, Mail.Subject)
                If strQuery.Length > 0 Then

                    Dim objReader As New clsSQL_Reader(objConnector.objDb, 0)
                    Try
                        objReader.Get_QueryResult(strQuery, CommandBehavior.SingleResult)
                        With objReader
                            If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                                While .ResultSet.Read
                                    Dim strSID As String = String.Empty
                                    ' LINKINDEX selects the per-link settings used below.
                                    Dim intIndex As Integer = IsNullOrNothing(.ResultSet.Item("LINKINDEX").ToString, 0)
                                    ' Model 0 keys the row on main table plus main SID, otherwise
                                    ' on sub table plus sub SID; TABLE_MAIN "CUST" with SID_MAIN
                                    ' "17" gives "CUST17".
                                    If objConnector.Settings.LINK_Model(intIndex) = 0 Then
                                        strSID = IsNullOrNothing(.ResultSet.Item("TABLE_MAIN").ToString, "").ToString & IsNullOrNothing(.ResultSet.Item("SID_MAIN").ToString, "").ToString
                                    Else
                                        strSID = IsNullOrNothing(.ResultSet.Item("TABLE_SUB").ToString, "").ToString & IsNullOrNothing(.ResultSet.Item("SID_SUB").ToString, "").ToString
                                    End If
                                    If Not lstLinks.Contains(strSID) Then
                                        Dim bolAssigned As Object = False
                                        Dim strText As String = IsNullOrNothing(.ResultSet.Item("LINKNAME").ToString, "").ToString & ": " & IsNullOrNothing(.ResultSet.Item("LINKIDENTIFIER").ToString, "").ToString & " " & IsNullOrNothing(.ResultSet.Item("LINKINFO").ToString, "").ToString
                                        ' With several mails selected the flag is DBNull instead
                                        ' of a Boolean.
                                        If bolMultiSelection Then
                                            bolAssigned = DBNull.Value
                                        Else
                                            bolAssigned = False
                                            ' A row counts as assigned when any stored MailLink's
                                            ' SID equals the row's main or sub SID; the table name
                                            ' is not compared here.
                                            For Each objMailLink As MailLink In lstMailLinks
                                                If (objMailLink.LinkSID = IsNullOrNothing(.ResultSet.Item("SID_MAIN").ToString, "").ToString) Or (objMailLink.LinkSID = IsNullOrNothing(.ResultSet.Item("SID_SUB").ToString, "").ToString) Then
                                                    bolAssigned = True
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        lstLinks.Add(strSID)
                                        ' Column order is flag, text, main table, main SID, sub
                                        ' table, sub SID, and it must match the order used in the
                                        ' second pass.
                                        LinkDataSource.Rows.Add(bolAssigned, strText, IsNullOrNothing(.ResultSet.Item("TABLE_MAIN").ToString, "").ToString, IsNullOrNothing(.ResultSet.Item("SID_MAIN").ToString, "").ToString, IsNullOrNothing(.ResultSet.Item("TABLE_SUB").ToString, "").ToString, IsNullOrNothing(.ResultSet.Item("SID_SUB").ToString, "").ToString)
                                    End If
                                End While
                            End If
                        End With
                    Catch sexc As SqlClient.SqlException
                        ' Query errors are only logged, so the method still goes on to add the
                        ' stored mail links.
                        objLogger.Write(sexc, "", Thread.CurrentThread.ManagedThreadId.ToString())
                    Catch exc As Exception
                        objLogger.Write(exc, "", Thread.CurrentThread.ManagedThreadId.ToString())
                    Finally
                        ' The reader is closed and disposed whether the query succeeded or failed.
                        If Not objReader Is Nothing Then
                            objReader.Close()
                            objReader.Dispose()
                            objReader = Nothing
                            GC.Collect()
                        End If
                    End Try
                End If
            End If
            For Each objMailLink As MailLink In lstMailLinks
                Dim strSID As String = String.Empty
                ' The key is built the same way as in the query pass, but the table names come
                ' from the settings for the link's index.
                If objConnector.Settings.LINK_Model(objMailLink.LinkIndex) = 0 Then
                    strSID = objConnector.Settings.LINK_Main_Table(objMailLink.LinkIndex) & objMailLink.LinkSID
                Else
                    strSID = objConnector.Settings.LINK_Sub_Table(objMailLink.LinkIndex) & objMailLink.LinkSID
                End If
                If Not lstLinks.Contains(strSID) Then
                    Dim bolAssigned As Object = False
                    Dim strText As String = objConnector.Settings.LINK_Name_Singular(objMailLink.LinkIndex) & ": " & objMailLink.Name
                    If bolMultiSelection Then
                        bolAssigned = DBNull.Value
                    Else
                        ' Links taken from lstMailLinks are already attached to this mail, so in
                        ' single selection they are always shown as assigned.
                        bolAssigned = True
                    End If
                    lstLinks.Add(strSID)
                    ' For model 0 the LinkSID fills the main SID column and the sub SID stays
                    ' empty; otherwise LinkMainSID goes to the main column and LinkSID to the sub
                    ' column.
                    LinkDataSource.Rows.Add(bolAssigned, strText, objConnector.Settings.LINK_Main_Table(objMailLink.LinkIndex), IIf(objConnector.Settings.LINK_Model(objMailLink.LinkIndex) = 0, objMailLink.LinkSID, objMailLink.LinkMainSID), objConnector.Settings.LINK_Sub_Table(objMailLink.LinkIndex), IIf(objConnector.Settings.LINK_Model(objMailLink.LinkIndex) = 0, "", objMailLink.LinkSID))
                End If
            Next
        End If
    End Sub

End Class
