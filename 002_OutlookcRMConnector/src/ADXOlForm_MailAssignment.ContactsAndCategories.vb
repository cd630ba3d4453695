Imports System.Data.SqlClient
Imports Microsoft.Office.Interop

Partial Public Class ADXOlForm_MailAssignment
    Inherits AddinExpress.OL.ADXOlForm

#Region "Contacts"

    ''' <summary>
    ''' Listet die cRM-Personen und -Firmen, deren Mail-Adresse Absender oder Empfänger der Mail ist,
    ''' dann die bestehenden Zuordnungen der ausgewählten Mails (lstMailConcerns aus GetMailInfo).
    ''' Wie bei AddLinks verhindert lstContacts doppelte Zeilen; bei Mehrfachauswahl bleibt die
    ''' Markierung offen (DBNull), sonst zeigt sie die Zuordnung.
    ''' </summary>
    Private Sub AddContacts(ByRef Mail As Outlook.MailItem)
        ' Returning here leaves the contact list untouched, so not even the existing assignments
        ' from lstMailConcerns are appended when no helper object or mail is available.
        If objCDO Is Nothing OrElse Mail Is Nothing Then Return

        With objConnector.Settings
            ' Adressen von Absender und Empfängern
            Dim lstAddresses As New List(Of String)
            Dim strSender As String = IsNullOrNothing(objCDO.GetSenderAdress(Mail), "").ToString.Trim
            ' If no sender address can be read, the on-behalf-of name is used instead; either
            ' value is kept only if it contains "@", so a plain display name adds no address.
            If strSender.Length = 0 Then strSender = IsNullOrNothing(Mail.SentOnBehalfOfName, "").ToString.Trim
            ' Addresses are stored lowercased so the duplicate check below and the LOWER(...) IN
            ' comparison in the query match regardless of case.
            If strSender.Contains("@") Then lstAddresses.Add(strSender.ToLower)
            Dim strRecipients() As String = objCDO.GetRecipientAddresses(Mail)
            If strRecipients IsNot Nothing Then
                For Each strRecipient As String In strRecipients
                    If strRecipient IsNot Nothing AndAlso strRecipient.Contains("@") AndAlso Not lstAddresses.Contains(strRecipient.Trim.ToLower) Then lstAddresses.Add(strRecipient.Trim.ToLower)
                Next
            End If

            If lstAddresses.Count > 0 Then
                Dim lstParams As New List(Of SqlParameter)
                Dim lstNames As New List(Of String)
                ' Each address gets its own parameter, so three addresses give the IN list "@a0,
                ' @a1, @a2" with the values passed as SqlParameters rather than concatenated into
                ' the text.
                For intIndex As Integer = 0 To lstAddresses.Count - 1
                    lstNames.Add("@a" & intIndex.ToString)
                    lstParams.Add(New SqlParameter("@a" & intIndex.ToString, lstAddresses(intIndex)))
                Next
                Dim strIn As String = String.Join(", ", lstNames)
                Dim strQuery As String = String.Empty

                ' The person part is built only when both the mail and SID fields are configured;
                ' without a first-name field the expression becomes IsNULL(NULL, '') and the
                ' trimmed result is just the surname.
                If .PERS_Mail.Length > 0 AndAlso .PERS_SID.Length > 0 Then
                    strQuery = "SELECT p." & ToFieldBracket(.PERS_SID) & " AS [SID]" & vbNewLine &
                               "     , 'P' AS [KIND]" & vbNewLine &
                               "     , LTRIM(RTRIM(IsNULL(" & IIf(.PERS_Vorname.Length > 0, "p." & ToFieldBracket(.PERS_Vorname), "NULL").ToString & ", '') + ' ' + IsNULL(p." & ToFieldBracket(.PERS_Name) & ", ''))) AS [NAME]" & vbNewLine &
                               "     , p." & ToFieldBracket(.PERS_Mail) & " AS [MAIL]" & vbNewLine &
                               "     , " & IIf(.PERS_SID_Firma.Length > 0, "p." & ToFieldBracket(.PERS_SID_Firma), "NULL").ToString & " AS [SID_FIRMA]" & vbNewLine &
                               "  FROM " & ToTableBracket(.Table_PERSONEN) & " p" & vbNewLine &
                               " WHERE (LOWER(p." & ToFieldBracket(.PERS_Mail) & ") IN (" & strIn & "))"
                End If
                If .FIRM_Mail.Length > 0 AndAlso .FIRM_SID.Length > 0 Then
                    ' Both selects return the same five columns (SID, KIND, NAME, MAIL,
                    ' SID_FIRMA), which UNION requires; UNION also drops identical rows.
                    If strQuery.Length > 0 Then strQuery &= vbNewLine & "UNION" & vbNewLine
                    strQuery &= "SELECT a." & ToFieldBracket(.FIRM_SID) & " AS [SID]" & vbNewLine &
                                "     , 'F' AS [KIND]" & vbNewLine &
                                "     , IsNULL(a." & ToFieldBracket(.FIRM_Firma1) & ", '') AS [NAME]" & vbNewLine &
                                "     , a." & ToFieldBracket(.FIRM_Mail) & " AS [MAIL]" & vbNewLine &
                                "     , NULL AS [SID_FIRMA]" & vbNewLine &
                                "  FROM " & ToTableBracket(.Table_FIRMEN) & " a" & vbNewLine &
                                " WHERE (LOWER(a." & ToFieldBracket(.FIRM_Mail) & ") IN (" & strIn & "))"
                End If

                ' With neither table configured the query stays empty, no database call is made
                ' and only the existing assignments below are listed.
                If strQuery.Length > 0 Then
                    Dim dtContacts As DataTable = GetDataTable(strQuery, lstParams.ToArray)
                    If dtContacts IsNot Nothing Then
                        For Each dr As DataRow In dtContacts.Rows
                            Dim strSID As String = IsNullOrNothing(dr("SID"), "").ToString.Trim
                            Dim bolPerson As Boolean = (dr("KIND").ToString = "P")
                            Dim strTable As String = IIf(bolPerson, .Table_PERSONEN, .Table_FIRMEN).ToString
                            Dim strName As String = IsNullOrNothing(dr("NAME"), "").ToString.Trim
                            Dim strMail As String = IsNullOrNothing(dr("MAIL"), "").ToString.Trim
                            ' Rows without a SID are skipped entirely, neither listed nor
                            ' remembered as concerned.
                            If strSID.Length > 0 Then
                                ' The assigned flag is checked before the concern is added below,
                                ' so only concerns already present in lstMailConcerns can make a
                                ' newly found contact show as assigned.
                                AddContactRow(strTable, strSID, strName, strMail, IsContactAssigned(strTable, strSID))
                                ' Als Beteiligter der Mail merken (Suche und Verknüpfungen filtern danach)
                                If Not lstMailConcerns.Exists(Function(m) If(bolPerson, m.PersonSID = strSID, m.PersonSID.Length = 0 AndAlso m.CompanySID = strSID)) Then
                                    ' A person is matched by its PersonSID, a company only by a
                                    ' concern without a person, mirroring IsContactAssigned.
                                    lstMailConcerns.Add(New MailConcern("", If(bolPerson, strSID, ""), If(bolPerson, IsNullOrNothing(dr("SID_FIRMA"), "").ToString.Trim, strSID), strName, strMail, True, False))
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' Bestehende Zuordnungen, die die Suche nicht geliefert hat, als zugeordnet anhängen
            For Each objConcern As MailConcern In lstMailConcerns.ToArray
                ' Only concerns marked as cRM attendees are appended; AddContactRow skips any
                ' table/SID pair already listed by the search above.
                If objConcern.IscRMAttendee Then
                    If objConcern.PersonSID.Length > 0 Then
                        AddContactRow(.Table_PERSONEN, objConcern.PersonSID, objConcern.Name, objConcern.EMail, True)
                    ElseIf objConcern.CompanySID.Length > 0 Then
                        AddContactRow(.Table_FIRMEN, objConcern.CompanySID, objConcern.Name, objConcern.EMail, True)
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Eine Kontaktzeile (Check, Name, Mail, Table, SID), wenn Tabelle und SID noch nicht gelistet sind
    ''' </summary>
    Private Sub AddContactRow(ByVal TableName As String, ByVal SID As String, ByVal Name As String, ByVal EMail As String, ByVal Assigned As Boolean)
        ' Key is table name plus SID, so a person and a company with the same SID stay separate
        ' rows.
        Dim strKey As String = TableName & SID
        If Not lstContacts.Contains(strKey) Then
            lstContacts.Add(strKey)
            ' With several mails selected the check cell is left undetermined (DBNull) whatever
            ' Assigned is.
            Dim objCheck As Object = IIf(bolMultiSelection, DBNull.Value, Assigned)
            ContactDataSource.Rows.Add(objCheck, Name, EMail, TableName, SID)
        End If
    End Sub

    ''' <summary>
    ''' Ist der Kontakt einem Kommunikationsdatensatz der Mail zugeordnet? Eine Firma zählt nur ohne Person.
    ''' </summary>
    Private Function IsContactAssigned(ByVal TableName As String, ByVal SID As String) As Boolean
        For Each objConcern As MailConcern In lstMailConcerns
            If objConcern.IscRMAttendee Then
                ' Person SIDs are compared case-insensitively; any other table name is treated as
                ' the company table.
                If TableName = objConnector.Settings.Table_PERSONEN Then
                    If String.Compare(objConcern.PersonSID, SID, True) = 0 Then Return True
                ElseIf objConcern.PersonSID.Length = 0 AndAlso String.Compare(objConcern.CompanySID, SID, True) = 0 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

