' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): the parts of an item
' (UserProperties/UserProperty, Recipients/Recipient, Attachments/Attachment), address entries
' (AddressEntry, ExchangeUser, AddressLists/AddressList/AddressEntries) and PropertyAccessor.

Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' These collection classes are views over the lists that a StoreItem holds, so adding or
    ''' deleting through them changes those lists at once, and numeric indexes are 1-based.
    ''' Recipients and attachments convert to and from XML elements. Address entries are built on
    ''' request, either from a recipient or from the contacts of the default contacts folder.
    ''' PropertyAccessor answers MAPI tags through a lookup function that its creator supplies.
    ''' </summary>
    Public Class UserProperties
        Implements IEnumerable

        Private ReadOnly objItem As StoreItem

        Friend Sub New(item As StoreItem)
            objItem = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return objItem.UserPropList.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As UserProperty
            Get
                If TypeOf Index Is String Then
                    Dim up As UserProperty = Find(CStr(Index))
                    If up Is Nothing Then Throw New ArgumentException("The property '" & CStr(Index) & "' was not found.")
                    Return up
                End If
                Return objItem.UserPropList(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>The user property of that name, or Nothing.</summary>
        Public Function Find(Name As String, Optional Custom As Object = Nothing) As UserProperty
            Return objItem.UserPropList.FirstOrDefault(Function(p) String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Adds the property (an existing one of that name is returned as it is); kept on the item's next Save.</summary>
        Public Function Add(Name As String, Type As OlUserPropertyType, Optional AddToFolderFields As Object = Nothing, Optional DisplayFormat As Object = Nothing) As UserProperty
            Dim up As UserProperty = Find(Name)
            If up Is Nothing Then
                up = New UserProperty(objItem, Name, Type, "")
                objItem.UserPropList.Add(up)
            End If
            Return up
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return objItem.UserPropList.ToList.GetEnumerator
        End Function

    End Class

    Public Class UserProperty

        Private ReadOnly objItem As StoreItem
        Private ReadOnly strName As String
        Private ReadOnly enmType As OlUserPropertyType

        Friend Sub New(item As StoreItem, name As String, type As OlUserPropertyType, value As Object)
            objItem = item
            strName = name
            enmType = type
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return strName
            End Get
        End Property

        Public ReadOnly Property Type As OlUserPropertyType
            Get
                Return enmType
            End Get
        End Property

        Public Property Value As Object

        Public Sub Delete()
            objItem.UserPropList.Remove(Me)
        End Sub

    End Class

    Public Class Recipients
        Implements IEnumerable

        Private ReadOnly objItem As StoreItem

        Friend Sub New(item As StoreItem)
            objItem = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return objItem.RecipientList.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Recipient
            Get
                Return objItem.RecipientList(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>A To recipient; a name with "@" is taken as its address too.</summary>
        Public Function Add(Name As String) As Recipient
            Dim r As New Recipient(Name, If(Name.Contains("@"), Name, ""), 1, "SMTP", "")
            objItem.RecipientList.Add(r)
            Return r
        End Function

        Friend Function Names(type As Integer) As String
            Return String.Join("; ", objItem.RecipientList.Where(Function(r) r.Type = type).Select(Function(r) r.Name))
        End Function

        Friend Sub SetNames(type As Integer, value As String)
            objItem.RecipientList.RemoveAll(Function(r) r.Type = type)
            For Each part As String In If(value, "").Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If part.Trim.Length > 0 Then Add(part.Trim).Type = type
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return objItem.RecipientList.ToList.GetEnumerator
        End Function

    End Class

    Public Class Recipient

        Friend AddressType As String
        Friend SmtpAddress As String

        Friend Sub New(name As String, address As String, type As Integer, addressType As String, smtpAddress As String)
            Me.Name = name
            Me.Address = address
            Me.Type = type
            Me.AddressType = addressType
            Me.SmtpAddress = smtpAddress
        End Sub

        Public Property Name As String
        Public Property Address As String
        ''' <summary>1 To, 2 CC, 3 BCC.</summary>
        Public Property Type As Integer

        Public ReadOnly Property AddressEntry As AddressEntry
            Get
                Return New AddressEntry(Name, Address, AddressType, SmtpAddress)
            End Get
        End Property

        Friend Function ToXml() As XElement
            Dim el As New XElement("Recipient", New XAttribute("Name", Name), New XAttribute("Address", Address), New XAttribute("Type", Type))
            If AddressType <> "SMTP" Then el.Add(New XAttribute("AddressType", AddressType))
            If SmtpAddress.Length > 0 Then el.Add(New XAttribute("SmtpAddress", SmtpAddress))
            Return el
        End Function

        Friend Shared Function FromXml(item As StoreItem, el As XElement) As Recipient
            Dim address As String = If(CStr(el.Attribute("Address")), "")
            Return New Recipient(If(CStr(el.Attribute("Name")), address), address, CInt(If(CStr(el.Attribute("Type")), "1")),
                                 If(CStr(el.Attribute("AddressType")), "SMTP"), If(CStr(el.Attribute("SmtpAddress")), ""))
        End Function

    End Class

    Public Class Attachments
        Implements IEnumerable

        Private ReadOnly objItem As StoreItem

        Friend Sub New(item As StoreItem)
            objItem = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return objItem.AttachmentList.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by file or display name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Attachment
            Get
                If TypeOf Index Is String Then
                    Dim a As Attachment = objItem.AttachmentList.FirstOrDefault(Function(x) String.Equals(x.FileName, CStr(Index), StringComparison.OrdinalIgnoreCase) OrElse
                                                                                           String.Equals(x.DisplayName, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If a Is Nothing Then Throw New ArgumentException("The attachment '" & CStr(Index) & "' was not found.")
                    Return a
                End If
                Return objItem.AttachmentList(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>Attaches a copy of the file Source; kept on the item's next Save.</summary>
        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            Dim path As String = CStr(Source)
            Dim a As New Attachment(objItem, System.IO.Path.GetFileName(path), If(DisplayName Is Nothing, System.IO.Path.GetFileName(path), CStr(DisplayName)),
                                    If(Position Is Nothing, 0, CInt(Position)), File.ReadAllBytes(path))
            objItem.AttachmentList.Add(a)
            Return a
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return objItem.AttachmentList.ToList.GetEnumerator
        End Function

    End Class

    Public Class Attachment

        Private ReadOnly objItem As StoreItem
        Friend Data As Byte()

        Friend Sub New(item As StoreItem, fileName As String, displayName As String, position As Integer, data As Byte())
            objItem = item
            Me.FileName = fileName
            Me.DisplayName = displayName
            Me.Position = position
            Me.Data = data
        End Sub

        Public Property FileName As String
        Public Property DisplayName As String
        Public Property Position As Integer

        Public Sub SaveAsFile(Path As String)
            File.WriteAllBytes(Path, Data)
        End Sub

        Public Sub Delete()
            objItem.AttachmentList.Remove(Me)
        End Sub

        Friend Function ToXml() As XElement
            Return New XElement("Attachment", New XAttribute("FileName", FileName), New XAttribute("DisplayName", DisplayName),
                                New XAttribute("Position", Position), Convert.ToBase64String(Data))
        End Function

        Friend Shared Function FromXml(item As StoreItem, el As XElement) As Attachment
            Dim fileName As String = If(CStr(el.Attribute("FileName")), "attachment")
            Return New Attachment(item, fileName, If(CStr(el.Attribute("DisplayName")), fileName), CInt(If(CStr(el.Attribute("Position")), "0")),
                                  Convert.FromBase64String(el.Value.Trim))
        End Function

    End Class

    ''' <summary>A sender, recipient or address-book entry: SMTP, or EX (Exchange) with its SMTP address kept aside.</summary>
    Public Class AddressEntry

        Private ReadOnly strSmtp As String

        Friend Sub New(name As String, address As String, type As String, smtpAddress As String)
            Me.Name = name
            Me.Address = address
            Me.Type = If(String.IsNullOrEmpty(type), "SMTP", type)
            strSmtp = If(smtpAddress, "")
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Address As String
        Public ReadOnly Property Type As String

        Public ReadOnly Property AddressEntryUserType As OlAddressEntryUserType
            Get
                ' Every type other than "EX" reports olSmtpAddressEntry here, while Outlook also
                ' tells apart kinds such as distribution lists and contact entries.
                Return If(Type = "EX", OlAddressEntryUserType.olExchangeUserAddressEntry, OlAddressEntryUserType.olSmtpAddressEntry)
            End Get
        End Property

        ''' <summary>Nothing unless the entry is an Exchange user.</summary>
        Public Function GetExchangeUser() As ExchangeUser
            If Type <> "EX" Then Return Nothing
            Return New ExchangeUser(Name, strSmtp)
        End Function

        ''' <summary>Answers PR_SMTP_ADDRESS (0x39FE), PR_DISPLAY_NAME (0x3001) and PR_EMAIL_ADDRESS (0x3003).</summary>
        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(Function(id As Integer)
                                                Select Case id
                                                    Case &H39FE : Return If(Type = "EX", strSmtp, Address)
                                                    Case &H3001 : Return Name
                                                    Case &H3003 : Return Address
                                                    Case Else : Return Nothing
                                                End Select
                                            End Function)
            End Get
        End Property

    End Class

    Public Class ExchangeUser

        Friend Sub New(name As String, primarySmtpAddress As String)
            Me.Name = name
            Me.PrimarySmtpAddress = primarySmtpAddress
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property PrimarySmtpAddress As String

    End Class

    ''' <summary>The address book: one list, "Contacts", with the e-mail addresses of the default contacts folder.</summary>
    Public Class AddressLists
        Implements IEnumerable

        Private ReadOnly objStore As OutlookStore

        Friend Sub New(store As OutlookStore)
            objStore = store
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' This always yields exactly one list, while in Outlook the collection holds every
            ' address list of the profile, each with its own name.
            Return New List(Of AddressList) From {New AddressList(objStore)}.GetEnumerator
        End Function

    End Class

    Public Class AddressList

        Private ReadOnly objStore As OutlookStore

        Friend Sub New(store As OutlookStore)
            objStore = store
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return "Contacts"
            End Get
        End Property

        Public ReadOnly Property AddressEntries As AddressEntries
            Get
                Dim entries As New List(Of AddressEntry)
                For Each c As ContactItem In objStore.GetDefaultFolder(OlDefaultFolders.olFolderContacts).Items.OfType(Of ContactItem)
                    For Each mail As String In {c.Email1Address, c.Email2Address}
                        If mail.Length > 0 Then entries.Add(New AddressEntry(c.FullName & " (" & mail & ")", mail, "SMTP", ""))
                    Next
                Next
                Return New AddressEntries(entries)
            End Get
        End Property

    End Class

    Public Class AddressEntries
        Implements IEnumerable

        Private ReadOnly lstEntries As List(Of AddressEntry)

        Friend Sub New(entries As List(Of AddressEntry))
            lstEntries = entries
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return lstEntries.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(Index As Object) As AddressEntry
            Get
                Return lstEntries(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return lstEntries.GetEnumerator
        End Function

    End Class

    ''' <summary>
    ''' Reads MAPI properties by DASL name, "http://schemas.microsoft.com/mapi/proptag/0xIIIITTTT"
    ''' (IIII the property id, TTTT its type). An unknown or missing property throws, as in Outlook.
    ''' </summary>
    Public Class PropertyAccessor

        Private ReadOnly fnLookup As Func(Of Integer, Object)

        Friend Sub New(lookup As Func(Of Integer, Object))
            fnLookup = lookup
        End Sub

        Public Function GetProperty(SchemaName As String) As Object
            Const Prefix As String = "http://schemas.microsoft.com/mapi/proptag/0x"
            Dim value As Object = Nothing
            ' Only proptag names are read, and only their four id digits count. Other DASL forms
            ' that Outlook accepts, such as named properties under the mapi/id or mapi/string
            ' namespaces, always throw here.
            If SchemaName IsNot Nothing AndAlso SchemaName.StartsWith(Prefix, StringComparison.OrdinalIgnoreCase) AndAlso SchemaName.Length = Prefix.Length + 8 Then
                Dim id As Integer
                If Integer.TryParse(SchemaName.Substring(Prefix.Length, 4), NumberStyles.HexNumber, CultureInfo.InvariantCulture, id) Then value = fnLookup(id)
            End If
            If value Is Nothing Then Throw New ArgumentException("The property """ & SchemaName & """ is unknown or cannot be found.")
            Return value
        End Function

    End Class

End Namespace
