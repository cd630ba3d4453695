Public Class clsMAPI
        Implements IDisposable

#Region "Create standard headers to GAL"
        ' Constants for GetDefaultFolder... Type...
        Private Const CdoAddressListGAL As Integer = 0
        Private Const CdoAddressListPAB As Integer = 1

        'Outlook AddressEntry Type
        Private Const olExchangeDistributionListAddressEntry As Integer = 1
        Private Const olExchangeUserAddressEntry As Integer = 0
        Private Const olExchangeRemoteUserAddressEntry As Integer = 5

        Private Const PidTagSmtpAddress As Integer = 14846
        Private Const PR_SMTP_ADDRESS As Integer = &H39FE001E
        Private Const PR_SMTP_ADDRESS_W As Integer = &H39FE001F
        Private Const PidTagDisplayName As Integer = &H3001
        Private Const PR_DISPLAY_NAME As Integer = &H3001001F
        Private Const PR_DISPLAY_NAME_A As Integer = &H3001001E
        Private Const PR_DISPLAY_NAME_W As Integer = &H3001001F
#End Region '#Create standard headers to GAL

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' Aankopen om dubbele aanroepen te detecteren

        ' This code is added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' No cleanup runs here; disposing only marks the instance as disposed.
            If Not Me.disposedValue Then
            End If
            Me.disposedValue = True
        End Sub
#End Region

#Region "Diable and enable the Outlook CDO macro warnings"
        'Disable the Outlook macro warnings
        Private Sub DisableCDOWarnings()
            ' A failure to set the flag is swallowed, so the caller cannot tell whether the
            ' warning setting changed.
            Try
                'Disable the Outlook macro warnings
                modConnector.objOLAddinModule.SecurityManager1.DisableCDOWarnings = True
            Catch
            End Try
        End Sub
        'Enable the Outlook macro warnings
        Private Sub EnableCDOWarnings()
            ' As in DisableCDOWarnings, any failure is swallowed silently.
            Try
                'Enable the Outlook macro warnings
                modConnector.objOLAddinModule.SecurityManager1.DisableCDOWarnings = False
            Catch
            End Try
        End Sub
#End Region '### Diable and enable the Outlook CDO macro warnings ###