#End Region

#Region "Categories"

    ''' <summary>
    ''' Merkt sich die Outlook-Kategorien einer ausgewählten Mail (jede einmal je Mail).
    ''' </summary>
    Private Sub AddCategories(ByVal Categories As String)
        ' Duplicates are removed only within this one mail, so each mail adds each category at
        ' most once and DisplayCategories can count how many mails carry it.
        Dim lstMail As New List(Of String)
        ' Wie in btnAssign_Click: "Trenner + Leerzeichen" zusammenfassen, dann trennen
        For Each strCategory As String In IsNullOrNothing(Categories, "").ToString.Replace(strListSep & " ", strListSep).Split(strListSep.ToCharArray)
            strCategory = strCategory.Trim
            ' Duplicate detection ignores case, so "Rot" and "rot" on the same mail count once.
            If strCategory.Length > 0 AndAlso Not lstMail.Exists(Function(c) String.Compare(c, strCategory, True) = 0) Then lstMail.Add(strCategory)
        Next
        ' Across mails entries repeat: two selected mails both tagged "Rot" leave "Rot" twice in
        ' lstCategories.
        lstCategories.AddRange(lstMail)
    End Sub

    ''' <summary>
    ''' Füllt die Kategorienliste mit den cRM-Kategorien für Mails. Angehakt ist eine Kategorie, die
    ''' alle ausgewählten Mails tragen; tragen sie nur einige, bleibt die Markierung offen (DBNull).
    ''' </summary>
    Private Sub DisplayCategories()
        CategoryDataSource.Rows.Clear()

        Dim arrCategories(,) As String = GetcRMCategories(CategoryType.Mail)
        ' If no categories come back, the list stays empty after the Clear above.
        If arrCategories Is Nothing Then Return

        ' With no selection count recorded, one occurrence is treated as all mails rather than
        ' comparing against zero.
        Dim intMails As Integer = Math.Max(intSelCount, 1)
        ' The array holds one column per category, with the SID in row 0 and the name in row 1,
        ' hence the upper bound of dimension 1.
        For intIndex As Integer = 0 To arrCategories.GetUpperBound(1)
            Dim strSID As String = arrCategories(0, intIndex)
            Dim strName As String = arrCategories(1, intIndex)
            ' Counts how many selected mails carry this category, comparing the trimmed name
            ' without regard to case.
            Dim intCount As Integer = lstCategories.FindAll(Function(c) String.Compare(c, strName.Trim, True) = 0).Count
            Dim objCheck As Object
            ' With three mails selected, a count of 0 gives False, 3 gives True, and 1 or 2 gives
            ' DBNull for a partly set category.
            If intCount = 0 Then
                objCheck = False
            ElseIf intCount >= intMails Then
                objCheck = True
            Else
                objCheck = DBNull.Value
            End If
            CategoryDataSource.Rows.Add(objCheck, strName, strSID)
        Next
    End Sub

#End Region

End Class
