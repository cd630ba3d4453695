' Stand-in for the Outlook object model (Microsoft.Office.Interop.Outlook): the item classes
' MailItem, PostItem, ReportItem, MeetingItem, TaskRequestItem, ContactItem, AppointmentItem and
' TaskItem. Each keeps its properties in a dictionary (written to the store file on Save); the
' typed properties below read and write it. TypeName(item) gives the Outlook names.

Namespace Microsoft.Office.Interop.Outlook

    ''' <summary>
    ''' Common part of the stand-in's item classes (Outlook has no such type). Item events for the
    ''' add-in framework: PropertyChange(Name) when a property is set to a new value, Write before
    ''' Save (Cancel stops it), BeforeDelete before Delete.
    ''' </summary>
    Public MustInherit Class StoreItem

        Friend Shared ReadOnly NoDate As New Date(4501, 1, 1)
        Friend Folder As MAPIFolder
        Friend Deleted As Boolean
        Friend SavedXml As XElement
        Private strEntryID As String = ""
        Private ReadOnly dicProps As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly UserPropList As New List(Of UserProperty)
        Friend ReadOnly AttachmentList As New List(Of Attachment)
        Friend ReadOnly RecipientList As New List(Of Recipient)
        Private ReadOnly colUserProps As UserProperties
        Private ReadOnly colAttachments As Attachments

        Public Event PropertyChange(Name As String)
        Public Event Write(ByRef Cancel As Boolean)
        Public Event BeforeDelete(Item As Object, ByRef Cancel As Boolean)

        Friend Sub New(folder As MAPIFolder)
            Me.Folder = folder
            colUserProps = New UserProperties(Me)
            colAttachments = New Attachments(Me)
        End Sub

        Friend Shared Function Create(elementName As String, folder As MAPIFolder) As StoreItem
            Select Case elementName
                Case "MailItem" : Return New MailItem(folder)
                Case "PostItem" : Return New PostItem(folder)
                Case "ReportItem" : Return New ReportItem(folder)
                Case "MeetingItem" : Return New MeetingItem(folder)
                Case "TaskRequestItem" : Return New TaskRequestItem(folder)
                Case "ContactItem" : Return New ContactItem(folder)
                Case "AppointmentItem" : Return New AppointmentItem(folder)
                Case "TaskItem" : Return New TaskItem(folder)
                Case Else : Throw New InvalidDataException("Unknown item element <" & elementName & "> in the store file.")
            End Select
        End Function

        ''' <summary>
        ''' The OlObjectClass value as a number: Outlook hands enumerations to late-bound callers as
        ''' numbers (the add-in compares Class.ToString with "26" etc.).
        ''' </summary>
        Public MustOverride ReadOnly Property [Class] As Integer
        Friend MustOverride ReadOnly Property DefaultMessageClass As String

#Region "Property storage"

        Friend Shared Function Seconds(d As Date) As Date
            Return New Date(d.Ticks - d.Ticks Mod TimeSpan.TicksPerSecond, d.Kind)
        End Function

        Friend Function GetValue(name As String) As Object
            SyncLock dicProps
                Dim v As Object = Nothing
                dicProps.TryGetValue(name, v)
                Return v
            End SyncLock
        End Function

        Friend Function GetStr(name As String) As String
            Dim v As Object = GetValue(name)
            Return If(v Is Nothing, "", Convert.ToString(v, CultureInfo.InvariantCulture))
        End Function

        Friend Function GetDate(name As String) As Date
            Dim v As Object = GetValue(name)
            Return If(TypeOf v Is Date, CDate(v), NoDate)
        End Function

        Friend Function GetBool(name As String) As Boolean
            Dim v As Object = GetValue(name)
            Return TypeOf v Is Boolean AndAlso CBool(v)
        End Function

        Friend Function GetInt(name As String, defaultValue As Integer) As Integer
            Dim v As Object = GetValue(name)
            Return If(v Is Nothing, defaultValue, CInt(v))
        End Function

        Friend Sub SetValue(name As String, value As Object)
            If value Is Nothing Then value = ""
            If TypeOf value Is [Enum] Then value = CInt(value)
            If TypeOf value Is Date Then value = Seconds(CDate(value))
            Dim old As Object = GetValue(name)
            SyncLock dicProps
                dicProps(name) = value
            End SyncLock
            If Not Object.Equals(old, value) AndAlso Not (old Is Nothing AndAlso OutlookStore.ValueToText(value) = "") Then
                RaiseEvent PropertyChange(name)
            End If
        End Sub

        Friend Function ToXml() As XElement
            Dim el As New XElement(Me.GetType.Name, New XAttribute("EntryID", strEntryID))
            SyncLock dicProps
                For Each kvp As KeyValuePair(Of String, Object) In dicProps
                    el.Add(New XElement(kvp.Key, OutlookStore.ValueToText(kvp.Value)))
                Next
            End SyncLock
            For Each up As UserProperty In UserPropList
                el.Add(New XElement("UserProperty", New XAttribute("Name", up.Name), New XAttribute("Type", CInt(up.Type)), OutlookStore.ValueToText(up.Value)))
            Next
            For Each r As Recipient In RecipientList
                el.Add(r.ToXml)
            Next
            For Each a As Attachment In AttachmentList
                el.Add(a.ToXml)
            Next
            Return el
        End Function

        Friend Sub LoadXml(el As XElement)
            strEntryID = If(CStr(el.Attribute("EntryID")), OutlookStore.NewID())
            For Each child As XElement In el.Elements
                Select Case child.Name.LocalName
                    Case "UserProperty"
                        UserPropList.Add(New UserProperty(Me, CStr(child.Attribute("Name")), CType(CInt(If(CStr(child.Attribute("Type")), "1")), OlUserPropertyType), child.Value))
                    Case "Recipient"
                        RecipientList.Add(Recipient.FromXml(Me, child))
                    Case "Attachment"
                        AttachmentList.Add(Attachment.FromXml(Me, child))
                    Case Else
                        dicProps(child.Name.LocalName) = OutlookStore.TextToValue(Me.GetType, child.Name.LocalName, child.Value)
                End Select
            Next
            If Not dicProps.ContainsKey("CreationTime") Then dicProps("CreationTime") = Seconds(Now)
            If Not dicProps.ContainsKey("LastModificationTime") Then dicProps("LastModificationTime") = dicProps("CreationTime")
            SavedXml = ToXml()
        End Sub

        ''' <summary>Values a new item gets from Items.Add.</summary>
        Friend Overridable Sub InitNew()
        End Sub

