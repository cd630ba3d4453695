' Wraps one Outlook item and extracts its sender, recipients, dates and body once, in the
' constructor, so the matching properties later return cached fields. Mail items are read through
' the Outlook object model and objCDO. Any other item type is read late-bound, by splitting a
' header text fetched through its PropertyAccessor into lines and parsing them. Either way, the
' body may then be compacted by OptimizeRows, missing dates are filled in, and attachments not
' referenced inline by the HTML body are counted. Subject, categories, user properties and saving
' still go straight to the wrapped item until Dispose.
Imports System.Text.RegularExpressions

Public Class clsMailItem
    Implements IDisposable

    ''' <summary>
    ''' The wrapped item. The constructor sets it to Nothing when extraction throws, and the
    ''' pass-through members below read it directly.
    ''' </summary>
    Private objItem As Object = Nothing
    Private strSenderAddr As String = String.Empty
    Private strSenderName As String = String.Empty
    Private strSentOnBehalfOfName As String = String.Empty
    Private strBody As String = String.Empty
    ''' <summary>
    ''' Stays Nothing until an address is added. In the header path it grows by one slot per address
    ''' in AddRecipients, and intRecipientsCount holds the next free index.
    ''' </summary>
    Private strRecipients As String() = Nothing
    Private intRecipientsCount As Integer = 0
    Private datCreated As Date?
    Private datReceived As Date?
    Private datSentOn As Date?
    Private bolHasAttatchments As Boolean = False
    Private intAttachments As Integer = 0
    ''' <summary>
    ''' Characters accepted on either side of the "@". AddRecipients lowercases each character
    ''' before testing it, so upper-case letters also pass, and any other character outside double
    ''' quotes ends the address.
    ''' </summary>
    Private strMailAddress_AllowedChars As String = "abcdefghijklmnopqrstuvwxyz1234567890.!#$%&'*+-/=?^_`{|}~"

    Public Sub New(ByRef OutlookItem As Object)

        Try

            objItem = OutlookItem

            ' The type name is compared in lower case to choose between the typed object-model
            ' path and the late-bound header parser.
            If TypeName(objItem).ToLower = "mailitem" Then
                strSenderAddr = IsNullOrNothing(objCDO.GetSenderAdress(DirectCast(objItem, Outlook.MailItem)), "")
                strSenderName = IsNullOrNothing(DirectCast(objItem, Outlook.MailItem).SenderName, "")
                strSentOnBehalfOfName = IsNullOrNothing(DirectCast(objItem, Outlook.MailItem).SentOnBehalfOfName, "")
                strRecipients = objCDO.GetRecipientAddresses(DirectCast(objItem, Outlook.MailItem))
                datCreated = DirectCast(objItem, Outlook.MailItem).CreationTime()
                datReceived = DirectCast(objItem, Outlook.MailItem).ReceivedTime()
                datSentOn = DirectCast(objItem, Outlook.MailItem).SentOn()
                strBody = IsNullOrNothing(DirectCast(objItem, Outlook.MailItem).Body, "")

            Else
                ' An empty header text skips all parsing, leaving the body empty and the dates to
                ' the fallbacks after this branch.
                Dim strTransHeader As String = objItem.PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x007D001E")
                If strTransHeader.Length > 0 Then

                    strBody = IsNullOrNothing(objItem.Body, "")

                    Dim arrHeader() As String = Split(strTransHeader, vbCrLf, , vbBinaryCompare)
                    For intLine As Integer = 0 To arrHeader.GetUpperBound(0)

                        If arrHeader(intLine).ToLower.StartsWith("from:") Then
                            ' For "From: Team <a@b>", this leaves "Team <a@b>". The text before
                            ' "<" becomes the name "Team", and the rest, with ">" removed, becomes
                            ' "a@b". Without "<", the name falls back to the address. Without "@",
                            ' the address is cleared.
                            strSenderAddr = arrHeader(intLine).Substring(5).Replace(vbTab, "").Trim
                            If strSenderAddr.Contains("@") Then
                                Dim intStartOfAddress As Integer = strSenderAddr.IndexOf("<")
                                If intStartOfAddress >= 0 Then
                                    strSenderName = strSenderAddr.Substring(0, intStartOfAddress).Trim
                                    strSenderAddr = strSenderAddr.Substring(intStartOfAddress + 1).Replace(">", "").Trim
                                End If
                                If strSenderName.Length = 0 Then
                                    strSenderName = strSenderAddr
                                End If
                            Else
                                strSenderAddr = ""
                            End If
                        End If

                        ' Header lines that start with a space or tab continue the previous
                        ' header, so each such line after a To, Cc or Bcc line is also passed to
                        ' AddRecipients, up to the first line that does not start that way.
                        If arrHeader(intLine).Trim.ToLower.StartsWith("to:") _
                            OrElse arrHeader(intLine).Trim.ToLower.StartsWith("cc:") _
                            OrElse arrHeader(intLine).Trim.ToLower.StartsWith("bcc:") Then

                            Call AddRecipients(arrHeader(intLine).Substring(3).Replace(vbTab, "").Trim)

                            For i As Integer = intLine + 1 To arrHeader.GetUpperBound(0)
                                Select Case Left(arrHeader(i), 1)
                                    Case " ", vbTab
                                        Call AddRecipients(arrHeader(i).Replace(vbTab, "").Trim)
                                    Case Else
                                        Exit For
                                End Select
                            Next i

                        End If

                        If arrHeader(intLine).Trim.ToLower.StartsWith("date:") Then
                            Try
                                ' A Date value that Date.Parse rejects is ignored, so datCreated
                                ' keeps any earlier value or falls back to Now below.
                                datCreated = Date.Parse(arrHeader(intLine).Substring(5).Replace(vbTab, "").Trim)
                            Catch
                            End Try
                        End If

                        If arrHeader(intLine).Trim.ToLower.StartsWith("received:") Then
                            ' Continuation lines are appended without a separator, so the joined
                            ' text can be split on ";" below.
                            Dim strReceived As String = arrHeader(intLine).Substring(9).Replace(vbTab, "").Trim
                            For i As Integer = intLine + 1 To arrHeader.GetUpperBound(0)
                                Select Case Left(arrHeader(i), 1)
                                    Case " ", vbTab
                                        strReceived &= arrHeader(i).Replace(vbTab, "").Trim
                                    Case Else
                                        Exit For
                                End Select
                            Next i
                            If strReceived.Length > 0 Then
                                Dim Pattern As String = "^((Mon|Tue|Wed|Thu|Fri|Sat|Sun), *)?(?<day>\d\d?) +(?<month>Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec) +(?<year>\d\d(\d\d)?) +(?<hour>\d\d):(?<min>\d\d)(:(?<sec>\d\d))? +(?<ofs>([+\-]?\d\d\d\d)|UT|GMT|EST|EDT|CST|CDT|MST|MDT|PST|PDT)$"

                                ' Segments are tried from the last one backwards. The first
                                ' segment that matches the whole pattern and parses ends the
                                ' search for this header. Across several Received headers, a date
                                ' only replaces datReceived when it is later, so the latest one is
                                ' kept.
                                Dim arrReceived() As String = Split(strReceived, ";")
                                For intReceived As Integer = arrReceived.GetUpperBound(0) To 0 Step -1
                                    strReceived = arrReceived(intReceived).Trim
                                    Dim colMatches As MatchCollection = Regex.Matches(strReceived, Pattern, RegexOptions.IgnoreCase)
                                    If colMatches.Count = 1 Then
                                        Try
                                            Dim datDate As Date = Date.Parse(colMatches(0).Value)
                                            If datReceived.HasValue Then
                                                If datDate > datReceived Then
                                                    datReceived = datDate
                                                End If
                                            Else
                                                datReceived = datDate
                                            End If
                                            Exit For
                                        Catch
                                        End Try
                                    End If
                                Next intReceived
                            End If
                        End If

                    Next intLine

                End If
            End If

            ' The optional body compaction applies to both paths.
            If objConnector.Settings.MailBody_OptimizeRows Then strBody = OptimizeRows(strBody)

            ' The fallbacks run in this order so that datSentOn copies an already-filled
            ' datCreated. On this path, none of the three dates is left empty.
            If datCreated.HasValue = False Then
                datCreated = Now()
            End If

            If datSentOn.HasValue = False Then
                datSentOn = datCreated
            End If

            If datReceived.HasValue = False Then
                datReceived = Now()
            End If

        Catch ex As Exception
            ' The date fallbacks above are skipped here, so the dates may stay empty. The
            ' attachment block below then throws on the Nothing item and is silently skipped,
            ' leaving the counts at zero.
            objItem = Nothing
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Try
            ' The attachment check sits in its own Try, so a failure there does not discard the
            ' fields extracted above.
            If objItem.Attachments.Count > 0 Then
                Call CheckAttachments()
            End If
        Catch
        End Try

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeObject(objItem)
    End Sub

    Public ReadOnly Property HasAttachments As Boolean
        Get
            Return bolHasAttatchments
        End Get
    End Property

    Public ReadOnly Property AttachmentCount As Integer
        Get
            Return intAttachments
        End Get
    End Property

    Public ReadOnly Property EntryID As String
        Get
            Dim strEntryID As String = String.Empty
            Try
                ' Any failure reading the ID yields an empty string instead of an exception.
                strEntryID = objItem.EntryID.ToString.Trim
            Catch
            End Try
            Return strEntryID
        End Get
    End Property

    Public ReadOnly Property Subject As String
        Get
            Return objItem.Subject
        End Get
    End Property

    Public ReadOnly Property Body As String
        Get
            Return strBody
        End Get
    End Property

    Public ReadOnly Property CreationTime As Date?
        Get
            Return datCreated
        End Get
    End Property

    Public ReadOnly Property SentOn As Date?
        Get
            Return datSentOn
        End Get
    End Property

    Public ReadOnly Property ReceivedTime As Date?
        Get
            Return datReceived
        End Get
    End Property

    Public ReadOnly Property SenderAddress As String
        Get
            Return strSenderAddr
        End Get
    End Property

    Public ReadOnly Property SenderName As String
        Get
            Return strSenderName
        End Get
    End Property

    Public ReadOnly Property SentOnBehalfOfName As String
        Get
            Return strSentOnBehalfOfName
        End Get
    End Property

    Public ReadOnly Property Recipients As String()
        Get
            Return strRecipients
        End Get
    End Property

    Public ReadOnly Property Importance As Outlook.OlImportance
        Get
            Return objItem.Importance
        End Get
    End Property

    Public ReadOnly Property Sensitivity As Outlook.OlSensitivity
        Get
            Return objItem.Sensitivity
        End Get
    End Property

    Public ReadOnly Property Parent As Object
        Get
            Return objItem.Parent
        End Get
    End Property

    Public Property Categories As Object
        Get
            Return objItem.Categories
        End Get
        Set(value As Object)
            objItem.Categories = value
        End Set
    End Property

    Public ReadOnly Property HasCategories As Boolean
        Get
            ' True when the category text of the item is non-empty.
            Return objItem.Categories.ToString.Length > 0
        End Get
    End Property

    Public ReadOnly Property UserProperties As Outlook.UserProperties
        Get
            Return objItem.UserProperties
        End Get
    End Property

    Public Sub Save()
        objItem.Save()
    End Sub

    Public Sub SaveAs(FilePath As String)
        ' Writes the item as an Outlook .msg file.
        objItem.SaveAs(FilePath, Outlook.OlSaveAsType.olMSG)
    End Sub

    ''' <summary>
    ''' Splits a header value into addresses by growing outward from each "@". Example "Team
    ''' &lt;a@b&gt;, c@d": the "@" at index 7 scans back to "&lt;" (start 6) and forward to "&gt;"
    ''' (end 8), giving "a@b". The remainder "&gt;, c@d" yields "c@d", and then the empty remainder
    ''' ends the loop.
    ''' </summary>
    Private Sub AddRecipients(AdressList As String)
        If AdressList.Length > 0 AndAlso AdressList.Contains("@") Then
            Do
                Dim intAtChar As Integer = AdressList.IndexOf("@")
                ' An "@" at index 0, or none at all (-1), ends the loop, so a leading "@" also
                ' drops any addresses after it.
                If intAtChar > 0 Then
                    Dim strAddress As String
                    Dim bolInQuotes As Boolean = False
                    Dim intAddressStart As Integer = 0
                    Dim intAddressEnd As Integer = AdressList.Length - 1
                    ' A double quote toggles quoting, so characters inside quotes do not end the
                    ' scan. If the scan reaches index 0, the address starts at the beginning of
                    ' the list.
                    For intPos As Integer = intAtChar - 1 To 0 Step -1
                        If Asc(AdressList.Substring(intPos, 1)) = 34 Then
                            bolInQuotes = Not (bolInQuotes)
                        Else
                            If bolInQuotes = False AndAlso strMailAddress_AllowedChars.Contains(AdressList.Substring(intPos, 1).ToLower) = False Then
                                intAddressStart = intPos + 1
                                Exit For
                            End If
                        End If
                    Next intPos
                    bolInQuotes = False
                    ' If no disallowed character follows, the address runs to the end of the list.
                    For intPos As Integer = intAtChar + 1 To AdressList.Length - 1
                        If Asc(AdressList.Substring(intPos, 1)) = 34 Then
                            bolInQuotes = Not (bolInQuotes)
                        Else
                            If bolInQuotes = False AndAlso strMailAddress_AllowedChars.Contains(AdressList.Substring(intPos, 1).ToLower) = False Then
                                intAddressEnd = intPos - 1
                                Exit For
                            End If
                        End If
                    Next intPos
                    strAddress = AdressList.Substring(intAddressStart, (intAddressEnd - intAddressStart) + 1)
                    ' Only the text after the extracted address is searched next, so each "@" is
                    ' visited once.
                    AdressList = AdressList.Substring(intAddressEnd + 1).Trim
                    If strAddress.Length > 0 Then
                        ReDim Preserve strRecipients(intRecipientsCount)
                        strRecipients(intRecipientsCount) = strAddress
                        intRecipientsCount += 1
                    End If
                Else
                    Exit Do
                End If
            Loop
        End If
    End Sub

    Private Sub CheckAttachments()
        Try
            ' For each attachment, counts it unless the HTML body contains src="cid: followed by
            ' its file name (compared ignoring case). Inline images referenced that way are not
            ' reported. An exception stops the count, keeping what was counted so far.
            For i As Integer = 1 To objItem.Attachments.Count
                Dim intPosition As Integer = 1
                Dim strHTMLText As String = objItem.HTMLBody
                Dim strPosition As String = "src=" & Chr(34) & "cid:"
                If InStr(intPosition, strHTMLText, strPosition + objItem.Attachments.Item(i).FileName, CompareMethod.Text) <= 0 Then
                    bolHasAttatchments = True
                    intAttachments += 1
                End If
            Next
        Catch
        End Try
    End Sub

    Private Function OptimizeRows(RawText As String) As String
        Dim MatchPattern As String
        Dim ReplacePattern As String
        Dim strResult As String = String.Empty

        If RawText.Trim.Length > 0 Then

            ' Drops one space, no-break space or tab before a line break (CRLF, LF or CR) and writes
            ' CRLF in its place.
            MatchPattern = "[ " & Chr(160) & Chr(194) & vbTab & "]?(\r\n|\n|\r)"
            ReplacePattern = vbCrLf
            strResult = Regex.Replace(RawText, MatchPattern, ReplacePattern)

            ' Repeated replacement caps runs of line breaks at two. Five CRLFs become four, then
            ' three, then two.
            MatchPattern = vbCrLf & vbCrLf & vbCrLf
            ReplacePattern = vbCrLf & vbCrLf
            Do Until strResult.Contains(MatchPattern) = False
                strResult = strResult.Replace(MatchPattern, ReplacePattern)
            Loop

        End If

        ' Whitespace-only or empty input returns an empty string rather than the input.
        Return strResult

    End Function
End Class