#Region "Get MailItem Sender and Recipient Adresses"
        'GetSenderAdress
        Public Function GetSenderAdress(ByRef MailItem As Outlook.MailItem) As String
            ' Every failure is only logged; the caller sees String.Empty, or whatever was assigned
            ' before the exception.
            GetSenderAdress = String.Empty

            Try

                'Standard outlook address types
                'Using the MailItem.SenderEmailType to get the correct MailItem.Sender.Address

                ''* Sender.AddressEntryUserType Property *
                '----------------------------------------------------------
                'olOutlookContactAddressEntry = 6
                'Used when an Outlook contact is the MailItem.Sender or a recipient.

                'olExchangeDistributionListAddressEntry = 1
                'Used when an Exchange distribution list in the same Microsoft Exchange Server 
                'site is the MailItem.Sender or a recipient.

                'olExchangeUserAddressEntry = 0
                'Used when an Exchange user is the MailItem.Sender or a recipient.

                'olExchangeRemoteUserAddressEntry = 5
                ''Used when an Exchange user who resides in a different site is the MailItem.Sender or
                ''is a recipient of a message.

                'Ohterwise use the: MailItem.SenderEmailAddress
                'to get the MailItem.Sender.Address

                'NOTE: Use this way and in the methode GetSMTPAdressFromAdressEntry
                'the GetExchangeUser wil be used to get the PrimarySmtpAddress
                'this way avoids the multiple outlook messages, when outlook is running.
                'and saves some time on the Addins methode GetSMTPAddress_2010
                'To get the PrimarySmtpAddress.

                If MailItem.SenderEmailType = "EX" Then

                    ' Only "EX" senders go through the AddressEntry lookup; every other type uses
                    ' SenderEmailAddress as it stands.
                    Dim objSender As Outlook.AddressEntry
                    objSender = MailItem.Sender

                    ' If Sender is Nothing, SenderEmailAddress is used as it stands.
                    If Not objSender Is Nothing Then
                        GetSenderAdress = GetSMTPAdressFromAdressEntry(objSender)
                        ' Falls back to SenderEmailAddress when the entry gave no address, so the
                        ' caller still gets a value.
                        If GetSenderAdress.Length = 0 Then
                            GetSenderAdress = MailItem.SenderEmailAddress
                        End If
                        DisposeObject(objSender)
                    Else
                        GetSenderAdress = MailItem.SenderEmailAddress
                    End If

                Else
                    GetSenderAdress = MailItem.SenderEmailAddress
                    ' Mode 3 is logged only for non-"EX" senders. Modes 1 and 2 are logged inside
                    ' GetSMTPAdressFromAdressEntry.
                    objLogger.Write("Mode 3: " + GetSenderAdress, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If

            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End Function 'GetSenderAdress

        Public Function GetSMTPAdressFromAdressEntry(ByRef AddressEntry As Object) As String
            GetSMTPAdressFromAdressEntry = String.Empty
            Try
                ' Get the sender AddressEntry:
                Dim objAdressEntry As Outlook.AddressEntry = TryCast(AddressEntry, Outlook.AddressEntry)
                If objAdressEntry Is Nothing = False Then
                    ' Exchange users and remote users take PrimarySmtpAddress. Distribution lists,
                    ' contacts and other types use Address instead.
                    If objAdressEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry Or objAdressEntry.AddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then
                        ' Use the ExchangeUser object PrimarySMTPAddress
                        Dim objExchangeUser As Object = objAdressEntry.GetExchangeUser()
                        If objExchangeUser Is Nothing = False Then
                            GetSMTPAdressFromAdressEntry = objExchangeUser.PrimarySmtpAddress
                            objLogger.Write("Mode 1: " + GetSMTPAdressFromAdressEntry, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                        DisposeObject(objExchangeUser)
                    Else
                        GetSMTPAdressFromAdressEntry = objAdressEntry.Address
                        ' An Address that is empty or lacks "@" is replaced by the value read from
                        ' the entry's SMTP properties.
                        If GetSMTPAdressFromAdressEntry.Length = 0 OrElse Not GetSMTPAdressFromAdressEntry.Contains("@") Then
                            GetSMTPAdressFromAdressEntry = GetSMTPAddress_2010(objAdressEntry.PropertyAccessor)
                        End If
                        objLogger.Write("Mode 2: " + GetSMTPAdressFromAdressEntry, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                End If
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End Function

        'GetRecipientAddress
        Public Function GetRecipientAddresses(ByRef MailItem As Object) As String()
            '--- Get items form To-list ---

            'Retruns Nothing if it failes.

            GetRecipientAddresses = Nothing

            Dim iCount As Integer = 0
            Try
                ' MailItem is late bound. If the Recipients call or the enumeration itself fails,
                ' the outer Catch logs it and any addresses already collected are returned.
                For Each objRecipient As Object In MailItem.Recipients()
                    ' This per-recipient Try logs a failing recipient and moves on, so one bad
                    ' entry does not drop the rest.
                    Try

                        Dim objAddressEntry As Object = objRecipient.AddressEntry
                        Dim RecipientAddress As String = String.Empty

                        If objAddressEntry Is Nothing = False Then
                            '* Sender.AddressEntryUserType Property *
                            '----------------------------------------------------------
                            'olOutlookContactAddressEntry = 6
                            'Used when an Outlook contact is the Sender or a recipient.

                            'olExchangeDistributionListAddressEntry = 1
                            'Used when an Exchange distribution list in the same Microsoft Exchange Server 
                            'site is the Sender or a recipient.

                            'olExchangeUserAddressEntry = 0
                            'Used when an Exchange user is the Sender or a recipient.

                            'olExchangeRemoteUserAddressEntry = 5
                            'Used when an Exchange user who resides in a different site is the Sender or
                            'is a recipient of a message.

                            Dim olAddressEntryUserType As Object = objAddressEntry.AddressEntryUserType
                            If olAddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry OrElse olAddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then
                                ' Use the ExchangeUser object PrimarySMTPAddress
                                Dim objExchangeUser As Object = objAddressEntry.GetExchangeUser()
                                ' If GetExchangeUser returns Nothing, this line throws and the
                                ' inner Catch logs and skips this recipient.
                                RecipientAddress = objExchangeUser.PrimarySmtpAddress
                                DisposeObject(objExchangeUser)
                                objLogger.Write("Mode 1: " + RecipientAddress, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            Else
                                RecipientAddress = objAddressEntry.Address
                                If RecipientAddress.Length = 0 OrElse Not RecipientAddress.Contains("@") Then
                                    RecipientAddress = GetSMTPAddress_2010(objAddressEntry.PropertyAccessor)
                                End If
                                objLogger.Write("Mode 2: " + RecipientAddress, UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If


                            ' Only addresses containing "@" are kept, in Recipients order. For
                            ' example, with three recipients where the second has no "@", the
                            ' result is {first, third}. Array indexes therefore do not match
                            ' recipient indexes.
                            If RecipientAddress.Length > 0 AndAlso RecipientAddress.Contains("@") Then
                                ' The first hit creates the array and later hits grow it by one
                                ' with Preserve. If no recipient qualifies, the function returns
                                ' Nothing, not an empty array, so callers must test for Nothing.
                                If iCount = 0 Then
                                    ReDim GetRecipientAddresses(iCount)
                                Else
                                    ReDim Preserve GetRecipientAddresses(iCount)
                                End If
                                GetRecipientAddresses.SetValue(RecipientAddress, iCount)
                                iCount = iCount + 1
                            End If
                        Else
                            objLogger.Write("objRecipient.AddressEntry object is Nothing", UNI_Logger.Log.UNILOG_MSGLEVEL.UNILOG_INFO, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End If
                    Catch ex As Exception
                        objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End Try
                Next
            Catch ex As Exception
                objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        End Function

#End Region '#Get MailItem Sender and Recipient Adresses

#Region "Find GAL EmailAdress and Name"
        'Get the email address from the address lists
        Public Function GetAddressFromList(ByVal Address As String) As String
            'Function to get the email address from the address lists Is used to find
            'the email address of DistributionList members.

            GetAddressFromList = String.Empty
            Dim objAddressList As Object
            For Each objAddressList In modConnector.objOLAddinModule.OutlookApp.Session.AddressLists()
                ' Outlook collections are 1-based. Every entry of every address list is read one
                ' by one, so the cost grows with the size of the lists.
                For i As Integer = 1 To objAddressList.AddressEntries.Count
                    Try
                        Dim objAddressEntry As Object = objAddressList.AddressEntries.Item(i)
                        ' Matching is case-insensitive against the entry's Address as stored, and
                        ' the matched entry is then converted to its SMTP form.
                        If objAddressEntry.Address.ToString.ToUpper = Address.ToUpper Then
                            Dim olAddressEntryUserType As Object = objAddressEntry.AddressEntryUserType
                            If olAddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry OrElse olAddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then
                                ' If GetExchangeUser returns Nothing, this throws and the Catch
                                ' logs it. The scan then continues with the next entry.
                                GetAddressFromList = objAddressEntry.GetExchangeUser().PrimarySmtpAddress
                            Else
                                GetAddressFromList = GetSMTPAddress_2010(objAddressEntry.PropertyAccessor)
                            End If
                            ' This ends only the scan of the current list. Later lists are still
                            ' searched, and a match there replaces this result.
                            Exit For
                        Else
                            DisposeObject(objAddressEntry)
                        End If
                    Catch ex As Exception
                        objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End Try
                Next
                DisposeObject(objAddressList)
            Next
        End Function

        ''' <summary>
        ''' Unlike GetAddressFromList, this compares the given address with each entry's SMTP form
        ''' and returns the entry's name.
        ''' </summary>
        Public Function GetNameFromList(ByVal Address As String) As String
            GetNameFromList = String.Empty
            Dim objAddressList As Object
            For Each objAddressList In modConnector.objOLAddinModule.OutlookApp.Session.AddressLists()
                For i As Integer = 1 To objAddressList.AddressEntries.Count
                    Try
                        Dim objAddressEntry As Object = objAddressList.AddressEntries.Item(i)
                        Dim olAddressEntryUserType As Object = objAddressEntry.AddressEntryUserType
                        If olAddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry OrElse olAddressEntryUserType = Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then
                            Dim objExchangeUser As Object = objAddressEntry.GetExchangeUser()
                            ' A Nothing ExchangeUser makes this throw; the Catch logs it and the
                            ' loop goes on to the next entry.
                            If Address.ToUpper = objExchangeUser.PrimarySmtpAddress.ToString.ToUpper Then
                                GetNameFromList = objExchangeUser.Name
                            End If
                            DisposeObject(objExchangeUser)
                        Else
                            Dim strAdress As String = objAddressEntry.Address
                            ' Same fallback as for recipients: a non-SMTP Address is replaced by
                            ' the SMTP property value before comparing.
                            If strAdress.Length = 0 OrElse Not strAdress.Contains("@") Then
                                strAdress = GetSMTPAddress_2010(objAddressEntry.PropertyAccessor)
                            End If

                            If Address.ToUpper = strAdress.ToUpper Then
                                ' GetAddressName_2010 tries the display name properties first; the
                                ' SMTP address is returned only when no display name is found.
                                GetNameFromList = GetAddressName_2010(objAddressEntry.PropertyAccessor)
                            End If
                        End If
                        DisposeObject(objAddressEntry)
                    Catch ex As Exception
                        objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End Try
                    ' Checked outside the Try so that a found name ends this list's scan. In later
                    ' lists, this check exits after their first entry.
                    If GetNameFromList.Length > 0 Then
                        Exit For
                    End If
                Next
                DisposeObject(objAddressList)
            Next
        End Function
        Private Function GetSMTPAddress_2010(ByVal PropertyAccessor As Object) As String
            GetSMTPAddress_2010 = String.Empty
            Dim iProperty As Integer = 0
            ' Tries the three properties in this order and stops at the first non-blank value. A
            ' GetProperty call that throws is ignored and the next property is tried. If all three
            ' fail, the result is String.Empty or a whitespace-only value.
            For i = 1 To 3
                Select Case i
                    Case 1 'GetProperty(PidTagSmtpAddress)
                        iProperty = PidTagSmtpAddress

                    Case 2 'GetProperty(PR_SMTP_ADDRESS) MAPIString值 
                        iProperty = PR_SMTP_ADDRESS

                    Case 3 'GetProperty(PR_SMTP_ADDRESS_W) MAPIString值
                        iProperty = PR_SMTP_ADDRESS_W
                End Select
                Try
                    ' ToString is called on the returned value; a missing property throws here and
                    ' is swallowed.
                    GetSMTPAddress_2010 = PropertyAccessor.GetProperty(GetPropTagSchema(iProperty)).ToString
                Catch
                End Try
                If GetSMTPAddress_2010.Trim.Length > 0 Then
                    Exit For
                End If
            Next
        End Function

        Private Function GetAddressName_2010(ByVal PropertyAccessor As Object) As String
            GetAddressName_2010 = String.Empty
            Dim iProperty As Integer = 0
            ' The display name properties are tried before the two SMTP address properties. So an
            ' SMTP address is returned here only when no display name is found.
            For i = 1 To 5
                Select Case i
                    Case 1 'GetProperty(PidTagDisplayName)
                        iProperty = PidTagDisplayName

                    Case 2 'GetProperty(PR_DISPLAY_NAME_A) MAPIString值
                        iProperty = PR_DISPLAY_NAME_A

                    Case 3 'GetProperty(PR_DISPLAY_NAME_W) MAPIString值
                        iProperty = PR_DISPLAY_NAME_W

                    Case 4 'GetProperty(PR_SMTP_ADDRESS) MAPIString值 
                        iProperty = PR_SMTP_ADDRESS

                    Case 5 'GetProperty(PR_SMTP_ADDRESS_W) MAPIString值
                        iProperty = PR_SMTP_ADDRESS_W
                End Select
                Try
                    GetAddressName_2010 = PropertyAccessor.GetProperty(GetPropTagSchema(iProperty)).ToString
                Catch
                End Try
                If GetAddressName_2010.Trim.Length > 0 Then
                    Exit For
                End If
            Next
        End Function

        Private Function GetPropTagSchema(ByVal iProperty As Integer) As String
            ' A bare property id gets the Unicode string type appended.
            If iProperty <= &HFFFF Then
                iProperty = (iProperty << 16) Or &H1F
            End If
            Return "http://schemas.microsoft.com/mapi/proptag/0x" & iProperty.ToString("X8")
        End Function
#End Region  '#Find GAL EmailAdress and Name

    End Class