#End Region

        ''' <summary>Empty until the item is saved for the first time.</summary>
        Public ReadOnly Property EntryID As String
            Get
                Return strEntryID
            End Get
        End Property

        ''' <summary>The folder that holds the item.</summary>
        Public ReadOnly Property Parent As Object
            Get
                Return Folder
            End Get
        End Property

        Public Property MessageClass As String
            Get
                Dim s As String = GetStr("MessageClass")
                Return If(s.Length = 0, DefaultMessageClass, s)
            End Get
            Set(value As String)
                SetValue("MessageClass", value)
            End Set
        End Property

        Public ReadOnly Property CreationTime As Date
            Get
                Return GetDate("CreationTime")
            End Get
        End Property

        Public ReadOnly Property LastModificationTime As Date
            Get
                Return GetDate("LastModificationTime")
            End Get
        End Property

        Public Property Importance As OlImportance
            Get
                Return CType(GetInt("Importance", OlImportance.olImportanceNormal), OlImportance)
            End Get
            Set(value As OlImportance)
                SetValue("Importance", value)
            End Set
        End Property

        Public Property Sensitivity As OlSensitivity
            Get
                Return CType(GetInt("Sensitivity", OlSensitivity.olNormal), OlSensitivity)
            End Get
            Set(value As OlSensitivity)
                SetValue("Sensitivity", value)
            End Set
        End Property

        Public Property Subject As String
            Get
                Return GetStr("Subject")
            End Get
            Set(value As String)
                SetValue("Subject", value)
            End Set
        End Property

        Public Property Body As String
            Get
                Return GetStr("Body")
            End Get
            Set(value As String)
                SetValue("Body", value)
            End Set
        End Property

        Public Property Categories As String
            Get
                Return GetStr("Categories")
            End Get
            Set(value As String)
                SetValue("Categories", value)
            End Set
        End Property

        Public Property UnRead As Boolean
            Get
                Return GetBool("UnRead")
            End Get
            Set(value As Boolean)
                SetValue("UnRead", value)
            End Set
        End Property

        Public ReadOnly Property UserProperties As UserProperties
            Get
                Return colUserProps
            End Get
        End Property

        Public ReadOnly Property Attachments As Attachments
            Get
                Return colAttachments
            End Get
        End Property

        ''' <summary>Answers PR_TRANSPORT_MESSAGE_HEADERS (the stored TransportMessageHeaders).</summary>
        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(Function(id As Integer) If(id = &H7D AndAlso GetValue("TransportMessageHeaders") IsNot Nothing, GetStr("TransportMessageHeaders"), Nothing))
            End Get
        End Property

        Private Sub CheckNotDeleted()
            If Deleted Then Throw New InvalidOperationException("The item has been moved or deleted.")
        End Sub

        ''' <summary>Writes the item to its folder (a new item gets its EntryID and joins the folder: ItemAdd; else ItemChange).</summary>
        Public Sub Save()
            CheckNotDeleted()
            Dim cancel As Boolean = False
            RaiseEvent Write(cancel)
            If cancel Then Return
            Dim isNew As Boolean
            Dim store As OutlookStore = Folder.Store
            SyncLock store.Sync
                isNew = strEntryID.Length = 0
                SyncLock dicProps
                    If isNew Then
                        strEntryID = OutlookStore.NewID()
                        dicProps("CreationTime") = Seconds(Now)
                    End If
                    dicProps("LastModificationTime") = Seconds(Now)
                End SyncLock
                SavedXml = ToXml()
                If isNew Then
                    Folder.ItemList.Add(Me)
                    store.ItemIndex(strEntryID) = Me
                End If
                store.Save()
            End SyncLock
            If isNew Then Folder.Items.OnItemAdd(Me) Else Folder.Items.OnItemChange(Me)
        End Sub

        ''' <summary>Moves the item to Deleted Items; an item already there is removed for good.</summary>
        Public Sub Delete()
            CheckNotDeleted()
            Dim cancel As Boolean = False
            RaiseEvent BeforeDelete(Me, cancel)
            If cancel OrElse strEntryID.Length = 0 Then Return
            Dim trash As MAPIFolder = Folder.Store.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems)
            If Not Folder.IsInside(trash) Then
                Move(trash)
                Return
            End If
            Dim store As OutlookStore = Folder.Store
            SyncLock store.Sync
                Folder.ItemList.Remove(Me)
                store.ItemIndex.Remove(strEntryID)
                Deleted = True
                store.Save()
            End SyncLock
            Folder.Items.OnItemRemove()
        End Sub

        ''' <summary>Moves the item to another folder (EntryID kept) and returns it.</summary>
        Public Function Move(DestFldr As MAPIFolder) As Object
            CheckNotDeleted()
            If DestFldr Is Folder Then Return Me
            If strEntryID.Length = 0 Then
                Folder = DestFldr
                Save()
                Return Me
            End If
            Dim source As MAPIFolder = Folder
            SyncLock Folder.Store.Sync
                source.ItemList.Remove(Me)
                DestFldr.ItemList.Add(Me)
                Folder = DestFldr
                Folder.Store.Save()
            End SyncLock
            source.Items.OnItemRemove()
            DestFldr.Items.OnItemAdd(Me)
            Return Me
        End Function

        ''' <summary>Opens the item in an inspector window.</summary>
        Public Sub Display(Optional Modal As Object = Nothing)
            ' The Modal argument is ignored in this stub, unlike Outlook, which shows the
            ' inspector modally when Modal is True.
            Folder.Store.App.OpenInspector(Me)
        End Sub

        ''' <summary>Writes the item as an Outlook .msg file (package MsgKit); only olMSG is supported.</summary>
        Public Sub SaveAs(Path As String, Optional Type As Object = Nothing)
            ' Only olMSG is accepted here, and any other format throws NotSupportedException.
            ' Outlook's SaveAs also writes other formats, such as plain text, RTF and HTML.
            If Type IsNot Nothing AndAlso CInt(Type) <> OlSaveAsType.olMSG Then Throw New NotSupportedException("Only olMSG is supported.")
            ' The .msg gets only the fields copied below: sender, subject, bodies, importance,
            ' sent and received times, transport headers, recipients and attachments. Contact,
            ' appointment and task fields, categories, sensitivity and user properties are left
            ' out, unlike Outlook, which saves the whole item.
            Using email As New MsgKit.Email(New MsgKit.Sender(GetStr("SenderEmailAddress"), GetStr("SenderName")), Subject)
                email.BodyText = Body
                If GetStr("HTMLBody").Length > 0 Then email.BodyHtml = GetStr("HTMLBody")
                email.Importance = CType(CInt(Importance), MsgKit.Enums.MessageImportance)
                If GetDate("SentOn") <> NoDate Then email.SentOn = GetDate("SentOn").ToUniversalTime
                If GetDate("ReceivedTime") <> NoDate Then email.ReceivedOn = GetDate("ReceivedTime").ToUniversalTime
                If GetStr("TransportMessageHeaders").Length > 0 Then email.TransportMessageHeadersText = GetStr("TransportMessageHeaders")
                For Each r As Recipient In RecipientList
                    Dim address As String = If(r.SmtpAddress.Length > 0, r.SmtpAddress, r.Address)
                    Select Case r.Type
                        Case 2 : email.Recipients.AddCc(address, r.Name)
                        Case 3 : email.Recipients.AddBcc(address, r.Name)
                        Case Else : email.Recipients.AddTo(address, r.Name)
                    End Select
                Next
                For Each a As Attachment In AttachmentList
                    email.Attachments.Add(New MemoryStream(a.Data), a.FileName)
                Next
                email.Save(Path)
            End Using
        End Sub

    End Class

    Public Class MailItem
        Inherits StoreItem

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub

        Public Overrides ReadOnly Property [Class] As Integer
            Get
                Return OlObjectClass.olMail
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultMessageClass As String
            Get
                Return "IPM.Note"
            End Get
        End Property

        Public Property SenderName As String
            Get
                Return GetStr("SenderName")
            End Get
            Set(value As String)
                SetValue("SenderName", value)
            End Set
        End Property

        Public Property SenderEmailAddress As String
            Get
                Return GetStr("SenderEmailAddress")
            End Get
            Set(value As String)
                SetValue("SenderEmailAddress", value)
            End Set
        End Property

        Public Property SentOnBehalfOfName As String
            Get
                Return GetStr("SentOnBehalfOfName")
            End Get
            Set(value As String)
                SetValue("SentOnBehalfOfName", value)
            End Set
        End Property

        Public Property HTMLBody As String
            Get
                Return GetStr("HTMLBody")
            End Get
            Set(value As String)
                SetValue("HTMLBody", value)
            End Set
        End Property

        Public Property ReceivedTime As Date
            Get
                Return GetDate("ReceivedTime")
            End Get
            Set(value As Date)
                SetValue("ReceivedTime", value)
            End Set
        End Property

        Public Property SentOn As Date
            Get
                Return GetDate("SentOn")
            End Get
            Set(value As Date)
                SetValue("SentOn", value)
            End Set
        End Property

        ''' <summary>"SMTP", or "EX" for an Exchange sender (its SMTP address stored as SenderSmtpAddress).</summary>
        Public Property SenderEmailType As String
            Get
                Dim s As String = GetStr("SenderEmailType")
                Return If(s.Length = 0 AndAlso SenderEmailAddress.Length > 0, "SMTP", s)
            End Get
            Set(value As String)
                SetValue("SenderEmailType", value)
            End Set
        End Property

        Public ReadOnly Property Sender As AddressEntry
            Get
                If SenderEmailAddress.Length = 0 Then Return Nothing
                Return New AddressEntry(SenderName, SenderEmailAddress, SenderEmailType, GetStr("SenderSmtpAddress"))
            End Get
        End Property

        Public ReadOnly Property Recipients As Recipients
            Get
                Return New Recipients(Me)
            End Get
        End Property

        ''' <summary>Display names of the To recipients, "; "-separated; setting it replaces them.</summary>
        Public Property [To] As String
            Get
                Return Recipients.Names(1)
            End Get
            Set(value As String)
                Recipients.SetNames(1, value)
            End Set
        End Property

        Public Property CC As String
            Get
                Return Recipients.Names(2)
            End Get
            Set(value As String)
                Recipients.SetNames(2, value)
            End Set
        End Property

    End Class

    Public Class PostItem
        Inherits StoreItem

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub

        Public Overrides ReadOnly Property [Class] As Integer
            Get
                Return OlObjectClass.olPost
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultMessageClass As String
            Get
                Return "IPM.Post"
            End Get
        End Property

        Public Property HTMLBody As String
            Get
                Return GetStr("HTMLBody")
            End Get
            Set(value As String)
                SetValue("HTMLBody", value)
            End Set
        End Property

    End Class

    Public Class ReportItem
        Inherits StoreItem

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub

        Public Overrides ReadOnly Property [Class] As Integer
            Get
                Return OlObjectClass.olReport
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultMessageClass As String
            Get
                Return "REPORT.IPM.Note.NDR"
            End Get
        End Property

    End Class

    Public Class MeetingItem
        Inherits StoreItem

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub

        Public Overrides ReadOnly Property [Class] As Integer
            Get
                Return OlObjectClass.olMeetingRequest
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultMessageClass As String
            Get
                Return "IPM.Schedule.Meeting.Request"
            End Get
        End Property

    End Class

    Public Class TaskRequestItem
        Inherits StoreItem

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub

        Public Overrides ReadOnly Property [Class] As Integer
            Get
                Return OlObjectClass.olTaskRequest
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultMessageClass As String
            Get
                Return "IPM.TaskRequest"
            End Get
        End Property

    End Class

    Public Class ContactItem
        Inherits StoreItem

        Private Const PictureName As String = "ContactPicture.jpg"

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub

        Public Overrides ReadOnly Property [Class] As Integer
            Get
                Return OlObjectClass.olContact
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultMessageClass As String
            Get
                Return "IPM.Contact"
            End Get
        End Property

        Public Property Title As String
            Get
                Return GetStr("Title")
            End Get
            Set(value As String)
                SetValue("Title", value)
            End Set
        End Property

        Public Property FirstName As String
            Get
                Return GetStr("FirstName")
            End Get
            Set(value As String)
                SetValue("FirstName", value)
            End Set
        End Property

        Public Property LastName As String
            Get
                Return GetStr("LastName")
            End Get
            Set(value As String)
                SetValue("LastName", value)
            End Set
        End Property

        Public Property Suffix As String
            Get
                Return GetStr("Suffix")
            End Get
            Set(value As String)
                SetValue("Suffix", value)
            End Set
        End Property

        Public Property CompanyName As String
            Get
                Return GetStr("CompanyName")
            End Get
            Set(value As String)
                SetValue("CompanyName", value)
            End Set
        End Property

        Public Property JobTitle As String
            Get
                Return GetStr("JobTitle")
            End Get
            Set(value As String)
                SetValue("JobTitle", value)
            End Set
        End Property

        Public Property Department As String
            Get
                Return GetStr("Department")
            End Get
            Set(value As String)
                SetValue("Department", value)
            End Set
        End Property

        Public Property Profession As String
            Get
                Return GetStr("Profession")
            End Get
            Set(value As String)
                SetValue("Profession", value)
            End Set
        End Property

        Public Property Language As String
            Get
                Return GetStr("Language")
            End Get
            Set(value As String)
                SetValue("Language", value)
            End Set
        End Property

        Public Property Email1Address As String
            Get
                Return GetStr("Email1Address")
            End Get
            Set(value As String)
                SetValue("Email1Address", value)
            End Set
        End Property

        Public Property Email2Address As String
            Get
                Return GetStr("Email2Address")
            End Get
            Set(value As String)
                SetValue("Email2Address", value)
            End Set
        End Property

        Public Property WebPage As String
            Get
                Return GetStr("WebPage")
            End Get
            Set(value As String)
                SetValue("WebPage", value)
            End Set
        End Property

        Public Property PrimaryTelephoneNumber As String
            Get
                Return GetStr("PrimaryTelephoneNumber")
            End Get
            Set(value As String)
                SetValue("PrimaryTelephoneNumber", value)
            End Set
        End Property

        Public Property BusinessTelephoneNumber As String
            Get
                Return GetStr("BusinessTelephoneNumber")
            End Get
            Set(value As String)
                SetValue("BusinessTelephoneNumber", value)
            End Set
        End Property

        Public Property Business2TelephoneNumber As String
            Get
                Return GetStr("Business2TelephoneNumber")
            End Get
            Set(value As String)
                SetValue("Business2TelephoneNumber", value)
            End Set
        End Property

        Public Property CompanyMainTelephoneNumber As String
            Get
                Return GetStr("CompanyMainTelephoneNumber")
            End Get
            Set(value As String)
                SetValue("CompanyMainTelephoneNumber", value)
            End Set
        End Property

        Public Property BusinessFaxNumber As String
            Get
                Return GetStr("BusinessFaxNumber")
            End Get
            Set(value As String)
                SetValue("BusinessFaxNumber", value)
            End Set
        End Property

        Public Property HomeTelephoneNumber As String
            Get
                Return GetStr("HomeTelephoneNumber")
            End Get
            Set(value As String)
                SetValue("HomeTelephoneNumber", value)
            End Set
        End Property

        Public Property MobileTelephoneNumber As String
            Get
                Return GetStr("MobileTelephoneNumber")
            End Get
            Set(value As String)
                SetValue("MobileTelephoneNumber", value)
            End Set
        End Property

        Public Property CarTelephoneNumber As String
            Get
                Return GetStr("CarTelephoneNumber")
            End Get
            Set(value As String)
                SetValue("CarTelephoneNumber", value)
            End Set
        End Property

        Public Property RadioTelephoneNumber As String
            Get
                Return GetStr("RadioTelephoneNumber")
            End Get
            Set(value As String)
                SetValue("RadioTelephoneNumber", value)
            End Set
        End Property

        Public Property HomeFaxNumber As String
            Get
                Return GetStr("HomeFaxNumber")
            End Get
            Set(value As String)
                SetValue("HomeFaxNumber", value)
            End Set
        End Property

        Public Property AssistantName As String
            Get
                Return GetStr("AssistantName")
            End Get
            Set(value As String)
                SetValue("AssistantName", value)
            End Set
        End Property

        Public Property AssistantTelephoneNumber As String
            Get
                Return GetStr("AssistantTelephoneNumber")
            End Get
            Set(value As String)
                SetValue("AssistantTelephoneNumber", value)
            End Set
        End Property

        Public Property BusinessAddressStreet As String
            Get
                Return GetStr("BusinessAddressStreet")
            End Get
            Set(value As String)
                SetValue("BusinessAddressStreet", value)
            End Set
        End Property

        Public Property BusinessAddressPostOfficeBox As String
            Get
                Return GetStr("BusinessAddressPostOfficeBox")
            End Get
            Set(value As String)
                SetValue("BusinessAddressPostOfficeBox", value)
            End Set
        End Property

        Public Property BusinessAddressPostalCode As String
            Get
                Return GetStr("BusinessAddressPostalCode")
            End Get
            Set(value As String)
                SetValue("BusinessAddressPostalCode", value)
            End Set
        End Property

        Public Property BusinessAddressCity As String
            Get
                Return GetStr("BusinessAddressCity")
            End Get
            Set(value As String)
                SetValue("BusinessAddressCity", value)
            End Set
        End Property

        Public Property BusinessAddressState As String
            Get
                Return GetStr("BusinessAddressState")
            End Get
            Set(value As String)
                SetValue("BusinessAddressState", value)
            End Set
        End Property

        Public Property BusinessAddressCountry As String
            Get
                Return GetStr("BusinessAddressCountry")
            End Get
            Set(value As String)
                SetValue("BusinessAddressCountry", value)
            End Set
        End Property

        Public Property HomeAddressStreet As String
            Get
                Return GetStr("HomeAddressStreet")
            End Get
            Set(value As String)
                SetValue("HomeAddressStreet", value)
            End Set
        End Property

        Public Property HomeAddressPostOfficeBox As String
            Get
                Return GetStr("HomeAddressPostOfficeBox")
            End Get
            Set(value As String)
                SetValue("HomeAddressPostOfficeBox", value)
            End Set
        End Property

        Public Property HomeAddressPostalCode As String
            Get
                Return GetStr("HomeAddressPostalCode")
            End Get
            Set(value As String)
                SetValue("HomeAddressPostalCode", value)
            End Set
        End Property

        Public Property HomeAddressCity As String
            Get
                Return GetStr("HomeAddressCity")
            End Get
            Set(value As String)
                SetValue("HomeAddressCity", value)
            End Set
        End Property

        Public Property HomeAddressState As String
            Get
                Return GetStr("HomeAddressState")
            End Get
            Set(value As String)
                SetValue("HomeAddressState", value)
            End Set
        End Property

        Public Property HomeAddressCountry As String
            Get
                Return GetStr("HomeAddressCountry")
            End Get
            Set(value As String)
                SetValue("HomeAddressCountry", value)
            End Set
        End Property

        Public Property OtherAddressStreet As String
            Get
                Return GetStr("OtherAddressStreet")
            End Get
            Set(value As String)
                SetValue("OtherAddressStreet", value)
            End Set
        End Property

        Public Property OtherAddressPostOfficeBox As String
            Get
                Return GetStr("OtherAddressPostOfficeBox")
            End Get
            Set(value As String)
                SetValue("OtherAddressPostOfficeBox", value)
            End Set
        End Property

        Public Property OtherAddressPostalCode As String
            Get
                Return GetStr("OtherAddressPostalCode")
            End Get
            Set(value As String)
                SetValue("OtherAddressPostalCode", value)
            End Set
        End Property

        Public Property OtherAddressCity As String
            Get
                Return GetStr("OtherAddressCity")
            End Get
            Set(value As String)
                SetValue("OtherAddressCity", value)
            End Set
        End Property

        Public Property OtherAddressState As String
            Get
                Return GetStr("OtherAddressState")
            End Get
            Set(value As String)
                SetValue("OtherAddressState", value)
            End Set
        End Property

        Public Property OtherAddressCountry As String
            Get
                Return GetStr("OtherAddressCountry")
            End Get
            Set(value As String)
                SetValue("OtherAddressCountry", value)
            End Set
        End Property

        Public Property User1 As String
            Get
                Return GetStr("User1")
            End Get
            Set(value As String)
                SetValue("User1", value)
            End Set
        End Property

        Public Property User2 As String
            Get
                Return GetStr("User2")
            End Get
            Set(value As String)
                SetValue("User2", value)
            End Set
        End Property

        Public Property User3 As String
            Get
                Return GetStr("User3")
            End Get
            Set(value As String)
                SetValue("User3", value)
            End Set
        End Property

        Public Property User4 As String
            Get
                Return GetStr("User4")
            End Get
            Set(value As String)
                SetValue("User4", value)
            End Set
        End Property

        Public Property Birthday As Date
            Get
                Return GetDate("Birthday")
            End Get
            Set(value As Date)
                SetValue("Birthday", value)
            End Set
        End Property

        Public Property Anniversary As Date
            Get
                Return GetDate("Anniversary")
            End Get
            Set(value As Date)
                SetValue("Anniversary", value)
            End Set
        End Property

        Public Property SelectedMailingAddress As OlMailingAddress
            Get
                Return CType(GetInt("SelectedMailingAddress", OlMailingAddress.olNone), OlMailingAddress)
            End Get
            Set(value As OlMailingAddress)
                SetValue("SelectedMailingAddress", value)
            End Set
        End Property

        Public ReadOnly Property FullName As String
            Get
                ' FullName is read-only in this stub and is built only from FirstName, LastName
                ' and Suffix, joined by single spaces with empty parts skipped. For example,
                ' "Ann", "" and "Jr." give "Ann Jr.". In Outlook, FullName can also be set, and it
                ' includes the middle name.
                Return String.Join(" ", {FirstName, LastName, Suffix}.Where(Function(s) s.Length > 0))
            End Get
        End Property

        Public ReadOnly Property CompanyAndFullName As String
            Get
                Return String.Join(vbCrLf, {CompanyName, FullName}.Where(Function(s) s.Length > 0))
            End Get
        End Property

        Public ReadOnly Property FullNameAndCompany As String
            Get
                Return String.Join(vbCrLf, {FullName, CompanyName}.Where(Function(s) s.Length > 0))
            End Get
        End Property

        ''' <summary>True while the contact has the picture attachment ContactPicture.jpg.</summary>
        Public ReadOnly Property HasPicture As Boolean
            Get
                Return AttachmentList.Any(Function(a) a.FileName = PictureName)
            End Get
        End Property

        Public Sub AddPicture(Path As String)
            RemovePicture()
            Attachments.Add(Path, Nothing, Nothing, PictureName).FileName = PictureName
        End Sub

        Public Sub RemovePicture()
            AttachmentList.RemoveAll(Function(a) a.FileName = PictureName)
        End Sub

    End Class

    Public Class AppointmentItem
        Inherits StoreItem

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub

        Public Overrides ReadOnly Property [Class] As Integer
            Get
                Return OlObjectClass.olAppointment
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultMessageClass As String
            Get
                Return "IPM.Appointment"
            End Get
        End Property

        ''' <summary>A new appointment starts at the next half hour and lasts 30 minutes.</summary>
        Friend Overrides Sub InitNew()
            Dim t As Date = Seconds(Now)
            t = t.Date.AddMinutes((Math.Floor(t.TimeOfDay.TotalMinutes / 30) + 1) * 30)
            SetValue("Start", t)
            SetValue("End", t.AddMinutes(30))
        End Sub

        ''' <summary>Setting Start keeps the duration (End moves along).</summary>
        Public Property Start As Date
            Get
                Return GetDate("Start")
            End Get
            Set(value As Date)
                Dim length As TimeSpan = If(GetValue("End") IsNot Nothing AndAlso GetValue("Start") IsNot Nothing, [End] - Start, TimeSpan.Zero)
                SetValue("Start", value)
                SetValue("End", value + length)
            End Set
        End Property

        Public Property [End] As Date
            Get
                Return GetDate("End")
            End Get
            Set(value As Date)
                SetValue("End", value)
            End Set
        End Property

        ''' <summary>Minutes from Start to End; setting it moves End.</summary>
        Public Property Duration As Integer
            Get
                Return CInt(([End] - Start).TotalMinutes)
            End Get
            Set(value As Integer)
                [End] = Start.AddMinutes(value)
            End Set
        End Property

        Public Property AllDayEvent As Boolean
            Get
                Return GetBool("AllDayEvent")
            End Get
            Set(value As Boolean)
                ' Only the flag is stored here. Outlook also moves Start and End to whole-day
                ' boundaries when AllDayEvent is set to True.
                SetValue("AllDayEvent", value)
            End Set
        End Property

        Public Property ReminderSet As Boolean
            Get
                Return GetBool("ReminderSet")
            End Get
            Set(value As Boolean)
                SetValue("ReminderSet", value)
            End Set
        End Property

        Public Property Location As String
            Get
                Return GetStr("Location")
            End Get
            Set(value As String)
                SetValue("Location", value)
            End Set
        End Property

        Public Property RequiredAttendees As String
            Get
                Return GetStr("RequiredAttendees")
            End Get
            Set(value As String)
                SetValue("RequiredAttendees", value)
            End Set
        End Property

        Public Property OptionalAttendees As String
            Get
                Return GetStr("OptionalAttendees")
            End Get
            Set(value As String)
                SetValue("OptionalAttendees", value)
            End Set
        End Property

        Public Property MeetingStatus As OlMeetingStatus
            Get
                Return CType(GetInt("MeetingStatus", OlMeetingStatus.olNonMeeting), OlMeetingStatus)
            End Get
            Set(value As OlMeetingStatus)
                SetValue("MeetingStatus", value)
            End Set
        End Property

        Public Property ReminderMinutesBeforeStart As Integer
            Get
                Return GetInt("ReminderMinutesBeforeStart", 15)
            End Get
            Set(value As Integer)
                SetValue("ReminderMinutesBeforeStart", value)
            End Set
        End Property

    End Class

    Public Class TaskItem
        Inherits StoreItem

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub

        Public Overrides ReadOnly Property [Class] As Integer
            Get
                Return OlObjectClass.olTask
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultMessageClass As String
            Get
                Return "IPM.Task"
            End Get
        End Property

        Public Property StartDate As Date
            Get
                Return GetDate("StartDate")
            End Get
            Set(value As Date)
                SetValue("StartDate", value)
            End Set
        End Property

        Public Property DueDate As Date
            Get
                Return GetDate("DueDate")
            End Get
            Set(value As Date)
                SetValue("DueDate", value)
            End Set
        End Property

        Public Property DateCompleted As Date
            Get
                Return GetDate("DateCompleted")
            End Get
            Set(value As Date)
                SetValue("DateCompleted", value)
            End Set
        End Property

        Public Property ReminderSet As Boolean
            Get
                Return GetBool("ReminderSet")
            End Get
            Set(value As Boolean)
                SetValue("ReminderSet", value)
            End Set
        End Property

        Public Property Status As OlTaskStatus
            Get
                Return CType(GetInt("Status", OlTaskStatus.olTaskNotStarted), OlTaskStatus)
            End Get
            Set(value As OlTaskStatus)
                ' Only the status value is stored here. Outlook also updates Complete,
                ' PercentComplete and DateCompleted when Status is set to olTaskComplete; in this
                ' stub only the Complete setter below does that.
                SetValue("Status", value)
            End Set
        End Property

        Public Property PercentComplete As Integer
            Get
                Return GetInt("PercentComplete", 0)
            End Get
            Set(value As Integer)
                ' Only the number is stored here, and Status stays as it was. Outlook also changes
                ' Status to match, so that 100 marks the task complete.
                SetValue("PercentComplete", value)
            End Set
        End Property

        ''' <summary>Status olTaskComplete; setting it also sets PercentComplete and DateCompleted.</summary>
        Public Property Complete As Boolean
            Get
                Return Status = OlTaskStatus.olTaskComplete
            End Get
            Set(value As Boolean)
                Status = If(value, OlTaskStatus.olTaskComplete, OlTaskStatus.olTaskNotStarted)
                PercentComplete = If(value, 100, 0)
                DateCompleted = If(value, Now.Date, NoDate)
            End Set
        End Property

    End Class

End Namespace
