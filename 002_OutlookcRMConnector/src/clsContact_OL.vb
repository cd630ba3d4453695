' Mirrors one Outlook contact item as private fields: Load fills them from the item, comparing
' setters change them, and Save writes them back. Each setter ignores the literal "**not used**"
' and sets bolDataChanged only when old and new values still differ after that field's trimming,
' case folding or normalizing. Save does nothing while that flag is clear. EntryType is recomputed
' from the filled fields and decides how Outlook's single business phone, fax, email, web page and
' body map to person or company values, in both directions. Reference IDs and a result text are
' kept in named user properties on the item. The expected order is New, an optional Load, property
' sets, Save, then Dispose.
Imports UNI_Logger
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Implements IDisposable because it holds a COM contact item, which Dispose hands to
''' DisposeObject; the sync code should dispose each instance after its Save or DeleteDirect.
''' </summary>
Public Class clsContact_OL
    Implements IDisposable
    ''' <summary>
    ''' Load refuses to run while this is Nothing: it logs an error and returns False. Save uses its
    ''' OL_DefaultFolder as the folder for newly created items, and Dispose drops the reference.
    ''' </summary>
    Private objSyncer As clsSyncContacts = Nothing     'Ref to the syncer

    '---------------------------------------------------------
    '------------- Outlook Contact: Company ------------------
    '---------------------------------------------------------
    Private strCompanyName As String = String.Empty
    ''' <summary>
    ''' Company-side fields. Save always writes the address parts to Outlook's business address, but
    ''' where phone, fax, email, web page and notes go depends on EntryType.
    ''' </summary>
    Private strBusinessAddressStreet As String = String.Empty
    Private strBusinessAddressPostOfficeBox As String = String.Empty
    Private strBusinessAddressPostalCode As String = String.Empty
    Private strBusinessAddressCity As String = String.Empty
    Private strBusinessAddressState As String = String.Empty
    Private strBusinessAddressCountry As String = String.Empty
    ''' <summary>
    ''' For company-only entries this goes to Outlook's BusinessTelephoneNumber. For
    ''' person-with-company entries it goes to Business2TelephoneNumber, and LoadContact reads it
    ''' back from there.
    ''' </summary>
    Private strBusinessPhone_C As String = String.Empty
    ''' <summary>
    ''' Read and written only for company-only entries; in every other case LoadContact clears it
    ''' and its setter ignores new values.
    ''' </summary>
    Private strBusiness2TelephoneNumber As String = String.Empty
    Private strBusinessFax_C As String = String.Empty
    ''' <summary>
    ''' Stored in Email1Address for company-only entries and in Email2Address when a person is
    ''' present, so the same Outlook field can hold either the person's or the company's address.
    ''' </summary>
    Private strEmailAddress_C As String = String.Empty
    Private strWebpage_C As String = String.Empty

    '---------------------------------------------------------
    '------------- Outlook Contact: Person -------------------
    '---------------------------------------------------------
    Private strLastName As String = String.Empty
    ''' <summary>
    ''' Person-side fields. Save writes them only when Has_Person is true and otherwise blanks the
    ''' matching Outlook fields.
    ''' </summary>
    Private strFirstName As String = String.Empty
    Private strNameSuffix As String = String.Empty
    Private strSalutation As String = String.Empty
    Private strTitle As String = String.Empty
    Private strGrade As String = String.Empty
    Private strProfession As String = String.Empty
    Private strJobTitle As String = String.Empty
    Private strDepartment As String = String.Empty
    Private strLanguage As String = String.Empty
    ''' <summary>
    ''' Written to Outlook's BusinessTelephoneNumber whenever a person is present, which moves the
    ''' company number to the second business phone.
    ''' </summary>
    Private strBusinessPhone_P As String = String.Empty
    ''' <summary>
    ''' Round-trips through Outlook's PrimaryTelephoneNumber, separately from the business numbers.
    ''' </summary>
    Private strMainPhone_P As String = String.Empty
    Private strBusinessFax_P As String = String.Empty
    Private strHomeTelephoneNumber As String = String.Empty
    Private strMobileTelephoneNumber As String = String.Empty
    Private strCarTelephoneNumber As String = String.Empty
    Private strRadioTelephoneNumber As String = String.Empty
    Private strHomeFaxNumber As String = String.Empty
    Private strEmailAddress_P As String = String.Empty
    Private strWebpage_P As String = String.Empty
    Private strHomeAddressStreet As String = String.Empty
    Private strHomeAddressPostOfficeBox As String = String.Empty
    Private strHomeAddressPostalCode As String = String.Empty
    Private strHomeAddressCity As String = String.Empty
    Private strHomeAddressState As String = String.Empty
    Private strHomeAddressCountry As String = String.Empty
    Private strOtherAddressStreet As String = String.Empty
    Private strOtherAddressPostOfficeBox As String = String.Empty
    Private strOtherAddressPostalCode As String = String.Empty
    Private strOtherAddressCity As String = String.Empty
    Private strOtherAddressState As String = String.Empty
    Private strOtherAddressCountry As String = String.Empty
    ''' <summary>
    ''' Only one of the two notes fields is filled on load: the item body goes to the person notes
    ''' unless the entry is company-only. On save, SetOLBodyText receives the notes that match the
    ''' entry type.
    ''' </summary>
    Private strNotes_P As String = String.Empty
    Private strNotes_C As String = String.Empty
    Private strAssistant As String = String.Empty
    Private strAssistantPhone As String = String.Empty
    Private strUserField1 As String = String.Empty
    Private strUserField2 As String = String.Empty
    Private strUserField3 As String = String.Empty
    Private strUserField4 As String = String.Empty
    Private strCategories As String = String.Empty
    ''' <summary>
    ''' Has_Person treats exactly this date as "no birthday", and Save writes it to Outlook when
    ''' person data is removed. Any other date counts as data.
    ''' </summary>
    Private datBirthday As Date = #1/1/4501#
    Private datAnniversary As Date = #1/1/4501#

    '---------------------------------------------------------
    '------------- Additional infos --------------------------
    '---------------------------------------------------------
    Private bolDataChanged As Boolean = False
    ''' <summary>
    ''' Raised only by the company-side setters and never cleared in this class, so once set it
    ''' stays true for the lifetime of the object.
    ''' </summary>
    Private bolCompanyDataChanged As Boolean = False
    ''' <summary>
    ''' Set by LoadContact when the item carries a "cRM" user property, regardless of that
    ''' property's value.
    ''' </summary>
    Private bolIsProcessed As Boolean = False
    ''' <summary>
    ''' Set by LoadContact to whether the "cRMSID" user property holds a non-blank value.
    ''' </summary>
    Private bolIsDumped As Boolean = False

    ''' <summary>
    ''' Recorded only after Load has found the item; Folder_ID returns it only while an item is
    ''' attached.
    ''' </summary>
    Private strSyncFolderID As String = String.Empty
    ''' <summary>
    ''' Taken from the item on load, and refreshed after each successful Outlook save so that newly
    ''' created items get their ID.
    ''' </summary>
    Private strEntryID As String = String.Empty
    ''' <summary>
    ''' Decides whether Save writes the "cRMSID" and "cRM" properties and the cRM category. Save
    ''' copies it from the company SID for company-only entries and from the person SID otherwise.
    ''' </summary>
    Private strSID_Main As String = String.Empty
    Private strSID_Person As String = String.Empty
    Private strSID_Company As String = String.Empty
    ''' <summary>
    ''' Picture held as base64 text of the attachment bytes; an empty string means no picture, and
    ''' SetPicture removes the picture from the item in that case.
    ''' </summary>
    Private strPicture As String = String.Empty
    ''' <summary>
    ''' Save overwrites this with a culture string before writing it to the item, so the initial
    ''' text and whatever SyncResult assigned never reach Outlook directly.
    ''' </summary>
    Private strSyncResult As String = "no action"
    ''' <summary>
    ''' The result text last read from or written to the "cRM" property. The SyncResult getter
    ''' returns this field, not strSyncResult.
    ''' </summary>
    Private strLastSyncResult As String = String.Empty
    Private datLastEdit As Date = #1/1/4501#

    '---------------------------------------------------------
    '------------- Attached objects --------------------------
    '---------------------------------------------------------
    Private objContact As Outlook.ContactItem = Nothing

    '---------------------------------------------------------
    '------------- Read-only properties ----------------------
    '---------------------------------------------------------
    Friend ReadOnly Property Has_Person() As Boolean
        Get
            ' Trims and joins the checked person fields, so any non-whitespace character makes the
            ' result true. The salutation, name suffix, main, car and radio phones, home state,
            ' other address, assistant, user fields and anniversary are not in the check. A
            ' contact that has only those filled therefore counts as having no person. A mobile
            ' number of "  " also counts as empty.
            Dim Check As String = strLastName.Trim & strFirstName.Trim & strTitle.Trim & strGrade.Trim & strProfession.Trim & strJobTitle.Trim & strDepartment.Trim & strLanguage.Trim & strBusinessPhone_P.Trim & strBusinessFax_P.Trim & strHomeTelephoneNumber.Trim & strMobileTelephoneNumber.Trim & strHomeFaxNumber.Trim & strEmailAddress_P.Trim & strWebpage_P.Trim & strHomeAddressStreet.Trim & strHomeAddressPostOfficeBox.Trim & strHomeAddressPostalCode.Trim & strHomeAddressCity.Trim & strHomeAddressCountry.Trim & strNotes_P.Trim

            ' The birthday is a date, not text, so a set birthday adds a placeholder character to
            ' make the length test succeed.
            If datBirthday <> #1/1/4501# Then
                Check = Check + "x"
            End If

            Return Check.Length > 0
        End Get
    End Property
    Friend ReadOnly Property Has_Company() As Boolean
        Get
            ' Same test for company data. The business state and the company SID are not included,
            ' so neither one alone makes an entry count as a company.
            Dim Check As String = strCompanyName.Trim & strBusinessAddressStreet.Trim & strBusinessAddressPostOfficeBox.Trim & strBusinessAddressPostalCode.Trim & strBusinessAddressCity.Trim & strBusinessAddressCountry.Trim & strBusinessPhone_C.Trim & strBusiness2TelephoneNumber.Trim & strBusinessFax_C.Trim & strEmailAddress_C.Trim & strWebpage_C.Trim & strNotes_C.Trim
            Return Check.Length > 0
        End Get
    End Property
    Friend ReadOnly Property Has_cRMCategory() As Boolean
        Get
            If objContact IsNot Nothing Then
                ' Reads the categories live from the Outlook item rather than from strCategories.
                ' Inside Save it therefore sees the value just assigned to the item.
                Return modConnector.HascRMCategory(IsNullOrNothing(objContact.Categories, "").ToString)
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Exposes bolDataChanged, the same flag that decides whether Save touches Outlook at all.
    ''' </summary>
    Friend ReadOnly Property HasChanges() As Boolean
        Get
            Return bolDataChanged
        End Get
    End Property
    Friend ReadOnly Property HasCompanyChanges() As Boolean
        Get
            Return bolCompanyDataChanged
        End Get
    End Property
    Friend ReadOnly Property IsProcessed() As Boolean
        Get
            Return bolIsProcessed
        End Get
    End Property
    Friend ReadOnly Property IsDumped() As Boolean
        Get
            Return bolIsDumped
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the last persisted result, while the setter stores into strSyncResult.
    ''' The change flag is raised when the new text differs from the persisted one after trimming
    ''' and lowercasing. For example, persisted "OK" and new "ok " raise nothing, but "Error" raises
    ''' bolDataChanged and forces a Save.
    ''' </summary>
    Friend Property SyncResult() As String
        Get
            Return strLastSyncResult
        End Get
        Set(ByVal value As String)
            strSyncResult = value
            If strLastSyncResult.Trim.ToLower <> value.Trim.ToLower Then bolDataChanged = True
        End Set
    End Property
    Friend ReadOnly Property DisplayName() As String
        Get
            If objContact IsNot Nothing Then
                ' Taken from Outlook's combined company-and-name field, or empty when no item is
                ' attached.
                Return CStr(IsNullOrNothing(objContact.CompanyAndFullName, ""))
            Else
                Return ""
            End If
        End Get
    End Property
    Friend ReadOnly Property Folder_ID() As String
        Get
            If objContact IsNot Nothing Then
                Return strSyncFolderID
            Else
                Return ""
            End If
        End Get
    End Property
    Friend ReadOnly Property Folder_Name() As String
        Get
            If objContact IsNot Nothing Then
                ' Name of the item's parent folder, with the literal fallback text when Outlook
                ' returns Nothing.
                Return IsNullOrNothing(objContact.Parent.Name, "(unbenannt)").ToString
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Recomputed on every read from the current field values, so assigning fields changes it
    ''' mid-run. For example, on an empty object, setting CompanyName makes it CompanyOnly, so a
    ''' following BusinessFax_C assignment is accepted. A later LastName assignment turns it into
    ''' PersonWithCompany, and Save then ignores that fax.
    ''' </summary>
    Friend ReadOnly Property EntryType() As modConnector.ContactEntryType
        Get
            If Has_Person() = True Then
                If Has_Company() = True Then
                    Return modConnector.ContactEntryType.PersonWithCompany
                Else
                    Return modConnector.ContactEntryType.PersonOnly
                End If
            Else
                If Has_Company() = True Then
                    Return modConnector.ContactEntryType.CompanyOnly
                Else
                    Return modConnector.ContactEntryType.None
                End If
            End If
        End Get
    End Property
    Friend ReadOnly Property EntryID() As String
        Get
            Return strEntryID
        End Get
    End Property
    Friend ReadOnly Property SID_Main() As String
        Get
            Return strSID_Main
        End Get
    End Property
    Friend ReadOnly Property LastModified() As Date
        Get
            Return datLastEdit
        End Get
    End Property

    '---------------------------------------------------------
    '------------- Read-write properties ---------------------
    '---------------------------------------------------------
    Friend Property SID_Company() As String
        Get
            ' Returned trimmed; the setter also stores the trimmed value.
            Return strSID_Company.Trim
        End Get
        Set(ByVal value As String)
            ' A value exactly equal to the marker is ignored, leaving the field and both flags
            ' unchanged. The comparison is exact, so " **not used**" with a leading space would be
            ' stored.
            If Not value = "**not used**" Then
                ' Compares case-insensitively, so "abc" replacing "ABC" is no change. A real
                ' change flags both the general and the company change state.
                If Not strSID_Company.Trim.ToLower = value.Trim.ToLower Then
                    strSID_Company = value.Trim
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property CompanyName() As String
        Get
            Return strCompanyName
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Exact, case-sensitive comparison: "abc" replacing "ABC" counts as a change and
                ' forces a Save.
                If Not strCompanyName = value Then
                    strCompanyName = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property BusinessAddressStreet() As String
        Get
            Return strBusinessAddressStreet
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strBusinessAddressStreet = value Then
                    strBusinessAddressStreet = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property BusinessAddressPostOfficeBox() As String
        Get
            Return strBusinessAddressPostOfficeBox
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strBusinessAddressPostOfficeBox = value Then
                    strBusinessAddressPostOfficeBox = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property BusinessAddressPostalCode() As String
        Get
            Return strBusinessAddressPostalCode
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strBusinessAddressPostalCode = value Then
                    strBusinessAddressPostalCode = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property BusinessAddressCity() As String
        Get
            Return strBusinessAddressCity
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strBusinessAddressCity = value Then
                    strBusinessAddressCity = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property BusinessAddressState() As String
        Get
            Return strBusinessAddressState
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strBusinessAddressState = value Then
                    strBusinessAddressState = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property BusinessAddressCountry() As String
        Get
            Return strBusinessAddressCountry
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strBusinessAddressCountry = value Then
                    strBusinessAddressCountry = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property BusinessPhone_C() As String
        Get
            Return strBusinessPhone_C
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Both sides go through Normalize_PhoneNumber. When the normalized forms match,
                ' the old raw text is kept and nothing is flagged; otherwise the new raw text is
                ' stored as given.
                If Not Normalize_PhoneNumber(strBusinessPhone_C) = Normalize_PhoneNumber(value) Then
                    strBusinessPhone_C = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property Business2TelephoneNumber() As String
        Get
            Return strBusiness2TelephoneNumber
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Accepted only while the entry is company-only; in any other state the value is
                ' dropped without a flag. This matches Save, which writes this field only for
                ' company-only entries.
                If EntryType = modConnector.ContactEntryType.CompanyOnly Then
                    If Not Normalize_PhoneNumber(strBusiness2TelephoneNumber) = Normalize_PhoneNumber(value) Then
                        strBusiness2TelephoneNumber = value
                        bolDataChanged = True
                        bolCompanyDataChanged = True
                    End If
                End If
            End If
        End Set
    End Property
    Friend Property BusinessFax_C() As String
        Get
            Return strBusinessFax_C
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Dropped outside company-only entries, because for other entries Outlook's
                ' business fax holds the person's fax.
                If EntryType = modConnector.ContactEntryType.CompanyOnly Then
                    If Not Normalize_PhoneNumber(strBusinessFax_C) = Normalize_PhoneNumber(value) Then
                        strBusinessFax_C = value
                        bolDataChanged = True
                        bolCompanyDataChanged = True
                    End If
                End If
            End If
        End Set
    End Property
    Friend Property EmailAddress_C() As String
        Get
            Return strEmailAddress_C
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Case and surrounding spaces are ignored in the comparison, but the untrimmed new
                ' value is what gets stored.
                If Not strEmailAddress_C.Trim.ToLower = value.Trim.ToLower Then
                    strEmailAddress_C = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property Webpage_C() As String
        Get
            Return strWebpage_C
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Company-only, like the other shared fields, and compared through Normalize_URL
                ' so that variants it maps to the same form don't count as changes.
                If EntryType = modConnector.ContactEntryType.CompanyOnly Then
                    If Not Normalize_URL(strWebpage_C) = Normalize_URL(value) Then
                        strWebpage_C = value
                        bolDataChanged = True
                        bolCompanyDataChanged = True
                    End If
                End If
            End If
        End Set
    End Property
    Friend Property Notes_C() As String
        Get
            ' Getter and setter both trim, so the stored notes never keep leading or trailing
            ' whitespace from this path.
            Return strNotes_C.Trim
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Ignored unless the entry is company-only; otherwise the item body carries the
                ' person notes instead.
                If EntryType = modConnector.ContactEntryType.CompanyOnly Then
                    If Not strNotes_C.Trim = value.Trim Then
                        strNotes_C = value.Trim
                        bolDataChanged = True
                        bolCompanyDataChanged = True
                    End If
                End If
            End If
        End Set
    End Property
    Friend Property SID_Person() As String
        Get
            Return strSID_Person.Trim
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Unlike SID_Company, this comparison is case-sensitive after trimming. It marks
                ' only the general change flag.
                If Not strSID_Person.Trim = value.Trim Then
                    strSID_Person = value.Trim
                    bolDataChanged = True
                End If
            End If
        End Set
    End Property
    Friend Property LastName() As String
        Get
            Return strLastName
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Exact comparison; the flag is raised before the store, but both happen together,
                ' so the order has no effect.
                If Not strLastName = value Then
                    bolDataChanged = True
                    strLastName = value
                End If
            End If
        End Set
    End Property
    Friend Property FirstName() As String
        Get
            Return strFirstName
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strFirstName = value Then
                    bolDataChanged = True
                    strFirstName = value
                End If
            End If
        End Set
    End Property
    Friend Property NameSuffix() As String
        Get
            Return strNameSuffix
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strNameSuffix = value Then
                    bolDataChanged = True
                    strNameSuffix = value
                End If
            End If
        End Set
    End Property
    Friend Property Salutation() As String
        Get
            Return strSalutation
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strSalutation = value Then
                    bolDataChanged = True
                    strSalutation = value
                End If
            End If
        End Set
    End Property
    Friend Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strTitle = value Then
                    bolDataChanged = True
                    strTitle = value
                End If
            End If
        End Set
    End Property
    Friend Property Grade() As String
        Get
            Return strGrade
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strGrade = value Then
                    bolDataChanged = True
                    strGrade = value
                End If
            End If
        End Set
    End Property
    Friend Property Profession() As String
        Get
            Return strProfession
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strProfession = value Then
                    bolDataChanged = True
                    strProfession = value
                End If
            End If
        End Set
    End Property
    Friend Property JobTitle() As String
        Get
            Return strJobTitle
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strJobTitle = value Then
                    bolDataChanged = True
                    strJobTitle = value
                End If
            End If
        End Set
    End Property
    Friend Property Department() As String
        Get
            Return strDepartment
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strDepartment = value Then
                    bolDataChanged = True
                    strDepartment = value
                End If
            End If
        End Set
    End Property
    Friend Property Language() As String
        Get
            Return strLanguage
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Compared after trimming, but the untrimmed value is stored.
                If Not strLanguage.Trim = value.Trim Then
                    bolDataChanged = True
                    strLanguage = value
                End If
            End If
        End Set
    End Property
    Friend Property BusinessPhone_P() As String
        Get
            Return strBusinessPhone_P
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' The person business phone becomes Outlook's primary business number whenever a
                ' person is present, so a change here always touches the item on Save.
                If Not Normalize_PhoneNumber(strBusinessPhone_P) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strBusinessPhone_P = value
                End If
            End If
        End Set
    End Property
    Friend Property MainPhone_P() As String
        Get
            Return strMainPhone_P
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not Normalize_PhoneNumber(strMainPhone_P) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strMainPhone_P = value
                End If
            End If
        End Set
    End Property
    Friend Property BusinessFax_P() As String
        Get
            Return strBusinessFax_P
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not Normalize_PhoneNumber(strBusinessFax_P) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strBusinessFax_P = value
                End If
            End If
        End Set
    End Property
    Friend Property HomeTelephoneNumber() As String
        Get
            Return strHomeTelephoneNumber
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not Normalize_PhoneNumber(strHomeTelephoneNumber) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strHomeTelephoneNumber = value
                End If
            End If
        End Set
    End Property
    Friend Property MobileTelephoneNumber() As String
        Get
            Return strMobileTelephoneNumber
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not Normalize_PhoneNumber(strMobileTelephoneNumber) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strMobileTelephoneNumber = value
                End If
            End If
        End Set
    End Property
    Friend Property CarTelephoneNumber() As String
        Get
            Return strCarTelephoneNumber
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not Normalize_PhoneNumber(strCarTelephoneNumber) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strCarTelephoneNumber = value
                End If
            End If
        End Set
    End Property
    Friend Property RadioTelephoneNumber() As String
        Get
            Return strRadioTelephoneNumber
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not Normalize_PhoneNumber(strRadioTelephoneNumber) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strRadioTelephoneNumber = value
                End If
            End If
        End Set
    End Property
    Friend Property HomeFaxNumber() As String
        Get
            Return strHomeFaxNumber
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not Normalize_PhoneNumber(strHomeFaxNumber) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strHomeFaxNumber = value
                End If
            End If
        End Set
    End Property
    Friend Property EmailAddress_P() As String
        Get
            Return strEmailAddress_P
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Rejected while the entry is company-only. An object holding only company fields
                ' therefore ignores a person email until some person field has been set first.
                If Not EntryType = modConnector.ContactEntryType.CompanyOnly Then
                    If Not strEmailAddress_P.Trim.ToLower = value.Trim.ToLower Then
                        bolDataChanged = True
                        strEmailAddress_P = value
                    End If
                End If
            End If
        End Set
    End Property
    Friend Property Webpage_P() As String
        Get
            Return strWebpage_P
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not Normalize_URL(strWebpage_P) = Normalize_URL(value) Then
                    bolDataChanged = True
                    strWebpage_P = value
                End If
            End If
        End Set
    End Property
    Friend Property HomeAddressStreet() As String
        Get
            Return strHomeAddressStreet
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' The address parts ignore surrounding whitespace when comparing and store the
                ' value as given.
                If Not strHomeAddressStreet.Trim = value.Trim Then
                    bolDataChanged = True
                    strHomeAddressStreet = value
                End If
            End If
        End Set
    End Property
    Friend Property HomeAddressPostOfficeBox() As String
        Get
            Return strHomeAddressPostOfficeBox
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strHomeAddressPostOfficeBox.Trim = value.Trim Then
                    bolDataChanged = True
                    strHomeAddressPostOfficeBox = value
                End If
            End If
        End Set
    End Property
    Friend Property HomeAddressPostalCode() As String
        Get
            Return strHomeAddressPostalCode
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strHomeAddressPostalCode.Trim = value.Trim Then
                    bolDataChanged = True
                    strHomeAddressPostalCode = value
                End If
            End If
        End Set
    End Property
    Friend Property HomeAddressCity() As String
        Get
            Return strHomeAddressCity
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strHomeAddressCity.Trim = value.Trim Then
                    bolDataChanged = True
                    strHomeAddressCity = value
                End If
            End If
        End Set
    End Property
    Friend Property HomeAddressState() As String
        Get
            Return strHomeAddressState
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strHomeAddressState.Trim = value.Trim Then
                    bolDataChanged = True
                    strHomeAddressState = value
                End If
            End If
        End Set
    End Property
    Friend Property HomeAddressCountry() As String
        Get
            Return strHomeAddressCountry
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strHomeAddressCountry.Trim = value.Trim Then
                    bolDataChanged = True
                    strHomeAddressCountry = value
                End If
            End If
        End Set
    End Property
    Friend Property OtherAddressStreet() As String
        Get
            Return strOtherAddressStreet
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strOtherAddressStreet.Trim = value.Trim Then
                    bolDataChanged = True
                    strOtherAddressStreet = value
                End If
            End If
        End Set
    End Property
    Friend Property OtherAddressPostOfficeBox() As String
        Get
            Return strOtherAddressPostOfficeBox
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strOtherAddressPostOfficeBox.Trim = value.Trim Then
                    bolDataChanged = True
                    strOtherAddressPostOfficeBox = value
                End If
            End If
        End Set
    End Property
    Friend Property OtherAddressPostalCode() As String
        Get
            Return strOtherAddressPostalCode
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strOtherAddressPostalCode.Trim = value.Trim Then
                    bolDataChanged = True
                    strOtherAddressPostalCode = value
                End If
            End If
        End Set
    End Property
    Friend Property OtherAddressCity() As String
        Get
            Return strOtherAddressCity
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strOtherAddressCity.Trim = value.Trim Then
                    bolDataChanged = True
                    strOtherAddressCity = value
                End If
            End If
        End Set
    End Property
    Friend Property OtherAddressState() As String
        Get
            Return strOtherAddressState
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strOtherAddressState.Trim = value.Trim Then
                    bolDataChanged = True
                    strOtherAddressState = value
                End If
            End If
        End Set
    End Property
    Friend Property OtherAddressCountry() As String
        Get
            Return strOtherAddressCountry
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strOtherAddressCountry.Trim = value.Trim Then
                    bolDataChanged = True
                    strOtherAddressCountry = value
                End If
            End If
        End Set
    End Property
    Friend Property Birthday() As Date
        Get
            ' Only the date part is returned; any time of day stored from Outlook is hidden from
            ' callers.
            Return datBirthday.Date
        End Get
        Set(ByVal value As Date)
            ' A value whose date equals #1/1/4601# is ignored and leaves the stored birthday as it
            ' is. Other values are compared and stored as dates only, so a time of day never
            ' counts as a change.
            If value.Date <> #1/1/4601# Then
                If Not datBirthday.Date = value.Date Then
                    bolDataChanged = True
                    datBirthday = value.Date
                End If
            End If
        End Set
    End Property
    Friend Property Anniversary() As Date
        Get
            Return datAnniversary.Date
        End Get
        Set(ByVal value As Date)
            ' Same rule as Birthday: the #1/1/4601# date is skipped, and only the date part is
            ' stored.
            If value.Date <> #1/1/4601# Then
                If Not datAnniversary.Date = value.Date Then
                    bolDataChanged = True
                    datAnniversary = value.Date
                End If
            End If
        End Set
    End Property
    Friend Property Notes_P() As String
        Get
            Return strNotes_P.Trim
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Trimmed on both sides of the comparison, and stored trimmed.
                If Not strNotes_P.Trim = value.Trim Then
                    bolDataChanged = True
                    strNotes_P = value.Trim
                End If
            End If
        End Set
    End Property
    Friend Property Assistant() As String
        Get
            Return strAssistant
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strAssistant.Trim = value.Trim Then
                    bolDataChanged = True
                    strAssistant = value
                End If
            End If
        End Set
    End Property
    Friend Property AssistantPhone() As String
        Get
            Return strAssistantPhone
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Normalized like the other phone numbers, so only a difference that survives
                ' Normalize_PhoneNumber flags a change.
                If Not Normalize_PhoneNumber(strAssistantPhone) = Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strAssistantPhone = value
                End If
            End If
        End Set
    End Property
    Friend Property UserField1() As String
        Get
            Return strUserField1
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strUserField1.Trim = value.Trim Then
                    bolDataChanged = True
                    strUserField1 = value
                End If
            End If
        End Set
    End Property
    Friend Property UserField2() As String
        Get
            Return strUserField2
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strUserField2.Trim = value.Trim Then
                    bolDataChanged = True
                    strUserField2 = value
                End If
            End If
        End Set
    End Property
    Friend Property UserField3() As String
        Get
            Return strUserField3
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strUserField3.Trim = value.Trim Then
                    bolDataChanged = True
                    strUserField3 = value
                End If
            End If
        End Set
    End Property
    Friend Property UserField4() As String
        Get
            Return strUserField4
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                If Not strUserField4.Trim = value.Trim Then
                    bolDataChanged = True
                    strUserField4 = value
                End If
            End If
        End Set
    End Property
    Friend Property Picture() As String
        Get
            Return strPicture
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Compares the full base64 text exactly; any difference in the encoded bytes
                ' counts as a new picture.
                If Not strPicture = value Then
                    bolDataChanged = True
                    strPicture = value
                End If
            End If
        End Set
    End Property
    Friend Property Categories() As String
        Get
            Return strCategories
        End Get
        Set(ByVal value As String)
            If Not value = "**not used**" Then
                ' Case-insensitive comparison, so only a real change in the category text flags
                ' the object. Save writes strCategories back to the item.
                If Not strCategories.Trim.ToLower = value.Trim.ToLower Then
                    bolDataChanged = True
                    strCategories = value
                End If
            End If
        End Set
    End Property

    'INIT
    Friend Sub New(ByRef Syncer As clsSyncContacts)
        ' Only keeps the reference; nothing is loaded here. Without a later Load, Save creates a
        ' new item in the syncer's default folder.
        objSyncer = Syncer
    End Sub

    'DISPOSE
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The disposed marker is set even when disposing is False, so a second call does nothing
        ' either way.
        If Not Me.disposedValue Then
            If disposing Then
                '---------------------------------------------------------
                '------------- Clean object variables --------------------
                '---------------------------------------------------------
                'Dispose managed objects
                If objSyncer IsNot Nothing Then objSyncer = Nothing
                ' The Outlook item is handed to DisposeObject. The syncer is only dereferenced,
                ' because it is shared with other objects.
                If objContact IsNot Nothing Then DisposeObject(objContact)
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.
#End Region


    ''' <summary>
    ''' Looks up the item with GetFolderItem using the "Contact" type and the distribution flag,
    ''' then fills the fields through LoadContact. It returns True only when the item was found and
    ''' LoadContact succeeded; any exception from the lookup, cast or load is logged and gives
    ''' False.
    ''' </summary>
    Friend Function Load(ByVal ID As String, ByVal FolderID As String, ByVal AllowDistribution As Boolean) As Boolean
        Dim Result As Boolean = False

        Try
            If objSyncer IsNot Nothing Then
                ' CType to ContactItem requires that the returned folder item really is a contact
                ' item.
                objContact = CType(GetFolderItem(ID, FolderID, "Contact", AllowDistribution), Outlook.ContactItem)


                If objContact IsNot Nothing Then
                    ' The folder ID is stored only for a found item, so Folder_ID stays empty
                    ' after a failed Load.
                    strSyncFolderID = FolderID
                    Result = LoadContact()
                Else
                    ' objContact stays Nothing here, so a later Save on this object creates a new
                    ' item in the default folder instead of updating one.
                    objLogger.Write("Failed to load Outlook contact object: contact doesn't yet exists in OL or ID doesn't point to a contact object", Log.UNILOG_MSGLEVEL.UNILOG_WARNING, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If

            Else
                objLogger.Write("Syncer object is Nothing", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As Exception
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try


        Return Result
    End Function
    ''' <summary>
    ''' Writes the fields to the Outlook item, creating it if needed, or deletes the item when no
    ''' person or company data is left. It returns True when there was nothing to do or when the
    ''' Outlook save or delete succeeded without user-property errors.
    ''' </summary>
    Friend Function Save() As Boolean
        Dim Result As Boolean = False

        ' Set when a user property can't be read or written. It makes the result False even though
        ' the item itself may still be saved.
        Dim bolSIDError As Boolean = False

        ' Nothing is written unless a setter has flagged a change; without one, Save returns True
        ' and touches no Outlook object.
        If bolDataChanged = True Then
            ' Entries with neither person nor company data take the delete branch further down
            ' instead of being written.
            If Has_Person = True OrElse Has_Company = True Then
                If objContact Is Nothing Then
                    If objSyncer.OL_DefaultFolder IsNot Nothing Then
                        ' A new contact item is created only when Load did not attach one. If the
                        ' default folder is missing, objContact stays Nothing and Save ends in the
                        ' "object is Nothing" error below.
                        objContact = CType(objSyncer.OL_DefaultFolder.Items.Add(Outlook.OlItemType.olContactItem), Outlook.ContactItem)
                    Else
                        objLogger.Write("Failed to create Outlook contact item (default folder not found)", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                End If

                ' Categories are assigned first, so the Has_cRMCategory check later in this block
                ' reads this value from the item.
                If objContact IsNot Nothing Then
                    With objContact
                        'Set categories
                        .Categories = strCategories

                        'Assign company values first for company-only and person-with-company contacts
                        If EntryType = modConnector.ContactEntryType.CompanyOnly Then
                            ' For company-only entries, Outlook's primary business phone, fax,
                            ' email and web page carry the company values.
                            .BusinessTelephoneNumber = strBusinessPhone_C
                            .Business2TelephoneNumber = strBusiness2TelephoneNumber
                            .BusinessFaxNumber = strBusinessFax_C
                            .Email1Address = strEmailAddress_C
                            .WebPage = strWebpage_C

                            ' The company notes and SID go to SetOLBodyText with the company view
                            ' settings, and the company SID becomes the main SID that controls the
                            ' later user properties.
                            SetOLBodyText(objContact, strNotes_C, objConnector.Settings.cRM_CompanyView, objConnector.Settings.FIRM_SID, strSID_Company)
                            strSID_Main = strSID_Company
                        Else
                            ' When a person is present, the primary business fields carry the
                            ' person's values, and the company phone and email move to the
                            ' secondary fields. They are cleared when no company data exists.
                            If Has_Person Then
                                .BusinessTelephoneNumber = strBusinessPhone_P
                                .BusinessFaxNumber = strBusinessFax_P
                                .Email1Address = strEmailAddress_P

                                If Has_Company Then
                                    .Business2TelephoneNumber = strBusinessPhone_C
                                    .Email2Address = strEmailAddress_C
                                Else
                                    .Business2TelephoneNumber = ""
                                    .Email2Address = ""
                                End If

                                .WebPage = strWebpage_P

                                ' The person notes and SID go to SetOLBodyText with the person
                                ' view settings, and the person SID becomes the main SID.
                                SetOLBodyText(objContact, strNotes_P, objConnector.Settings.cRM_PersonView, objConnector.Settings.PERS_SID, strSID_Person)
                                strSID_Main = strSID_Person
                            Else
                                strSID_Main = "" 'NOT SURE WHETHER TO REMOVE THIS ALSO WHEN EMPTY, BUT BETTER WE DON'T!!
                            End If

                        End If

                        ' Copies whatever was just assigned as the business phone, so this must
                        ' stay after the mapping above. For company-only entries it is the company
                        ' phone; otherwise it is the person's business phone.
                        .CompanyMainTelephoneNumber = .BusinessTelephoneNumber

                        If Has_Person Then
                            '---------------------------------------------------------
                            '------------- Person infos ------------------------------
                            '---------------------------------------------------------

                            'Assign person values
                            .LastName = strLastName
                            .FirstName = strFirstName

                            ' In title mode, the salutation is written to Outlook's Title, and
                            ' title plus grade to Suffix. Otherwise the suffix goes to Suffix, and
                            ' salutation, title and grade are joined into Title with single spaces
                            ' and trimmed. For example, "", "Prof." and "Dr." give "Prof. Dr.".
                            ' LoadContact splits these fields back apart in the same two modes.
                            If objConnector.Settings.PERS_Namenszusatz.ToLower = "titel" OrElse objConnector.Settings.PERS_Namenszusatz.ToLower = "title" Then
                                .Title = strSalutation
                                .Suffix = (strTitle & " " & strGrade).Trim
                            Else
                                .Suffix = strNameSuffix
                                .Title = ((strSalutation & " " & strTitle).Trim & " " & strGrade).Trim
                            End If

                            .Profession = strProfession
                            .JobTitle = strJobTitle
                            .Department = strDepartment
                            .Language = strLanguage

                            .PrimaryTelephoneNumber = strMainPhone_P
                            .HomeTelephoneNumber = strHomeTelephoneNumber
                            .MobileTelephoneNumber = strMobileTelephoneNumber
                            .CarTelephoneNumber = strCarTelephoneNumber
                            .RadioTelephoneNumber = strRadioTelephoneNumber
                            .HomeFaxNumber = strHomeFaxNumber
                            .HomeAddressStreet = strHomeAddressStreet
                            .HomeAddressPostOfficeBox = strHomeAddressPostOfficeBox
                            .HomeAddressPostalCode = strHomeAddressPostalCode
                            .HomeAddressCity = strHomeAddressCity
                            .HomeAddressState = strHomeAddressState
                            .HomeAddressCountry = strHomeAddressCountry
                            .OtherAddressStreet = strOtherAddressStreet
                            .OtherAddressPostOfficeBox = strOtherAddressPostOfficeBox
                            .OtherAddressPostalCode = strOtherAddressPostalCode
                            .OtherAddressCity = strOtherAddressCity
                            .OtherAddressState = strOtherAddressState
                            .OtherAddressCountry = strOtherAddressCountry
                            .AssistantName = strAssistant
                            .AssistantTelephoneNumber = strAssistantPhone
                            .User1 = strUserField1
                            .User2 = strUserField2
                            .User3 = strUserField3
                            .User4 = strUserField4
                            ' Written even when it holds the #1/1/4501# value that Has_Person
                            ' reads as unset.
                            .Birthday = datBirthday
                            .Anniversary = datAnniversary
                            ' An empty picture string removes the picture from the item. Invalid
                            ' base64 makes SetPicture throw, and Save has no handler for it, so
                            ' the exception reaches Save's caller.
                            SetPicture(strPicture)
                        Else
                            '---------------------------------------------------------
                            '------------- Remove person infos -----------------------
                            '---------------------------------------------------------

                            'Delete person values
                            .LastName = ""
                            ' Blanks the person fields on the item when no person data remains.
                            ' PrimaryTelephoneNumber and the picture are left as they are.
                            .FirstName = ""
                            .Suffix = ""
                            .Title = ""
                            .Profession = ""
                            .JobTitle = ""
                            .Department = ""
                            .Language = ""

                            .HomeTelephoneNumber = ""
                            .MobileTelephoneNumber = ""
                            .CarTelephoneNumber = ""
                            .RadioTelephoneNumber = ""
                            .HomeFaxNumber = ""
                            .HomeAddressStreet = ""
                            .HomeAddressPostOfficeBox = ""
                            .HomeAddressPostalCode = ""
                            .HomeAddressCity = ""
                            .HomeAddressState = ""
                            .HomeAddressCountry = ""
                            .OtherAddressStreet = ""
                            .OtherAddressPostOfficeBox = ""
                            .OtherAddressPostalCode = ""
                            .OtherAddressCity = ""
                            .OtherAddressState = ""
                            .OtherAddressCountry = ""
                            .AssistantName = ""
                            .AssistantTelephoneNumber = ""
                            .User1 = ""
                            .User2 = ""
                            .User3 = ""
                            .User4 = ""
                            .Birthday = #1/1/4501#
                            .Anniversary = #1/1/4501#

                            ' Clearing the person SID makes the "cRMSIDP" block below delete that
                            ' property.
                            strSID_Person = ""
                        End If

                        'Assign company values
                        If Has_Company Then
                            ' Only the address parts and name are written here; the company
                            ' phones, email and web page were mapped earlier according to the
                            ' entry type.
                            .CompanyName = strCompanyName
                            .BusinessAddressStreet = strBusinessAddressStreet
                            .BusinessAddressPostOfficeBox = strBusinessAddressPostOfficeBox
                            .BusinessAddressPostalCode = strBusinessAddressPostalCode
                            .BusinessAddressCity = strBusinessAddressCity
                            .BusinessAddressState = strBusinessAddressState
                            .BusinessAddressCountry = strBusinessAddressCountry
                        Else
                            '---------------------------------------------------------
                            '------------- Remove company infos ----------------------
                            '---------------------------------------------------------

                            'Delete company values
                            .CompanyName = ""
                            .BusinessAddressStreet = ""
                            .BusinessAddressPostOfficeBox = ""
                            .BusinessAddressPostalCode = ""
                            .BusinessAddressCity = ""
                            .BusinessAddressState = ""
                            .BusinessAddressCountry = ""

                            ' Clearing the company SID makes the "cRMSIDA" block below delete that
                            ' property.
                            strSID_Company = ""
                        End If

                        'Choose main address for company and person-with-company contacts
                        If .SelectedMailingAddress = Outlook.OlMailingAddress.olNone Then
                            Select Case EntryType
                                Case modConnector.ContactEntryType.PersonOnly
                                    .SelectedMailingAddress = Outlook.OlMailingAddress.olHome
                                Case modConnector.ContactEntryType.CompanyOnly, modConnector.ContactEntryType.PersonWithCompany
                                    .SelectedMailingAddress = Outlook.OlMailingAddress.olBusiness
                            End Select
                        End If

                        '-----------------------------------------------------
                        '----------------- Assign userfields -------------------
                        '-----------------------------------------------------

                        'SID
                        Dim uProperty As Outlook.UserProperty = Nothing
                        ' Finds the "cRMSID" text property, creating it when it is missing. It
                        ' stores the main SID when there is one and deletes the property
                        ' otherwise.
                        Try
                            uProperty = CType(.UserProperties.Find("cRMSID"), Outlook.UserProperty)
                            If (Has_Person Or Has_Company) AndAlso strSID_Main.Length > 0 Then
                                If uProperty Is Nothing Then uProperty = CType(.UserProperties.Add("cRMSID", Outlook.OlUserPropertyType.olText), Outlook.UserProperty)
                                If uProperty IsNot Nothing Then
                                    uProperty.Value = strSID_Main
                                Else
                                    objLogger.Write("Failed to assign cRM main-SID to Outlook contact", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If
                            Else
                                If uProperty IsNot Nothing Then uProperty.Delete()
                            End If
                        Catch
                            ' A failure here always counts as a SID error, whereas the person,
                            ' company and result blocks below only count failures when a main SID
                            ' exists.
                            bolSIDError = True
                            objLogger.Write("Failed to access cRM main-SID of Outlook contact", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                        End Try
                        ' Only this first property object is passed to DisposeObject; the later
                        ' ones are just set to Nothing.
                        DisposeObject(uProperty)

                        'SIDP
                        Try
                            ' The person SID property is kept only when a person is present and
                            ' the SID is non-empty; in all other cases it is deleted.
                            uProperty = CType(.UserProperties.Find("cRMSIDP"), Outlook.UserProperty)
                            If Has_Person AndAlso strSID_Person.Length > 0 Then
                                If uProperty Is Nothing Then uProperty = CType(.UserProperties.Add("cRMSIDP", Outlook.OlUserPropertyType.olText), Outlook.UserProperty)
                                If uProperty IsNot Nothing Then
                                    uProperty.Value = strSID_Person
                                Else
                                    objLogger.Write("Failed to assign cRM person-SID to Outlook contact", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If
                            Else
                                If uProperty IsNot Nothing Then uProperty.Delete()
                            End If
                        Catch
                            If strSID_Main.Length > 0 Then
                                bolSIDError = True
                                objLogger.Write("Failed to access cRM person-SID of Outlook contact", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        End Try
                        uProperty = Nothing

                        'SIDA
                        Try
                            ' The company SID property is kept only when company data exists and
                            ' the company SID is non-empty.
                            uProperty = CType(.UserProperties.Find("cRMSIDA"), Outlook.UserProperty)
                            If Has_Company AndAlso strSID_Company.Length > 0 Then
                                If uProperty Is Nothing Then uProperty = CType(.UserProperties.Add("cRMSIDA", Outlook.OlUserPropertyType.olText), Outlook.UserProperty)
                                If uProperty IsNot Nothing Then
                                    uProperty.Value = strSID_Company
                                Else
                                    objLogger.Write("Failed to assign cRM company-SID to Outlook contact", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If
                            Else
                                If uProperty IsNot Nothing Then uProperty.Delete()
                            End If
                        Catch
                            If strSID_Main.Length > 0 Then
                                bolSIDError = True
                                objLogger.Write("Failed to access cRM company-SID of Outlook contact", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        End Try
                        uProperty = Nothing

                        'RESULT
                        If bolSIDError = True Then
                            ' The result text comes from one of two culture strings, chosen by
                            ' whether any user-property step failed.
                            strSyncResult = GetCultureString("000398")
                        Else
                            strSyncResult = GetCultureString("000397")
                        End If
                        Try
                            uProperty = CType(.UserProperties.Find("cRM"), Outlook.UserProperty)
                            ' The result property exists only alongside a main SID.
                            ' strLastSyncResult is updated only when the property value was
                            ' actually written, so SyncResult reports what the item holds.
                            If strSID_Main.Length > 0 Then
                                If uProperty Is Nothing Then uProperty = CType(.UserProperties.Add("cRM", Outlook.OlUserPropertyType.olText), Outlook.UserProperty)
                                If uProperty IsNot Nothing Then
                                    uProperty.Value = strSyncResult
                                    strLastSyncResult = strSyncResult
                                Else
                                    objLogger.Write("Failed to assign result state to Outlook contact", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If
                            Else
                                If uProperty IsNot Nothing Then uProperty.Delete()
                            End If
                        Catch
                            If strSID_Main.Length > 0 Then
                                bolSIDError = True
                                objLogger.Write("Failed to access result state of Outlook contact", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        End Try
                        uProperty = Nothing

                        'cRM category
                        If strSID_Main.Length > 0 Then
                            ' With a main SID, the cRM category is added when the item lacks it,
                            ' starting from the item's current categories.
                            If Has_cRMCategory = False Then .Categories = AddcRMCategory(CStr(IsNullOrNothing(.Categories, "")))
                        Else
                            'Remove picture attachment
                            For loopAtt As Integer = 1 To .Attachments.Count
                                If .Attachments.Item(loopAtt).DisplayName = GetCultureString("000407") Then
                                    .Attachments.Item(loopAtt).Delete()
                                    Exit For
                                End If
                            Next loopAtt
                        End If

                    End With

                    Try
                        ' EntryID is read only after the Outlook save, so newly created items
                        ' report their new ID. The result is True only when no SID step failed.
                        objContact.Save()
                        strEntryID = objContact.EntryID.ToString
                        Result = Not bolSIDError
                    Catch ex As Exception
                        objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End Try
                Else
                    objLogger.Write("Outlook contact object is Nothing", Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            Else
                ' No person or company data remains, so the attached item is deleted. With no item
                ' attached there is nothing to remove and the result is still True.
                If objContact IsNot Nothing Then
                    Try
                        objContact.Delete()
                        Result = True
                    Catch ex As Exception
                        objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End Try
                Else
                    Result = True
                End If

            End If

            ' The change flag is cleared only after success with an item attached. After a delete,
            ' the reference is still set, so the deletion is logged as a save with the old
            ' EntryID.
            If objContact IsNot Nothing Then
                If Result = True Then
                    bolDataChanged = False
                    objLogger.Write("Contact saved, EntryID = " & strEntryID, Log.UNILOG_MSGLEVEL.UNILOG_MESSAGE, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                Else
                    objLogger.Write("Failed to save contact, EntryID = " & strEntryID, Log.UNILOG_MSGLEVEL.UNILOG_ERROR, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            End If
        Else
            Result = True
            objLogger.Write("Nothing to synchronize", Log.UNILOG_MSGLEVEL.UNILOG_MESSAGE, System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, System.Reflection.MethodInfo.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Deletes the attached item regardless of the change flags. It returns True when nothing is
    ''' attached and False only when Outlook's Delete throws. The field values, flags and the item
    ''' reference are left unchanged.
    ''' </summary>
    Friend Function DeleteDirect() As Boolean
        Dim Result As Boolean = False

        If objContact IsNot Nothing Then
            Try
                objContact.Delete()
                Result = True
            Catch ex As Exception
                objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End Try
        Else
            Result = True
        End If

        Return Result
    End Function


    '---------------------------------------------------------
    '------------- Helper functions --------------------------
    '---------------------------------------------------------
    Private Function LoadContact() As Boolean
        ' Copies every field from the attached item and returns True unless an exception escapes
        ' the main body. Failures while reading the user properties are swallowed and leave those
        ' fields at their previous values.
        Dim Result As Boolean = False
        ' Split_Title's result replaces this array, and elements 0 to 2 are read, so that result
        ' must have at least three elements.
        Dim strSalAndTitle As String() = New String(2) {}

        Try
            With objContact
                strCategories = CStr(IsNullOrNothing(.Categories, ""))

                'Get title and salutation
                If objConnector.Settings.PERS_Namenszusatz.ToLower = "titel" OrElse objConnector.Settings.PERS_Namenszusatz.ToLower = "title" Then
                    ' Title mode: Outlook's Title is the salutation, and the suffix is split after
                    ' the literal word is prefixed. Only elements 1 and 2 of that split are used,
                    ' so whatever lands in element 0 is discarded.
                    strSalutation = CStr(IsNullOrNothing(.Title, ""))
                    strSalAndTitle = Split_Title("HERRN " & IsNullOrNothing(.Suffix, "").ToString)
                    strTitle = strSalAndTitle(1)
                    strGrade = strSalAndTitle(2)
                    strNameSuffix = ""
                Else
                    ' Otherwise Outlook's Title holds salutation, title and grade, and Split_Title
                    ' separates them; the suffix is taken unchanged.
                    strSalAndTitle = Split_Title(IsNullOrNothing(.Title, "").ToString)
                    strSalutation = strSalAndTitle(0)
                    strTitle = strSalAndTitle(1)
                    strGrade = strSalAndTitle(2)
                    strNameSuffix = CStr(IsNullOrNothing(.Suffix, ""))

                    ' When the marker text was stored in Title and split into two words, both
                    ' parts are cleared. The item is then rewritten with only the salutation and
                    ' saved at once, so the marker won't come back on later loads.
                    If strTitle.Trim = "**not" AndAlso strGrade.Trim = "used**" Then
                        strTitle = ""
                        strGrade = ""
                        .Title = strSalutation
                        .Save()
                    End If
                End If

                strLastName = CStr(IsNullOrNothing(.LastName, ""))
                strFirstName = CStr(IsNullOrNothing(.FirstName, ""))

                strProfession = CStr(IsNullOrNothing(.Profession, ""))
                strJobTitle = CStr(IsNullOrNothing(.JobTitle, ""))
                strDepartment = CStr(IsNullOrNothing(.Department, ""))
                strLanguage = CStr(IsNullOrNothing(.Language, ""))

                strMainPhone_P = CStr(IsNullOrNothing(.PrimaryTelephoneNumber, ""))
                strHomeTelephoneNumber = CStr(IsNullOrNothing(.HomeTelephoneNumber, ""))
                strMobileTelephoneNumber = CStr(IsNullOrNothing(.MobileTelephoneNumber, ""))
                strCarTelephoneNumber = CStr(IsNullOrNothing(.CarTelephoneNumber, ""))
                strRadioTelephoneNumber = CStr(IsNullOrNothing(.RadioTelephoneNumber, ""))
                strHomeFaxNumber = CStr(IsNullOrNothing(.HomeFaxNumber, ""))

                strHomeAddressStreet = CStr(IsNullOrNothing(.HomeAddressStreet, ""))
                strHomeAddressPostOfficeBox = CStr(IsNullOrNothing(.HomeAddressPostOfficeBox, ""))
                strHomeAddressPostalCode = CStr(IsNullOrNothing(.HomeAddressPostalCode, ""))
                strHomeAddressCity = CStr(IsNullOrNothing(.HomeAddressCity, ""))
                strHomeAddressState = CStr(IsNullOrNothing(.HomeAddressState, ""))
                strHomeAddressCountry = CStr(IsNullOrNothing(.HomeAddressCountry, ""))

                strOtherAddressStreet = CStr(IsNullOrNothing(.OtherAddressStreet, ""))
                strOtherAddressPostOfficeBox = CStr(IsNullOrNothing(.OtherAddressPostOfficeBox, ""))
                strOtherAddressPostalCode = CStr(IsNullOrNothing(.OtherAddressPostalCode, ""))
                strOtherAddressCity = CStr(IsNullOrNothing(.OtherAddressCity, ""))
                strOtherAddressState = CStr(IsNullOrNothing(.OtherAddressState, ""))
                strOtherAddressCountry = CStr(IsNullOrNothing(.OtherAddressCountry, ""))

                strAssistant = CStr(IsNullOrNothing(.AssistantName, ""))
                strAssistantPhone = CStr(IsNullOrNothing(.AssistantTelephoneNumber, ""))

                strUserField1 = CStr(IsNullOrNothing(.User1, ""))
                strUserField2 = CStr(IsNullOrNothing(.User2, ""))
                strUserField3 = CStr(IsNullOrNothing(.User3, ""))
                strUserField4 = CStr(IsNullOrNothing(.User4, ""))

                ' Read through GetPicture, which returns an empty string when the item has no
                ' picture or the read fails.
                strPicture = GetPicture()

                ' Dates are copied without a null check, unlike the text fields.
                datBirthday = .Birthday
                datAnniversary = .Anniversary

                strCompanyName = CStr(IsNullOrNothing(.CompanyName, ""))

                strBusinessAddressStreet = CStr(IsNullOrNothing(.BusinessAddressStreet, ""))
                strBusinessAddressPostOfficeBox = CStr(IsNullOrNothing(.BusinessAddressPostOfficeBox, ""))
                strBusinessAddressPostalCode = CStr(IsNullOrNothing(.BusinessAddressPostalCode, ""))
                strBusinessAddressCity = CStr(IsNullOrNothing(.BusinessAddressCity, ""))
                strBusinessAddressState = CStr(IsNullOrNothing(.BusinessAddressState, ""))
                strBusinessAddressCountry = CStr(IsNullOrNothing(.BusinessAddressCountry, ""))

                ' Read for every entry here, then kept for company-only entries and cleared for
                ' all others below.
                strBusiness2TelephoneNumber = CStr(IsNullOrNothing(.Business2TelephoneNumber, ""))

                ' Decided from the fields read so far, before the shared business fields are
                ' assigned. On a fresh object whose only data is a business phone, both checks
                ' fail, so the else branch stores it as the person's phone. After that, the object
                ' reports PersonOnly.
                If EntryType = modConnector.ContactEntryType.CompanyOnly Then
                    strBusinessPhone_C = CStr(IsNullOrNothing(.BusinessTelephoneNumber, ""))
                    strBusinessFax_C = CStr(IsNullOrNothing(.BusinessFaxNumber, ""))
                    strBusiness2TelephoneNumber = CStr(IsNullOrNothing(.Business2TelephoneNumber, "")) 'See download!
                    strEmailAddress_C = CStr(IsNullOrNothing(.Email1Address, ""))
                    strWebpage_C = CStr(IsNullOrNothing(.WebPage, ""))
                    ' The whole body text goes to the company notes through GetPlainText, and the
                    ' person-side shared fields are emptied.
                    strNotes_C = GetPlainText(objContact.Body)

                    strEmailAddress_P = ""
                    strBusinessFax_P = ""
                    strWebpage_P = ""
                    strNotes_P = ""
                Else
                    ' For person entries, the primary business fields map to the person, and the
                    ' secondary phone and email map to the company, mirroring Save.
                    strBusinessPhone_P = CStr(IsNullOrNothing(.BusinessTelephoneNumber, ""))
                    strBusinessPhone_C = CStr(IsNullOrNothing(.Business2TelephoneNumber, ""))
                    strBusinessFax_P = CStr(IsNullOrNothing(.BusinessFaxNumber, ""))
                    strEmailAddress_P = CStr(IsNullOrNothing(.Email1Address, ""))
                    strEmailAddress_C = CStr(IsNullOrNothing(.Email2Address, ""))
                    strWebpage_P = CStr(IsNullOrNothing(.WebPage, ""))
                    strNotes_P = GetPlainText(objContact.Body)

                    ' The company-only fields are emptied, so values left over from an earlier
                    ' state don't leak into the next Save.
                    strBusiness2TelephoneNumber = ""
                    strBusinessFax_C = ""
                    strWebpage_C = ""
                    strNotes_C = ""
                End If

                ' A trailing line break is cut at its last occurrence, and the rest is trimmed.
                ' For example, "abc" followed by two line breaks becomes "abc" followed by one,
                ' and Trim then removes that one too.
                If strNotes_P.EndsWith(vbNewLine) Then strNotes_P = strNotes_P.Substring(0, strNotes_P.LastIndexOf(vbNewLine)).Trim
                If strNotes_C.EndsWith(vbNewLine) Then strNotes_C = strNotes_C.Substring(0, strNotes_C.LastIndexOf(vbNewLine)).Trim
                ' The last modification time and EntryID are taken from the item as it is now,
                ' which includes the rewrite and save done in the title cleanup above.
                datLastEdit = .LastModificationTime
                strEntryID = .EntryID.ToString

                '-----------------------------------------------------
                '----------------- Read userfields ---------------------
                '-----------------------------------------------------
                Dim uProperty As Outlook.UserProperty = Nothing
                Try
                    ' The mere presence of the "cRM" property marks the contact as processed, and
                    ' its value becomes the last sync result.
                    uProperty = CType(.UserProperties.Find("cRM"), Outlook.UserProperty)
                    If uProperty IsNot Nothing Then
                        bolIsProcessed = True
                        strLastSyncResult = uProperty.Value.ToString
                        uProperty = Nothing
                    End If
                Catch
                End Try

                Try
                    uProperty = CType(.UserProperties.Find("cRMSID"), Outlook.UserProperty)
                    If uProperty IsNot Nothing Then 'SID
                        ' The main SID is stored trimmed, and a non-empty value marks the contact
                        ' as dumped.
                        strSID_Main = uProperty.Value.ToString.Trim
                        bolIsDumped = strSID_Main.Trim.Length > 0
                    End If
                Catch
                End Try

                Try
                    uProperty = CType(.UserProperties.Find("cRMSIDP"), Outlook.UserProperty)
                    If uProperty IsNot Nothing Then 'SIDP
                        strSID_Person = uProperty.Value.ToString.Trim
                    End If
                Catch
                End Try

                Try
                    uProperty = CType(.UserProperties.Find("cRMSIDA"), Outlook.UserProperty)
                    If uProperty IsNot Nothing Then 'SIDA
                        strSID_Company = uProperty.Value.ToString.Trim
                    End If
                Catch
                End Try
                ' Only the last property object found is passed to DisposeObject.
                DisposeObject(uProperty)
            End With

            Result = True
        Catch ex As Exception
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Returns the contact picture as base64 text, or an empty string when the item has no picture
    ''' or an exception occurs.
    ''' </summary>
    Private Function GetPicture() As String
        Dim Result As String = String.Empty
        Try
            ' GetTempFileName gives a unique path in the temp folder; the attachment is saved over
            ' it and the file is deleted after reading.
            Dim strPath As String = My.Computer.FileSystem.GetTempFileName 'Save generated attachments to temp folder

            With objContact
                'Get pictures
                If .HasPicture = True Then
                    ' The picture is fetched by the fixed attachment name "ContactPicture.jpg". If
                    ' no attachment has that name, the call throws, and the handler below logs it
                    ' and returns an empty result.
                    .Attachments.Item("ContactPicture.jpg").SaveAsFile(strPath)

                    ' The bytes are kept as base64, so the picture can be held and compared as a
                    ' plain string like the other fields.
                    Result = Convert.ToBase64String(My.Computer.FileSystem.ReadAllBytes(strPath))
                End If
            End With

            My.Computer.FileSystem.DeleteFile(strPath)
        Catch ex As Exception
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Non-empty data is decoded from base64 into a temp file, which becomes the contact picture;
    ''' the temp file is then deleted. Empty data removes the picture instead.
    ''' </summary>
    Private Sub SetPicture(Data As String)
        With objContact
            If Data.Length > 0 Then
                Dim strPath As String = My.Computer.FileSystem.GetTempFileName
                My.Computer.FileSystem.WriteAllBytes(strPath, Convert.FromBase64String(Data), False)
                .AddPicture(strPath)
                My.Computer.FileSystem.DeleteFile(strPath)
            Else
                .RemovePicture()
            End If


        End With
    End Sub

End Class
