' Holds one contact made of a person row, a company row, or both. Load reads the person row and
' follows its company reference to the company row, leaving both readers on their rows. Properties
' then track each change, and Save writes only the columns that differ from those rows, or inserts
' records that have no SID yet. Columns left unconfigured show up as the "**not used**" marker or
' the date 4601-01-01, and the setters, the entry-type tests and the SQL helpers all skip them.
' Save also keeps the current user's abo rows, asks before deleting emptied records, and runs the
' collected DSGVO log inserts after the contact is written.
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports UNI_Logger.Log

''' <summary>
''' A caller creates an instance with a syncer, calls Load for an existing record or fills the
''' properties of a fresh instance, and then calls Save. The order matters. Save's update path
''' compares against the rows Load left open in objDbRecord_P and objDbRecord_C. The country lookup
''' names are also copied only in Load, so a Save without a prior Load never converts country names.
''' </summary>
Friend Class clsContact_cRM

    Implements IDisposable

    ''' <summary>
    ''' Save sets this to True when a contact that still has a company SID has lost all of its
    ''' company and person data. It goes back to False only when the user confirms deleting the
    ''' company row. If it stays True, the caller can tell that only the current user's abo for the
    ''' company was removed and the company row itself is still in the database.
    ''' </summary>
    Public CompanyAboDeleted As Boolean = False
    ''' <summary>
    ''' Typed as Object so that either constructor's syncer fits. Its members objFolderSettings,
    ''' UserID_C and UserID_P are reached by late binding, so a syncer object without them fails
    ''' only at run time. In Load such a failure is caught and logged.
    ''' </summary>
    Private objSyncer As Object = Nothing

    ''' <summary>
    ''' Every value field starts empty and Load overwrites it with a GetDbValue result. A field
    ''' whose column name is blank in the settings therefore holds "**not used**" after loading, and
    ''' its setter refuses all changes from then on.
    ''' </summary>
    Private strCompanyName As String = String.Empty
    Private strBusinessAddressStreet As String = String.Empty
    Private strBusinessAddressPostOfficeBox As String = String.Empty
    Private strBusinessAddressPostalCode As String = String.Empty
    Private strBusinessAddressCity As String = String.Empty
    Private strBusinessAddressState As String = String.Empty
    Private strBusinessAddressCountry As String = String.Empty
    ''' <summary>
    ''' The _C suffix marks a value stored on the company row and _P the same kind of value on the
    ''' person row. When one side has no configured column for a value, Save can move it to the
    ''' other side.
    ''' </summary>
    Private strBusinessPhone_C As String = String.Empty
    Private strBusiness2TelephoneNumber As String = String.Empty
    Private strBusinessFax_C As String = String.Empty
    Private strEmailAddress_C As String = String.Empty
    Private strWebpage_C As String = String.Empty
    Private strLastName As String = String.Empty
    Private strFirstName As String = String.Empty
    Private strNameSuffix As String = String.Empty
    Private strSalutation As String = String.Empty
    Private strTitle As String = String.Empty
    Private strGrade As String = String.Empty
    Private strProfession As String = String.Empty
    Private strJobTitle As String = String.Empty
    Private strDepartment As String = String.Empty
    Private strLanguage As String = String.Empty
    Private strBusinessPhone_P As String = String.Empty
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
    Private strCategories_P As String = String.Empty
    Private strCategories_C As String = String.Empty
    Private strNotes_P As String = String.Empty
    Private strNotes_C As String = String.Empty
    Private strAssistant As String = String.Empty
    Private strAssistantPhone As String = String.Empty
    Private strUserField1 As String = String.Empty
    Private strUserField2 As String = String.Empty
    Private strUserField3 As String = String.Empty
    Private strUserField4 As String = String.Empty
    ''' <summary>
    ''' Both dates start at 4501-01-01. Has_Person ignores a birthday equal to this start value or
    ''' to 4601-01-01, which GetDbValue returns when the date column is not configured.
    ''' </summary>
    Private datBirthday As Date = New Date(4501, 1, 1)
    Private datAnniversary As Date = New Date(4501, 1, 1)
    ''' <summary>
    ''' Every setter that accepts a different value sets this flag. While it is False, Save sends no
    ''' statement at all and returns True. Save clears it only after a fully successful save.
    ''' </summary>
    Private bolDataChanged As Boolean = False
    ''' <summary>
    ''' SID of the record the contact was loaded from. When it is empty, Save fills it with the
    ''' company SID for company-only entries and with the person SID otherwise.
    ''' </summary>
    Private strSID_Main As String = String.Empty
    ''' <summary>
    ''' An empty person SID sends Save down the INSERT path, where a new row GUID is generated. A
    ''' non-empty one selects UPDATE, or DELETE when all person data has been cleared.
    ''' </summary>
    Private strSID_Person As String = String.Empty
    ''' <summary>
    ''' Load takes this from the company row's SID column, and the SID_Company setter can point the
    ''' contact at another company. Save writes it into the person's company reference, or NULL when
    ''' it is empty.
    ''' </summary>
    Private strSID_Company As String = String.Empty
    ''' <summary>
    ''' strPicture holds the picture file's bytes as Base64, produced by GetPicture. strPicturePath
    ''' is the file path read from the person's photo column, and SetPicture may create that file or
    ''' delete it during Save.
    ''' </summary>
    Private strPicture As String = String.Empty
    Private strPicturePath As String = String.Empty
    ''' <summary>
    ''' Last-modified dates of the person and company rows as read in Load. They are only exposed
    ''' through Person_LastModified and Company_LastModified and are never written from here.
    ''' </summary>
    Private datLastEdit_P As Date = New Date(4501, 1, 1)
    Private datLastEdit_C As Date = New Date(4501, 1, 1)

    ''' <summary>
    ''' Name of the country lookup table and of its short and long columns, copied from the settings
    ''' in Load. While any of the three is empty, neither Load nor Save converts country values.
    ''' </summary>
    Private strCountryTable As String = String.Empty
    Private strCountryShort As String = String.Empty
    Private strCountryLong As String = String.Empty

    ''' <summary>
    ''' Readers for the loaded person and company rows. They are created together with the object
    ''' and stay open on their row after Load, because UpdateDbValue compares each new value with
    ''' the stored one through them. Save never reloads them, so changes made in the database after
    ''' Load are not seen.
    ''' </summary>
    Private objDbRecord_P As New clsSQL_Reader(objConnector.objDb)
    Private objDbRecord_C As New clsSQL_Reader(objConnector.objDb)

    ''' <summary>
    ''' Makes Dispose(Boolean) do its work only once.
    ''' </summary>
    Private disposedValue As Boolean

    ''' <summary>
    ''' bolCompanyDataChanged is raised only by the company-side setters and is exposed as
    ''' HasCompanyChanges. bolLetterAddressDataChanged is raised by LastName, Salutation, Title and
    ''' Grade, and lets a person update rewrite the stored letter salutation.
    ''' </summary>
    Private bolCompanyDataChanged As Boolean = False
    Private bolLetterAddressDataChanged As Boolean = False

    ''' <summary>
    ''' DSGVO_Command collects the log INSERT statements that InsertDbValue and UpdateDbValue
    ''' produce during Save. It runs only after the contact itself has been saved successfully.
    ''' strDSGVOFields names the person columns whose values get logged and is filled at the start
    ''' of Save.
    ''' </summary>
    Private DSGVO_Command As String = String.Empty
    Private strDSGVOFields As New List(Of String)

    ''' <summary>
    ''' Public entry of the dispose pattern. It runs the managed cleanup through Dispose(True) and
    ''' then suppresses finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only sets the syncer and both reader references to Nothing; no reader is closed in this
    ''' method. disposedValue is set even when disposing is False, so every later call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If objSyncer IsNot Nothing Then
                    objSyncer = Nothing
                End If

                If objDbRecord_P IsNot Nothing Then
                    objDbRecord_P = Nothing
                End If

                If objDbRecord_C IsNot Nothing Then
                    objDbRecord_C = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Tells InsertDbValue and UpdateDbValue how to render and skip a value. Dates go through
    ''' OLDate2SQL and are skipped at 4601-01-01. String and reference values go through GetSQLValue
    ''' and are skipped at the "**not used**" marker.
    ''' </summary>
    Private Enum SQL_FieldType
        SQL_String = 0
        SQL_Date = 1
        SQL_Reference = 2
    End Enum

    ''' <summary>
    ''' One entry of the title table in GetLetterAddress. It holds the male and female forms to
    ''' print, and whether the grade, the last name and the salutation word may appear next to the
    ''' title.
    ''' </summary>
    Private Class clsTitleInfo
        Public Property Title_Male As String = String.Empty
        Public Property Title_Female As String = String.Empty
        Public Property WithGrade As Boolean = True
        Public Property WithName As Boolean = True
        Public Property WithSalutation As Boolean = True

        Public Sub New(MaleName As String, FemaleName As String, ShowGrade As Boolean, ShowName As Boolean, ShowSalution As Boolean)
            Me.Title_Male = MaleName
            Me.Title_Female = FemaleName
            Me.WithGrade = ShowGrade
            Me.WithName = ShowName
            Me.WithSalutation = ShowSalution
        End Sub
    End Class

    ''' <summary>
    ''' Male and female forms of an academic grade for the letter salutation. GetLetterAddress knows
    ''' only "Dr.", which has the same text for both.
    ''' </summary>
    Private Class clsGradeInfo
        Public Property Grade_Male As String = String.Empty
        Public Property Grade_Female As String = String.Empty

        Public Sub New(MaleName As String, FemaleName As String)
            Me.Grade_Male = MaleName
            Me.Grade_Female = FemaleName
        End Sub
    End Class

    ''' <summary>
    ''' True when any person-side value is present. The checked fields are trimmed and concatenated,
    ''' a real birthday adds one character, and every "**not used**" marker is cut out before the
    ''' length test. Example: LastName "**not used**", FirstName "Anna" and the rest empty gives
    ''' "Anna", so True; only markers gives "", so False. NameSuffix, Salutation, Grade, the main,
    ''' car and radio phones, the other address, notes, categories, assistant and user fields do not
    ''' count.
    ''' </summary>
    Friend ReadOnly Property Has_Person As Boolean
        Get
            Dim strPersonData As String = strLastName.Trim & strFirstName.Trim & strTitle.Trim & strProfession.Trim & strJobTitle.Trim &
                                          strDepartment.Trim & strLanguage.Trim & strBusinessPhone_P.Trim &
                                          strBusinessFax_P.Trim & strHomeTelephoneNumber.Trim & strMobileTelephoneNumber.Trim &
                                          strHomeFaxNumber.Trim & strEmailAddress_P.Trim & strWebpage_P.Trim & strHomeAddressStreet.Trim &
                                          strHomeAddressPostOfficeBox.Trim & strHomeAddressPostalCode.Trim & strHomeAddressCity.Trim & strHomeAddressCountry.Trim

            If datBirthday <> New Date(4501, 1, 1) AndAlso datBirthday <> New Date(4601, 1, 1) Then
                strPersonData &= "x"
            End If
            strPersonData = strPersonData.Replace("**not used**", "")
            Return (strPersonData.Length > 0)
        End Get
    End Property

    ''' <summary>
    ''' The same test for the company side, over the name, business address, company phones, fax,
    ''' e-mail and web page. Business state, company notes and categories do not count, so a contact
    ''' with only those filled is not treated as having a company.
    ''' </summary>
    Friend ReadOnly Property Has_Company As Boolean
        Get
            Dim strCompanyData As String = strCompanyName.Trim & strBusinessAddressStreet.Trim & strBusinessAddressPostOfficeBox.Trim & strBusinessAddressPostalCode.Trim &
                                           strBusinessAddressCity.Trim & strBusinessAddressCountry.Trim & strBusinessPhone_C.Trim & strBusiness2TelephoneNumber.Trim &
                                           strBusinessFax_C.Trim & strEmailAddress_C.Trim & strWebpage_C.Trim
            strCompanyData = strCompanyData.Replace("**not used**", "")
            Return (strCompanyData.Length > 0)
        End Get
    End Property

    Friend ReadOnly Property HasChanges As Boolean
        Get
            Return bolDataChanged
        End Get
    End Property

    Friend ReadOnly Property HasCompanyChanges As Boolean
        Get
            Return bolCompanyDataChanged
        End Get
    End Property

    ''' <summary>
    ''' Worked out from Has_Person and Has_Company on every read, so it changes as soon as a setter
    ''' fills or empties a field. None means both sides are empty. Several company setters and Save
    ''' consult it to decide whether the company-only fields are accepted or written.
    ''' </summary>
    Friend ReadOnly Property EntryType As ContactEntryType
        Get
            Dim intResult As ContactEntryType = ContactEntryType.None

            If Has_Person() Then
                If Has_Company() Then
                    intResult = ContactEntryType.PersonWithCompany
                Else
                    intResult = ContactEntryType.PersonOnly
                End If
            ElseIf Has_Company() Then
                intResult = ContactEntryType.CompanyOnly
            End If

            Return intResult
        End Get
    End Property

    Friend ReadOnly Property SID_Main As String
        Get
            Return strSID_Main
        End Get
    End Property

    Friend ReadOnly Property SID_Person As String
        Get
            Return strSID_Person
        End Get
    End Property

    Friend ReadOnly Property Person_LastModified As Date
        Get
            Return datLastEdit_P
        End Get
    End Property

    Friend ReadOnly Property Company_LastModified As Date
        Get
            Return datLastEdit_C
        End Get
    End Property

    ''' <summary>
    ''' Ignores differences in case or surrounding blanks, so the same GUID text in another case is
    ''' not a change. A real change raises the general and the company flags. Save then writes the
    ''' new SID as the person's company reference, and it also decides whether Save updates or
    ''' inserts the company.
    ''' </summary>
    Friend Property SID_Company As String
        Get
            Return strSID_Company
        End Get
        Set(value As String)
            If strSID_Company <> "**not used**" Then
                If strSID_Company.Trim.ToLower <> value.Trim.ToLower Then
                    strSID_Company = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The company setters share one pattern. A field that holds the marker stays untouched.
    ''' Otherwise a real difference stores the new value and raises both the general and the company
    ''' flag. Plain string fields are compared exactly, so a change in case or spacing alone counts
    ''' as a change.
    ''' </summary>
    Friend Property CompanyName As String
        Get
            Return strCompanyName
        End Get
        Set(value As String)
            If strCompanyName <> "**not used**" Then
                If strCompanyName <> value Then
                    strCompanyName = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    Friend Property BusinessAddressStreet As String
        Get
            Return strBusinessAddressStreet
        End Get
        Set(value As String)
            If strBusinessAddressStreet <> "**not used**" Then
                If strBusinessAddressStreet <> value Then
                    strBusinessAddressStreet = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    Friend Property BusinessAddressPostOfficeBox As String
        Get
            Return strBusinessAddressPostOfficeBox
        End Get
        Set(value As String)
            If strBusinessAddressPostOfficeBox <> "**not used**" Then
                If strBusinessAddressPostOfficeBox <> value Then
                    strBusinessAddressPostOfficeBox = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    Friend Property BusinessAddressPostalCode As String
        Get
            Return strBusinessAddressPostalCode
        End Get
        Set(value As String)
            If strBusinessAddressPostalCode <> "**not used**" Then
                If strBusinessAddressPostalCode <> value Then
                    strBusinessAddressPostalCode = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    Friend Property BusinessAddressCity As String
        Get
            Return strBusinessAddressCity
        End Get
        Set(value As String)
            If strBusinessAddressCity <> "**not used**" Then
                If strBusinessAddressCity <> value Then
                    strBusinessAddressCity = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    Friend Property BusinessAddressState As String
        Get
            Return strBusinessAddressState
        End Get
        Set(value As String)
            If strBusinessAddressState <> "**not used**" Then
                If strBusinessAddressState <> value Then
                    strBusinessAddressState = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    Friend Property BusinessAddressCountry As String
        Get
            Return strBusinessAddressCountry
        End Get
        Set(value As String)
            If strBusinessAddressCountry <> "**not used**" Then
                If strBusinessAddressCountry <> value Then
                    strBusinessAddressCountry = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Phone setters compare both numbers after Normalize_PhoneNumber. A new value that normalises
    ''' to the same text as the stored one is not stored, and the old formatting is kept.
    ''' </summary>
    Friend Property BusinessPhone_C As String
        Get
            Return strBusinessPhone_C
        End Get
        Set(value As String)
            If strBusinessPhone_C <> "**not used**" Then
                If Normalize_PhoneNumber(strBusinessPhone_C) <> Normalize_PhoneNumber(value) Then
                    strBusinessPhone_C = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Accepted only while the contact is company-only, judged on the current field contents. For a
    ''' contact with person data the value is silently dropped. This matches Save, which writes the
    ''' second phone, fax, web page and notes of a company only for company-only entries.
    ''' </summary>
    Friend Property Business2TelephoneNumber As String
        Get
            Return strBusiness2TelephoneNumber
        End Get
        Set(value As String)
            If strBusiness2TelephoneNumber <> "**not used**" AndAlso Me.EntryType = ContactEntryType.CompanyOnly Then
                If Normalize_PhoneNumber(strBusiness2TelephoneNumber) <> Normalize_PhoneNumber(value) Then
                    strBusiness2TelephoneNumber = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same company-only rule as Business2TelephoneNumber, with the normalised phone comparison.
    ''' </summary>
    Friend Property BusinessFax_C As String
        Get
            Return strBusinessFax_C
        End Get
        Set(value As String)
            If strBusinessFax_C <> "**not used**" AndAlso Me.EntryType = ContactEntryType.CompanyOnly Then
                If Normalize_PhoneNumber(strBusinessFax_C) <> Normalize_PhoneNumber(value) Then
                    strBusinessFax_C = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compares trimmed, lower-cased text. A change of case or padding alone is ignored and the
    ''' stored spelling stays.
    ''' </summary>
    Friend Property EmailAddress_C As String
        Get
            Return strEmailAddress_C
        End Get
        Set(value As String)
            If strEmailAddress_C <> "**not used**" Then
                If strEmailAddress_C.Trim.ToLower <> value.Trim.ToLower Then
                    strEmailAddress_C = value
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same company-only rule as Business2TelephoneNumber. Web addresses are compared after
    ''' Normalize_URL, so forms that normalise alike are not stored.
    ''' </summary>
    Friend Property Webpage_C As String
        Get
            Return strWebpage_C
        End Get
        Set(value As String)
            If strWebpage_C <> "**not used**" AndAlso Me.EntryType = ContactEntryType.CompanyOnly Then
                If Normalize_URL(strWebpage_C) <> Normalize_URL(value) Then
                    strWebpage_C = value
                    Me.bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Categories are compared without regard to case but without trimming. Unlike most setters,
    ''' the marker test and the comparison form one combined condition, with the same effect.
    ''' </summary>
    Friend Property Categories_C As String
        Get
            Return strCategories_C
        End Get
        Set(value As String)
            If strCategories_C <> "**not used**" AndAlso strCategories_C.ToLower <> value.ToLower Then
                strCategories_C = value
                Me.bolDataChanged = True
                bolCompanyDataChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns trimmed text and the setter stores the value trimmed, but the comparison
    ''' uses the untrimmed new value. Example: with "abc" stored, setting "abc " counts as a change
    ''' and raises the flags, yet the stored text stays "abc". The value is accepted only for
    ''' company-only entries.
    ''' </summary>
    Friend Property Notes_C As String
        Get
            Return strNotes_C.Trim
        End Get
        Set(value As String)
            If strNotes_C <> "**not used**" AndAlso Me.EntryType = ContactEntryType.CompanyOnly Then
                If strNotes_C <> value Then
                    strNotes_C = value.Trim
                    bolDataChanged = True
                    bolCompanyDataChanged = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Person setters raise bolDataChanged but never the company flag. LastName, Salutation, Title
    ''' and Grade also raise bolLetterAddressDataChanged, because GetLetterAddress builds the
    ''' salutation line from exactly these fields.
    ''' </summary>
    Friend Property LastName As String
        Get
            Return strLastName
        End Get
        Set(value As String)
            If strLastName <> "**not used**" Then
                If strLastName <> value Then
                    bolDataChanged = True
                    bolLetterAddressDataChanged = True
                    strLastName = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The first name is not part of the letter salutation, so this setter leaves
    ''' bolLetterAddressDataChanged alone.
    ''' </summary>
    Friend Property FirstName As String
        Get
            Return strFirstName
        End Get
        Set(value As String)
            If strFirstName <> "**not used**" Then
                If strFirstName <> value Then
                    bolDataChanged = True
                    strFirstName = value
                End If
            End If
        End Set
    End Property

    Friend Property NameSuffix As String
        Get
            Return strNameSuffix
        End Get
        Set(value As String)
            If strNameSuffix <> "**not used**" Then
                If strNameSuffix <> value Then
                    bolDataChanged = True
                    strNameSuffix = value
                End If
            End If
        End Set
    End Property

    Friend Property Salutation As String
        Get
            Return strSalutation
        End Get
        Set(value As String)
            If strSalutation <> "**not used**" Then
                If strSalutation <> value Then
                    bolDataChanged = True
                    bolLetterAddressDataChanged = True
                    strSalutation = value
                End If
            End If
        End Set
    End Property

    Friend Property Title As String
        Get
            Return strTitle
        End Get
        Set(value As String)
            If strTitle <> "**not used**" Then
                If strTitle <> value Then
                    bolDataChanged = True
                    bolLetterAddressDataChanged = True
                    strTitle = value
                End If
            End If
        End Set
    End Property

    Friend Property Grade As String
        Get
            Return strGrade
        End Get
        Set(value As String)
            If strGrade <> "**not used**" Then
                If strGrade <> value Then
                    bolDataChanged = True
                    bolLetterAddressDataChanged = True
                    strGrade = value
                End If
            End If
        End Set
    End Property

    Friend Property Profession As String
        Get
            Return strProfession
        End Get
        Set(value As String)
            If strProfession <> "**not used**" Then
                If strProfession <> value Then
                    bolDataChanged = True
                    strProfession = value
                End If
            End If
        End Set
    End Property

    Friend Property JobTitle As String
        Get
            Return strJobTitle
        End Get
        Set(value As String)
            If strJobTitle <> "**not used**" Then
                If strJobTitle <> value Then
                    bolDataChanged = True
                    strJobTitle = value
                End If
            End If
        End Set
    End Property

    Friend Property Department As String
        Get
            Return strDepartment
        End Get
        Set(value As String)
            If strDepartment <> "**not used**" Then
                If strDepartment <> value Then
                    bolDataChanged = True
                    strDepartment = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compares trimmed values, so a change in padding alone is ignored.
    ''' </summary>
    Friend Property Language As String
        Get
            Return strLanguage
        End Get
        Set(value As String)
            If strLanguage <> "**not used**" Then
                If strLanguage.Trim <> value.Trim Then
                    bolDataChanged = True
                    strLanguage = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Person phone and fax numbers use the same Normalize_PhoneNumber comparison as the company
    ''' phones, with no entry-type restriction.
    ''' </summary>
    Friend Property BusinessPhone_P As String
        Get
            Return strBusinessPhone_P
        End Get
        Set(value As String)
            If strBusinessPhone_P <> "**not used**" Then
                If Normalize_PhoneNumber(strBusinessPhone_P) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strBusinessPhone_P = value
                End If
            End If
        End Set
    End Property

    Friend Property MainPhone_P As String
        Get
            Return strMainPhone_P
        End Get
        Set(value As String)
            If strMainPhone_P <> "**not used**" Then
                If Normalize_PhoneNumber(strMainPhone_P) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strMainPhone_P = value
                End If
            End If
        End Set
    End Property

    Friend Property BusinessFax_P As String
        Get
            Return strBusinessFax_P
        End Get
        Set(value As String)
            If strBusinessFax_P <> "**not used**" Then
                If Normalize_PhoneNumber(strBusinessFax_P) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strBusinessFax_P = value
                End If
            End If
        End Set
    End Property

    Friend Property HomeTelephoneNumber As String
        Get
            Return strHomeTelephoneNumber
        End Get
        Set(value As String)
            If strHomeTelephoneNumber <> "**not used**" Then
                If Normalize_PhoneNumber(strHomeTelephoneNumber) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strHomeTelephoneNumber = value
                End If
            End If
        End Set
    End Property

    Friend Property MobileTelephoneNumber As String
        Get
            Return strMobileTelephoneNumber
        End Get
        Set(value As String)
            If strMobileTelephoneNumber <> "**not used**" Then
                If Normalize_PhoneNumber(strMobileTelephoneNumber) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strMobileTelephoneNumber = value
                End If
            End If
        End Set
    End Property

    Friend Property CarTelephoneNumber As String
        Get
            Return strCarTelephoneNumber
        End Get
        Set(value As String)
            If strCarTelephoneNumber <> "**not used**" Then
                If Normalize_PhoneNumber(strCarTelephoneNumber) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strCarTelephoneNumber = value
                End If
            End If
        End Set
    End Property

    Friend Property RadioTelephoneNumber As String
        Get
            Return strRadioTelephoneNumber
        End Get
        Set(value As String)
            If strRadioTelephoneNumber <> "**not used**" Then
                If Normalize_PhoneNumber(strRadioTelephoneNumber) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strRadioTelephoneNumber = value
                End If
            End If
        End Set
    End Property

    Friend Property HomeFaxNumber As String
        Get
            Return strHomeFaxNumber
        End Get
        Set(value As String)
            If strHomeFaxNumber <> "**not used**" Then
                If Normalize_PhoneNumber(strHomeFaxNumber) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strHomeFaxNumber = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Trimmed, case-insensitive comparison, as for EmailAddress_C.
    ''' </summary>
    Friend Property EmailAddress_P As String
        Get
            Return strEmailAddress_P
        End Get
        Set(value As String)
            If strEmailAddress_P <> "**not used**" Then
                If strEmailAddress_P.Trim.ToLower <> value.Trim.ToLower Then
                    bolDataChanged = True
                    strEmailAddress_P = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compared after Normalize_URL. Unlike Webpage_C, there is no entry-type restriction.
    ''' </summary>
    Friend Property Webpage_P As String
        Get
            Return strWebpage_P
        End Get
        Set(value As String)
            If strWebpage_P <> "**not used**" Then
                If Normalize_URL(strWebpage_P) <> Normalize_URL(value) Then
                    bolDataChanged = True
                    strWebpage_P = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The address setters compare exactly and raise only the general change flag.
    ''' </summary>
    Friend Property HomeAddressStreet As String
        Get
            Return strHomeAddressStreet
        End Get
        Set(value As String)
            If strHomeAddressStreet <> "**not used**" Then
                If strHomeAddressStreet <> value Then
                    bolDataChanged = True
                    strHomeAddressStreet = value
                End If
            End If
        End Set
    End Property

    Friend Property HomeAddressPostOfficeBox As String
        Get
            Return strHomeAddressPostOfficeBox
        End Get
        Set(value As String)
            If strHomeAddressPostOfficeBox <> "**not used**" Then
                If strHomeAddressPostOfficeBox <> value Then
                    bolDataChanged = True
                    strHomeAddressPostOfficeBox = value
                End If
            End If
        End Set
    End Property

    Friend Property HomeAddressPostalCode As String
        Get
            Return strHomeAddressPostalCode
        End Get
        Set(value As String)
            If strHomeAddressPostalCode <> "**not used**" Then
                If strHomeAddressPostalCode <> value Then
                    bolDataChanged = True
                    strHomeAddressPostalCode = value
                End If
            End If
        End Set
    End Property

    Friend Property HomeAddressCity As String
        Get
            Return strHomeAddressCity
        End Get
        Set(value As String)
            If strHomeAddressCity <> "**not used**" Then
                If strHomeAddressCity <> value Then
                    bolDataChanged = True
                    strHomeAddressCity = value
                End If
            End If
        End Set
    End Property

    Friend Property HomeAddressState As String
        Get
            Return strHomeAddressState
        End Get
        Set(value As String)
            If strHomeAddressState <> "**not used**" Then
                If strHomeAddressState <> value Then
                    bolDataChanged = True
                    strHomeAddressState = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the long country name after Load's conversion. Save looks the short form up again
    ''' before writing it to the column.
    ''' </summary>
    Friend Property HomeAddressCountry As String
        Get
            Return strHomeAddressCountry
        End Get
        Set(value As String)
            If strHomeAddressCountry <> "**not used**" Then
                If strHomeAddressCountry <> value Then
                    bolDataChanged = True
                    strHomeAddressCountry = value
                End If
            End If
        End Set
    End Property

    Friend Property OtherAddressStreet As String
        Get
            Return strOtherAddressStreet
        End Get
        Set(value As String)
            If strOtherAddressStreet <> "**not used**" Then
                If strOtherAddressStreet <> value Then
                    bolDataChanged = True
                    strOtherAddressStreet = value
                End If
            End If
        End Set
    End Property

    Friend Property OtherAddressPostOfficeBox As String
        Get
            Return strOtherAddressPostOfficeBox
        End Get
        Set(value As String)
            If strOtherAddressPostOfficeBox <> "**not used**" Then
                If strOtherAddressPostOfficeBox <> value Then
                    bolDataChanged = True
                    strOtherAddressPostOfficeBox = value
                End If
            End If
        End Set
    End Property

    Friend Property OtherAddressPostalCode As String
        Get
            Return strOtherAddressPostalCode
        End Get
        Set(value As String)
            If strOtherAddressPostalCode <> "**not used**" Then
                If strOtherAddressPostalCode <> value Then
                    bolDataChanged = True
                    strOtherAddressPostalCode = value
                End If
            End If
        End Set
    End Property

    Friend Property OtherAddressCity As String
        Get
            Return strOtherAddressCity
        End Get
        Set(value As String)
            If strOtherAddressCity <> "**not used**" Then
                If strOtherAddressCity <> value Then
                    bolDataChanged = True
                    strOtherAddressCity = value
                End If
            End If
        End Set
    End Property

    Friend Property OtherAddressState As String
        Get
            Return strOtherAddressState
        End Get
        Set(value As String)
            If strOtherAddressState <> "**not used**" Then
                If strOtherAddressState <> value Then
                    bolDataChanged = True
                    strOtherAddressState = value
                End If
            End If
        End Set
    End Property

    Friend Property OtherAddressCountry As String
        Get
            Return strOtherAddressCountry
        End Get
        Set(value As String)
            If strOtherAddressCountry <> "**not used**" Then
                If strOtherAddressCountry <> value Then
                    bolDataChanged = True
                    strOtherAddressCountry = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the date part is compared. A new value is refused while the stored date is 4601-01-01,
    ''' the placeholder for a date column that is not configured. A new value on the same day with
    ''' another time is not stored.
    ''' </summary>
    Friend Property Birthday As Date
        Get
            Return datBirthday
        End Get
        Set(value As Date)
            If datBirthday.Date <> New Date(4601, 1, 1) Then
                If datBirthday.Date <> value.Date Then
                    bolDataChanged = True
                    datBirthday = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rules as Birthday.
    ''' </summary>
    Friend Property Anniversary As Date
        Get
            Return datAnniversary
        End Get
        Set(value As Date)
            If datAnniversary.Date <> New Date(4601, 1, 1) Then
                If datAnniversary.Date <> value.Date Then
                    bolDataChanged = True
                    datAnniversary = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Case-insensitive, untrimmed comparison, raising only the general change flag.
    ''' </summary>
    Friend Property Categories_P As String
        Get
            Return strCategories_P
        End Get
        Set(value As String)
            If strCategories_P <> "**not used**" AndAlso strCategories_P.ToLower <> value.ToLower Then
                strCategories_P = value
                bolDataChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same trimming behaviour as Notes_C, but without the company-only restriction.
    ''' </summary>
    Friend Property Notes_P As String
        Get
            Return strNotes_P.Trim
        End Get
        Set(value As String)
            If strNotes_P <> "**not used**" Then
                If strNotes_P <> value Then
                    bolDataChanged = True
                    strNotes_P = value.Trim
                End If
            End If
        End Set
    End Property

    Friend Property Assistant As String
        Get
            Return strAssistant
        End Get
        Set(value As String)
            If strAssistant <> "**not used**" Then
                If strAssistant <> value Then
                    bolDataChanged = True
                    strAssistant = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Compared after Normalize_PhoneNumber, like the other phone numbers.
    ''' </summary>
    Friend Property AssistantPhone As String
        Get
            Return strAssistantPhone
        End Get
        Set(value As String)
            If strAssistantPhone <> "**not used**" Then
                If Normalize_PhoneNumber(strAssistantPhone) <> Normalize_PhoneNumber(value) Then
                    bolDataChanged = True
                    strAssistantPhone = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The user fields compare exactly. Save writes them to the PERS_Userfield1 to PERS_Userfield4
    ''' columns.
    ''' </summary>
    Friend Property UserField1 As String
        Get
            Return strUserField1
        End Get
        Set(value As String)
            If strUserField1 <> "**not used**" Then
                If strUserField1 <> value Then
                    bolDataChanged = True
                    strUserField1 = value
                End If
            End If
        End Set
    End Property

    Friend Property UserField2 As String
        Get
            Return strUserField2
        End Get
        Set(value As String)
            If strUserField2 <> "**not used**" Then
                If strUserField2 <> value Then
                    bolDataChanged = True
                    strUserField2 = value
                End If
            End If
        End Set
    End Property

    Friend Property UserField3 As String
        Get
            Return strUserField3
        End Get
        Set(value As String)
            If strUserField3 <> "**not used**" Then
                If strUserField3 <> value Then
                    bolDataChanged = True
                    strUserField3 = value
                End If
            End If
        End Set
    End Property

    Friend Property UserField4 As String
        Get
            Return strUserField4
        End Get
        Set(value As String)
            If strUserField4 <> "**not used**" Then
                If strUserField4 <> value Then
                    bolDataChanged = True
                    strUserField4 = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other setters, the marker test looks at the new value. Assigning "**not used**"
    ''' is ignored, while a real picture is accepted even when the photo column is not configured.
    ''' In that case strPicturePath holds the marker and SetPicture leaves the file system alone.
    ''' </summary>
    Friend Property Picture As String
        Get
            Return Me.strPicture
        End Get
        Set(value As String)
            If value <> "**not used**" Then
                If Me.strPicture <> value Then
                    bolDataChanged = True
                    Me.strPicture = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both overloads only keep the syncer reference. Load refuses to run while it is Nothing.
    ''' </summary>
    Friend Sub New(ByRef Syncer As clsSyncContacts)
        MyBase.New()
        objSyncer = Syncer
    End Sub

    Friend Sub New(ByRef Syncer As clsSyncDummy)
        MyBase.New()
        objSyncer = Syncer
    End Sub

    ''' <summary>
    ''' Reads one field of the row DbRecord is positioned on. An empty FieldName means the column is
    ''' not configured, and a placeholder is returned without reading: 4601-01-01 for dates, "**not
    ''' used**" for everything else. A null database value becomes "" for text; for dates, Nothing
    ''' is handed to cRMDate2OL.
    ''' </summary>
    Private Function GetDbValue(ByRef DbRecord As clsSQL_Reader, ByVal FieldName As String, Optional ByVal AsDate As Boolean = False) As Object
        If AsDate Then
            If FieldName.Length > 0 Then
                Return cRMDate2OL(IsNullOrNothing(DbRecord.ResultSet(FieldName), Nothing), True)
            Else
                Return New Date(4601, 1, 1)
            End If
        Else
            If FieldName.Length > 0 Then
                Return IsNullOrNothing(DbRecord.ResultSet(FieldName), "").ToString
            Else
                Return "**not used**"
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds one column to an INSERT being built. The column name is appended to SQL_Command, which
    ''' is passed ByRef, and the matching value fragment is returned; both begin with a comma, so
    ''' the column and VALUES lists stay in step. Example: "INSERT INTO [T] ([SID]" with field NAME
    ''' and value "Muster" becomes "INSERT INTO [T] ([SID],[NAME]", and the return is "," plus
    ''' GetSQLValue's rendering. An empty field name, the marker or the 4601 date adds nothing; an
    ''' empty string becomes NULL.
    ''' </summary>
    Private Function InsertDbValue(ByRef SQL_Command As String, ByVal TableName As String, ByVal FieldName As String, ByVal FieldValue As Object, Optional ByVal ValueType As SQL_FieldType = SQL_FieldType.SQL_String, Optional ByVal WithTime As Boolean = False) As String
        Dim strResult As String = String.Empty

        If FieldName.Length > 0 Then
            ' Logging for a new person. Only person-table columns listed in strDSGVOFields are
            ' logged, and only when a log table is configured and the value is not empty. The old
            ' value is NULL.
            If strTABLE_UNIDSGVOLOG.Trim.Length > 0 AndAlso TableName = objConnector.Settings.Table_PERSONEN AndAlso strDSGVOFields.Contains(FieldName) Then
                If IsNullOrNothing(FieldValue.ToString, "").Length > 0 Then
                    ' Rows go to PERSONENÄNDERUNGEN when that is the configured log name and to
                    ' uni_DSGVO_Log otherwise; the latter also records the table, the view and the
                    ' first DSGVO_Center row. Both embed the person and company SIDs as they are
                    ' at call time, which is why Save creates new GUIDs before adding any column.
                    If strTABLE_UNIDSGVOLOG = "PERSONENÄNDERUNGEN" Then
                        DSGVO_Command &=
                            "INSERT INTO [dbo].[PERSONENÄNDERUNGEN]
           ([SID_PERSONENÄNDERUNGEN]
           ,[RECID_PERSONEN]
           ,[RECID_ADRESSEN]
           ,[DATUM]
           ,[CRMUSERNAME]
           ,[FELD]
           ,[ALTER_WERT]
           ,[NEUER_WERT]
           ,[ÄNDERUNGSGRUND]
           ,[HERKUNFT])
     VALUES
           (newid()
           ," & objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & "
           ," & objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma, False) & "
           ,getdate()
           ," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 20) & "
           ," & objConnector.objDb.GetSQLString(FieldName, 100) & "
           ,NULL
           ," & objConnector.objDb.GetSQLString(FieldValue.ToString, 0) & "
           ,'Neuerfassung in Outlook'
           ,'Outlook')

"
                    Else
                        DSGVO_Command &=
                            "INSERT INTO [dbo].[uni_DSGVO_Log]
           ([SID_uni_DSGVO_Log]
           ,[TABELLE]
           ,[ANSICHT]
           ,[RECID_uni_DSGVO_Center]
           ,[RECID_PERSONEN]
           ,[RECID_FIRMEN]
           ,[DATUM]
           ,[CRMUSERNAME]
           ,[FELD]
           ,[ALTER_WERT]
           ,[NEUER_WERT]
           ,[ÄNDERUNGSGRUND]
           ,[HERKUNFT])
     VALUES
           (newid()
           ," & objConnector.objDb.GetSQLString(TableName, 128) & "
           ," & objConnector.objDb.GetSQLString(objConnector.Settings.cRM_PersonView, 30) & "
           ,(SELECT TOP 1 [SID_uni_DSGVO_Center] FROM [dbo].[uni_DSGVO_Center])
           ," & objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & "
           ," & objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma, False) & "
           ,getdate()
           ," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 20) & "
           ," & objConnector.objDb.GetSQLString(FieldName, 100) & "
           ,NULL
           ," & objConnector.objDb.GetSQLString(FieldValue.ToString, 0) & "
           ,'Neuerfassung in Outlook'
           ,'Outlook')

"
                    End If
                End If
            End If

            ' Each case appends the column name before the value, so both lists grow together; a
            ' skipped value adds to neither.
            Select Case ValueType
                Case SQL_FieldType.SQL_Date
                    If FieldValue <> New Date(4601, 1, 1) Then
                        SQL_Command &= ",[" & FieldName & "]"
                        strResult = "," & OLDate2SQL(CDate(FieldValue), WithTime)
                    End If
                ' A reference value takes exactly the same path as a string.
                Case SQL_FieldType.SQL_Reference
                    If FieldValue <> "**not used**" Then
                        SQL_Command &= ",[" & FieldName & "]"
                        ' An empty string is written as NULL rather than as empty text.
                        If FieldValue.Length > 0 Then
                            strResult &= "," & objConnector.objDb.GetSQLValue(FieldValue, TableName, FieldName, Force:=False)
                        Else
                            strResult &= ",NULL"
                        End If
                    End If
                Case Else
                    If FieldValue <> "**not used**" Then
                        SQL_Command &= ",[" & FieldName & "]"
                        If FieldValue.Length > 0 Then
                            strResult &= "," & objConnector.objDb.GetSQLValue(FieldValue, TableName, FieldName, Force:=False)
                        Else
                            strResult &= ",NULL"
                        End If
                    End If
            End Select
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Returns ",[Field] = value" only when the new value differs from the loaded row, so the
    ''' UPDATE sets changed columns only. It reads objDbRecord_P for the person table and
    ''' objDbRecord_C for any other table, and returns "" when there is no result set. Example:
    ''' stored NAME "Meier" and new "Maier" gives ",[NAME] = " plus GetSQLValue("Maier"); an equal
    ''' value gives "". Unlike InsertDbValue, an empty string goes to GetSQLValue instead of
    ''' becoming NULL.
    ''' </summary>
    Private Function UpdateDbValue(ByVal TableName As String, ByVal FieldName As String, ByVal FieldValue As Object, Optional ByVal ValueType As SQL_FieldType = SQL_FieldType.SQL_String, Optional ByVal WithTime As Boolean = False) As String
        Dim strResult As String = String.Empty

        If FieldName.Length > 0 Then
            Dim strOldValue As String = String.Empty
            Dim strNewValue As String = String.Empty
            Dim objDbRecord As clsSQL_Reader

            If TableName = objConnector.Settings.Table_PERSONEN Then
                objDbRecord = objDbRecord_P
            Else
                objDbRecord = objDbRecord_C
            End If

            ' Comparisons go through GetDbValue, so dates are compared after the cRMDate2OL
            ' conversion and text after null has been turned into "".
            If Not objDbRecord.ResultSet Is Nothing Then
                Select Case ValueType
                    Case SQL_FieldType.SQL_Date
                        If FieldValue <> New Date(4601, 1, 1) AndAlso FieldValue <> GetDbValue(objDbRecord, FieldName, True) Then
                            strOldValue = GetDbValue(objDbRecord, FieldName, True).ToString
                            strNewValue = FieldValue.ToString
                            strResult = ",[" & FieldName & "] = " & OLDate2SQL(CDate(FieldValue), WithTime)
                        End If
                    Case SQL_FieldType.SQL_Reference
                        If FieldValue <> "**not used**" AndAlso FieldValue <> GetDbValue(objDbRecord, FieldName) Then
                            strOldValue = GetDbValue(objDbRecord, FieldName).ToString
                            strNewValue = FieldValue.ToString
                            strResult = ",[" & FieldName & "] = " & objConnector.objDb.GetSQLValue(FieldValue, TableName, FieldName, Force:=False)
                        End If
                    Case Else
                        If FieldValue <> "**not used**" AndAlso FieldValue <> GetDbValue(objDbRecord, FieldName) Then
                            strOldValue = GetDbValue(objDbRecord, FieldName).ToString
                            strNewValue = FieldValue.ToString
                            strResult = ",[" & FieldName & "] = " & objConnector.objDb.GetSQLValue(FieldValue, TableName, FieldName, Force:=False)
                        End If
                End Select

                ' A log row is written only for listed person columns whose old and new text
                ' differ. A value that was skipped or unchanged leaves both strings empty, so no
                ' row is queued for it.
                If strTABLE_UNIDSGVOLOG.Trim.Length > 0 AndAlso TableName = objConnector.Settings.Table_PERSONEN AndAlso strDSGVOFields.Contains(FieldName) Then
                    If strOldValue <> strNewValue Then
                        If strTABLE_UNIDSGVOLOG = "PERSONENÄNDERUNGEN" Then
                            DSGVO_Command &=
                                "INSERT INTO [dbo].[PERSONENÄNDERUNGEN]
           ([SID_PERSONENÄNDERUNGEN]
           ,[RECID_PERSONEN]
           ,[RECID_ADRESSEN]
           ,[DATUM]
           ,[CRMUSERNAME]
           ,[FELD]
           ,[ALTER_WERT]
           ,[NEUER_WERT]
           ,[ÄNDERUNGSGRUND]
           ,[HERKUNFT])
     VALUES
           (newid()
           ," & objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & "
           ," & objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma, False) & "
           ,getdate()
           ," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 20) & "
           ," & objConnector.objDb.GetSQLString(FieldName, 100) & "
           ," & objConnector.objDb.GetSQLString(strOldValue, 0) & "
           ," & objConnector.objDb.GetSQLString(strNewValue, 0) & "
           ,'Änderung in Outlook'
           ,'Outlook')

"
                        Else
                            DSGVO_Command &=
                                "INSERT INTO [dbo].[uni_DSGVO_Log]
           ([SID_uni_DSGVO_Log]
           ,[TABELLE]
           ,[ANSICHT]
           ,[RECID_uni_DSGVO_Center]
           ,[RECID_PERSONEN]
           ,[RECID_FIRMEN]
           ,[DATUM]
           ,[CRMUSERNAME]
           ,[FELD]
           ,[ALTER_WERT]
           ,[NEUER_WERT]
           ,[ÄNDERUNGSGRUND]
           ,[HERKUNFT])
     VALUES
           (newid()
           ," & objConnector.objDb.GetSQLString(TableName, 128) & "
           ," & objConnector.objDb.GetSQLString(objConnector.Settings.cRM_PersonView, 30) & "
           ,(SELECT TOP 1 [SID_uni_DSGVO_Center] FROM [dbo].[uni_DSGVO_Center])
           ," & objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & "
           ," & objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma, False) & "
           ,getdate()
           ," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 20) & "
           ," & objConnector.objDb.GetSQLString(FieldName, 100) & "
           ," & objConnector.objDb.GetSQLString(strOldValue, 0) & "
           ," & objConnector.objDb.GetSQLString(strNewValue, 0) & "
           ,'Änderung in Outlook'
           ,'Outlook')

"
                        End If
                    End If
                End If
            End If
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Maps a short country code to its long name through the configured lookup table. The input
    ''' comes back unchanged when the query fails or finds no row, so a code missing from the table
    ''' appears as it was stored.
    ''' </summary>
    Private Function GetCountryName_Long(ByVal CountryShort As String) As String
        Dim strResult As String = CountryShort
        Dim objRecord As New clsSQL_Reader(objConnector.objDb)

        ' Table and column names come from the fields copied in Load; only the compared value
        ' passes through GetSQLValue.
        Dim strCMD As String = "SELECT IsNULL([" & strCountryLong & "], '') " &
                                "FROM [" & strCountryTable & "] " &
                                "WHERE ([" & strCountryShort & "] = " & objConnector.objDb.GetSQLValue(CountryShort, strCountryTable, strCountryShort, False) & ")"

        ' The reader is closed only when the query ran; the reference is dropped either way.
        If objRecord.Get_QueryResult(strCMD, CommandBehavior.SingleRow) Then
            If Not objRecord.ResultSet Is Nothing AndAlso objRecord.ResultSet.HasRows Then
                If objRecord.ResultSet.Read Then
                    strResult = CStr(objRecord.ResultSet(0))
                End If
            End If

            objRecord.Close()
        End If
        objRecord = Nothing

        Return strResult
    End Function

    ''' <summary>
    ''' Reverse lookup used by Save, from long name to short code, with the same fall-back. A
    ''' country name that is not in the table is written to the database exactly as entered.
    ''' </summary>
    Private Function GetCountryName_Short(ByVal CountryLong As String) As String
        Dim strResult As String = CountryLong
        Dim objRecord As New clsSQL_Reader(objConnector.objDb)

        Dim strCMD As String = "SELECT IsNULL([" & strCountryShort & "], '') " &
                                "FROM [" & strCountryTable & "] " &
                                "WHERE ([" & strCountryLong & "] = " & objConnector.objDb.GetSQLValue(CountryLong, strCountryTable, strCountryLong, False) & ")"

        If objRecord.Get_QueryResult(strCMD, CommandBehavior.SingleRow) Then
            If Not objRecord.ResultSet Is Nothing AndAlso objRecord.ResultSet.HasRows Then
                If objRecord.ResultSet.Read Then
                    strResult = CStr(objRecord.ResultSet(0))
                End If
            End If

            objRecord.Close()
        End If
        objRecord = Nothing

        Return strResult
    End Function

    ''' <summary>
    ''' Builds the letter salutation line from salutation, title, grade and last name. The
    ''' salutation word picks the language and gender, and the title table picks the parts to print.
    ''' Example: "Herr", "Professor", grade "Dr. med.", "Muster" gives "Sehr geehrter Herr Professor
    ''' Muster,", because Professor hides the grade. With OldLetterAddressFormat, the last name and
    ''' the trailing comma are left out.
    ''' </summary>
    Private Function GetLetterAddress() As String
        Dim strResult As String = String.Empty
        Dim strSalutationData As String = strSalutation
        Dim strLetterSalutationName As String = String.Empty
        Dim strTitle_Data As String = strTitle
        Dim strGrade_Data As String = strGrade
        ' strGender holds the language used below: D for German (the default), E for English, F
        ' for French. intGender_U is the grammatical gender, where 1 means female.
        Dim strGender As String = "D"
        Dim intGender_U As Integer = 0 '0 = männlich, 1 = weiblich

        Dim objTitle As clsTitleInfo = Nothing
        Dim objGrade As clsGradeInfo = Nothing

        ' Titles whose forms are empty, such as Rechtsanwalt, print no title at all but keep
        ' grade, name and salutation. Titles mapped to a Hoheit or Majestät form hide grade, name
        ' and salutation.
        Dim objTitleDic As New Dictionary(Of String, clsTitleInfo) From
            {
                {"Professor", New clsTitleInfo("Professor", "Professorin", False, True, True)},
                {"Rechtsanwalt", New clsTitleInfo("", "", True, True, True)},
                {"Notar", New clsTitleInfo("", "", True, True, True)},
                {"Direktor", New clsTitleInfo("Direktor", "Direktorin", False, False, True)},
                {"Vorstandsdirektor", New clsTitleInfo("Vorstandsdirektor", "Vorstandsdirektorin", False, False, True)},
                {"Generaldirektor", New clsTitleInfo("Generaldirektor", "Generaldirektorin", False, False, True)},
                {"Kommerzialrat", New clsTitleInfo("Kommerzialrat", "Kommerzialrätin", False, False, True)},
                {"Bezirkshauptmann", New clsTitleInfo("Bezirkshauptmann", "Bezirkshauptfrau", False, False, True)},
                {"Landeshauptmann", New clsTitleInfo("Landeshauptmann", "Landeshauptfrau", False, False, True)},
                {"Landrat", New clsTitleInfo("Landrat", "Landrätin", False, False, True)},
                {"Regierungsrat", New clsTitleInfo("Regierungsrat", "Regierungsrätin", False, False, True)},
                {"Stadtpräsident", New clsTitleInfo("Stadtpräsident", "Stadtpräsidentin", False, False, True)},
                {"Bürgermeister", New clsTitleInfo("Bürgermeister", "Bürgermeisterin", False, False, True)},
                {"Oberbürgermeister", New clsTitleInfo("Oberbürgermeister", "Oberbürgermeisterin", False, False, True)},
                {"Abgeordneter", New clsTitleInfo("Abgeordneter", "Abgeordnete", False, False, True)},
                {"Staatssekretär", New clsTitleInfo("Staatssekretär", "Staatssekretärin", False, False, True)},
                {"Senator", New clsTitleInfo("Senator", "Senatorin", False, False, True)},
                {"Minister", New clsTitleInfo("Minister", "Ministerin", False, False, True)},
                {"Ministerpräsident", New clsTitleInfo("Ministerpräsident", "Ministerpräsidentin", False, False, True)},
                {"Regierungspräsident", New clsTitleInfo("Regierungspräsident", "Regierungspräsidentin", False, False, True)},
                {"Bundeskanzler", New clsTitleInfo("Bundeskanzler", "Bundeskanzlerin", False, False, True)},
                {"Bundespräsident", New clsTitleInfo("Bundespräsident", "Bundespräsidentin", False, False, True)},
                {"Ritter", New clsTitleInfo("", "", True, True, True)},
                {"Edler", New clsTitleInfo("", "", True, True, True)},
                {"Freiherr", New clsTitleInfo("Freiherr", "Freifrau", False, True, False)},
                {"Baron", New clsTitleInfo("Baron", "Baronin", False, True, False)},
                {"Graf", New clsTitleInfo("Graf", "Gräfin", False, True, False)},
                {"Fürst", New clsTitleInfo("Hoheit", "Hoheit", False, False, False)},
                {"Markgraf", New clsTitleInfo("Hoheit", "Hoheit", False, False, False)},
                {"Pfalzgraf", New clsTitleInfo("Hoheit", "Hoheit", False, False, False)},
                {"Landgraf", New clsTitleInfo("Hoheit", "Hoheit", False, False, False)},
                {"Herzog", New clsTitleInfo("Hoheit", "Hoheit", False, False, False)},
                {"Kurfürst", New clsTitleInfo("Königliche Hoheit", "Königliche Hoheit", False, False, False)},
                {"Großherzog", New clsTitleInfo("Königliche Hoheit", "Königliche Hoheit", False, False, False)},
                {"Erzherzog", New clsTitleInfo("Kaiserliche und Königliche Hoheit", "Kaiserliche und Königliche Hoheit", False, False, False)},
                {"König", New clsTitleInfo("Königliche Majestät", "Königliche Majestät", False, False, False)},
                {"Kaiser", New clsTitleInfo("Kaiserliche Majestät", "Kaiserliche Majestät", False, False, False)}
        }

        Dim objGradeDic As New Dictionary(Of String, clsGradeInfo) From
            {
                {"Dr.", New clsGradeInfo("Dr.", "Dr.")}
        }

        ' The first pass picks the language. The second sets the female gender and turns "Herrn"
        ' and "Hr." into "Herr", so the word fits inside the sentence.
        Select Case strSalutationData
            Case "Mr.", "Mrs.", "Ms."
                strGender = "E"
            Case "M.", "Monsieur", "Madame", "Mme"
                strGender = "F"
        End Select

        Select Case strSalutationData
            Case "Frau", "Frl.", "Mrs.", "Ms.", "Madame", "Mme"
                intGender_U = 1
            Case "Herrn", "Hr."
                strSalutationData = "Herr"
        End Select

        strLetterSalutationName = strSalutationData

        ' An unknown title is printed as entered, with grade, name and salutation all allowed.
        If objTitleDic.ContainsKey(strTitle_Data) Then
            objTitle = objTitleDic.Item(strTitle_Data)

            If strGender = "D" AndAlso intGender_U = 0 Then
                strTitle_Data = objTitle.Title_Male
            Else
                strTitle_Data = objTitle.Title_Female
            End If
        Else
            objTitle = New clsTitleInfo(strTitle_Data, strTitle_Data, True, True, True)
        End If

        ' A title form that already contains Herr or Frau, such as Freiherr, Freifrau or
        ' Landeshauptfrau, would double the form of address, so the salutation word is dropped.
        ' Example: "Herr", "Freiherr", "Muster" gives "Sehr geehrter Freiherr Muster,".
        If strTitle_Data.ToLower.Contains("herr") OrElse strTitle_Data.ToLower.Contains("frau") Then
            strLetterSalutationName = String.Empty
        End If

        ' Any grade starting with "Dr.", such as "Dr. med.", is reduced to "Dr." before the grade
        ' lookup.
        If strGrade_Data.StartsWith("Dr.") Then
            strGrade_Data = "Dr."
        End If

        If objGradeDic.ContainsKey(strGrade_Data) Then
            objGrade = objGradeDic.Item(strGrade_Data)

            If strGender = "D" AndAlso intGender_U = 0 Then
                strGrade_Data = objGrade.Grade_Male
            Else
                strGrade_Data = objGrade.Grade_Female
            End If
        End If

        Select Case strGender
            Case "E"
                ' English form, where a title or grade replaces the salutation word. Example:
                ' "Mr." with no title and last name "Smith" gives "Dear Mr. Smith,". A missing
                ' salutation or last name gives "Dear Sir or Madam,".
                If strSalutationData.Length > 0 And strLastName.Length > 0 Then
                    If (strTitle_Data & strGrade_Data).Length > 0 Then
                        strLetterSalutationName = String.Empty
                    End If
                    strResult = "Dear" & IIf(strLetterSalutationName.Length > 0 AndAlso objTitle.WithSalutation, " " & strLetterSalutationName, "") & IIf((strTitle_Data.Length > 0), " " & strTitle_Data, "") & IIf(strGrade_Data.Length > 0 AndAlso objTitle.WithGrade, " " & strGrade_Data, "") & IIf(strLastName.Length > 0 AndAlso objTitle.WithName AndAlso objConnector.Settings.OldLetterAddressFormat = False, " " & strLastName, "") & IIf(objConnector.Settings.OldLetterAddressFormat = True, "", ",")
                Else
                    strResult = "Dear Sir or Madam" & IIf(objConnector.Settings.OldLetterAddressFormat = True, "", ",")
                End If
            Case "F"
                If strSalutationData.Length > 0 Then
                    ' The French form prints only Monsieur or Madame, never the name or the title.
                    strResult = IIf(intGender_U = 0, "Monsieur", "Madame") & IIf(objConnector.Settings.OldLetterAddressFormat = True, "", ",")
                Else
                    strResult = "Madame, Monsieur" & IIf(objConnector.Settings.OldLetterAddressFormat = True, "", ",")
                End If
            Case Else
                ' German form. The r that turns "geehrte" into "geehrter" is added only for male
                ' contacts whose title lets at least one part show. Example: "Herr", "Herzog",
                ' "Muster" prints Hoheit with every flag off, so the line is "Sehr geehrte
                ' Hoheit,". "Frau", "Graf", "Muster" gives "Sehr geehrte Gräfin Muster,".
                If strSalutationData.Length > 0 And strLastName.Length > 0 Then
                    strResult = "Sehr geehrte" & IIf(intGender_U = 0 AndAlso (objTitle.WithGrade OrElse objTitle.WithName OrElse objTitle.WithSalutation), "r", "") & IIf(strLetterSalutationName.Length > 0 AndAlso objTitle.WithSalutation, " " & strLetterSalutationName, "") & IIf((strTitle_Data.Length > 0), " " & strTitle_Data, "") & IIf(strGrade_Data.Length > 0 AndAlso objTitle.WithGrade, " " & strGrade_Data, "") & IIf(strLastName.Length > 0 AndAlso objTitle.WithName AndAlso objConnector.Settings.OldLetterAddressFormat = False, " " & strLastName, "") & IIf(objConnector.Settings.OldLetterAddressFormat = True, "", ",")
                Else
                    ' Fallback when either the salutation word or the last name is empty.
                    strResult = "Sehr geehrte Damen und Herren" & IIf(objConnector.Settings.OldLetterAddressFormat = True, "", ",")
                End If
        End Select

        Return strResult
    End Function

    ''' <summary>
    ''' Gives the given user an abo row for the person unless one already exists, so calling it
    ''' twice creates no duplicate. TimeStamp must already be an SQL literal; Save passes
    ''' SQL_TimeStamp. UserName is turned into a literal once and reused for the creator, last user
    ''' and user name columns.
    ''' </summary>
    Private Sub Abo_Person_Create(ByVal TimeStamp As String, ByVal UserName As String)
        UserName = objConnector.objDb.GetSQLValue(UserName, strTABLE_ABOS, "ERFUSER")
        Dim strSQL As String = "IF NOT EXISTS (SELECT [SID]" &
                               "                FROM [" & strTABLE_ABOS & "]" &
                               "               WHERE ([RECID_PERSONEN] = " & objConnector.objDb.GetSQLValue(strSID_Person, strTABLE_ABOS, "RECID_PERSONEN", False) & ")" &
                               "                 AND ([CRMUSERNAME] = " & UserName & "))" &
                               "    INSERT INTO [" & strTABLE_ABOS & "]" &
                               "          ([SID]" &
                               "          ,[ERFDAT]" &
                               "          ,[ERFUSER]" &
                               "          ,[LASTDAT]" &
                               "          ,[LASTUSER]" &
                               "          ,[RECID_PERSONEN]" &
                               "          ,[CRMUSERNAME])" &
                               "    VALUES (" & objConnector.objDb.GetSQLValue(objConnector.objDb.New_RowGUID, strTABLE_ABOS, "SID") &
                               "          ," & TimeStamp &
                               "          ," & UserName &
                               "          ," & TimeStamp &
                               "          ," & UserName &
                               "          ," & objConnector.objDb.GetSQLValue(strSID_Person, strTABLE_ABOS, "RECID_PERSONEN", False) &
                               "          ," & UserName & ")"

        objConnector.objDb.Execute_Command(strSQL)
    End Sub

    ''' <summary>
    ''' Deletes the person's abo rows. With DeleteAllAbos False only the given user's row goes; Save
    ''' passes True only after the person row itself was deleted.
    ''' </summary>
    Private Sub Abo_Person_Remove(ByVal UserName As String, ByVal DeleteAllAbos As Boolean)
        UserName = objConnector.objDb.GetSQLValue(UserName, strTABLE_ABOS, "CRMUSERNAME")
        Dim strSQL As String = "DELETE " &
                               " FROM [" & strTABLE_ABOS & "]" &
                               " WHERE ([RECID_PERSONEN] = " & objConnector.objDb.GetSQLValue(strSID_Person, strTABLE_ABOS, "RECID_PERSONEN", False) & ")"
        If DeleteAllAbos = False Then
            strSQL &= "   AND ([CRMUSERNAME] = " & UserName & ")"
        End If

        objConnector.objDb.Execute_Command(strSQL)
    End Sub

    ''' <summary>
    ''' Company counterpart of Abo_Person_Create, keyed by the abo column named in
    ''' strABOS_SID_Firma.
    ''' </summary>
    Private Sub Abo_Company_Create(ByVal TimeStamp As String, ByVal UserName As String)
        UserName = objConnector.objDb.GetSQLValue(UserName, strTABLE_ABOS, "CRMUSERNAME")
        Dim strSQL As String = "IF NOT EXISTS (SELECT [SID]" &
                               "                FROM [" & strTABLE_ABOS & "]" &
                               "               WHERE ([" & strABOS_SID_Firma & "] = " & objConnector.objDb.GetSQLValue(strSID_Company, strTABLE_ABOS, strABOS_SID_Firma, False) & ")" &
                               "                 AND ([CRMUSERNAME] = " & UserName & ")) BEGIN" &
                               "   INSERT INTO [" & strTABLE_ABOS & "]" &
                               "          ([SID]" &
                               "          ,[ERFDAT]" &
                               "          ,[ERFUSER]" &
                               "          ,[LASTDAT]" &
                               "          ,[LASTUSER]" &
                               "          ,[" & strABOS_SID_Firma & "]" &
                               "          ,[CRMUSERNAME])" &
                               "    VALUES (" & objConnector.objDb.GetSQLValue(objConnector.objDb.New_RowGUID, strTABLE_ABOS, "SID") &
                               "          ," & TimeStamp &
                               "          ," & UserName &
                               "          ," & TimeStamp &
                               "          ," & UserName &
                               "          ," & objConnector.objDb.GetSQLValue(strSID_Company, strTABLE_ABOS, strABOS_SID_Firma, False) &
                               "          ," & UserName & ")" &
                               "END"

        objConnector.objDb.Execute_Command(strSQL)
    End Sub

    ''' <summary>
    ''' Company counterpart of Abo_Person_Remove, with the same user restriction.
    ''' </summary>
    Private Sub Abo_Company_Remove(ByVal UserName As String, ByVal DeleteAllAbos As Boolean)
        UserName = objConnector.objDb.GetSQLValue(UserName, strTABLE_ABOS, "CRMUSERNAME")
        Dim strSQL As String = "DELETE " &
                               " FROM [" & strTABLE_ABOS & "]" &
                               " WHERE ([" & strABOS_SID_Firma & "] = " & objConnector.objDb.GetSQLValue(strSID_Company, strTABLE_ABOS, strABOS_SID_Firma, False) & ")"
        If DeleteAllAbos = False Then
            strSQL &= "   AND ([CRMUSERNAME] = " & UserName & ")"
        End If

        objConnector.objDb.Execute_Command(strSQL)
    End Sub

    ''' <summary>
    ''' Joins up to three name parts with single spaces, leaving out parts that are not configured
    ''' and trimming after each step, so empty parts add no blanks. Example: "Alpha ", "", "Beta"
    ''' gives "Alpha", then "Alpha" again, then "Alpha Beta". Save compares the result with the
    ''' current name to decide whether the name columns need rewriting.
    ''' </summary>
    Private Function ComposeCompanyName(ByVal Name1 As String, ByVal Name2 As String, ByVal Name3 As String) As String
        ComposeCompanyName = String.Empty

        If Name1 <> "**not used**" Then
            ComposeCompanyName = Name1.Trim
        End If

        If Name2 <> "**not used**" Then
            ComposeCompanyName &= " " & Name2.Trim
            ComposeCompanyName = ComposeCompanyName.Trim
        End If

        If Name3 <> "**not used**" Then
            ComposeCompanyName &= " " & Name3.Trim
            ComposeCompanyName = ComposeCompanyName.Trim
        End If
    End Function

    ''' <summary>
    ''' Returns the file's bytes as Base64, or "" when the column is not configured, the path is
    ''' empty or no file exists there.
    ''' </summary>
    Private Function GetPicture(ByVal PicturePath As String) As String
        GetPicture = String.Empty

        If PicturePath <> "**not used**" Then
            If PicturePath.Length > 0 AndAlso My.Computer.FileSystem.FileExists(PicturePath) Then
                GetPicture = Convert.ToBase64String(My.Computer.FileSystem.ReadAllBytes(PicturePath))
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes strPicture back to disk and returns the path for the photo column. A column that is
    ''' not configured returns the marker, which the insert and update helpers skip, and nothing is
    ''' written.
    ''' </summary>
    Private Function SetPicture(ByVal PicturePath As String, ByVal Data As String) As String
        If PicturePath <> "**not used**" Then
            If PicturePath.Length = 0 AndAlso Data.Length > 0 Then
                Dim strDir As String = objConnector.Current_PicDir

                ' A picture directory that is empty or "-" stops a file from being created, so a
                ' new picture without a stored path is not kept.
                If strDir.Length > 0 AndAlso strDir <> "-" Then
                    '--> Save picture to file
                    PicturePath = Normalize_Path(AddSlash(strDir) & IIf(strSID_Person.Length > 0, strSID_Person, IIf(strSID_Main.Length > 0, strSID_Main, Guid.NewGuid.ToString)) & ".jpg", "_")
                End If
            End If

            ' With a path, non-empty data overwrites the file. Empty data deletes the file and
            ' returns "", so the column is cleared.
            If PicturePath.Length > 0 Then
                If Data.Length > 0 Then
                    My.Computer.FileSystem.WriteAllBytes(PicturePath, Convert.FromBase64String(Data), False)
                Else
                    If My.Computer.FileSystem.FileExists(PicturePath) Then
                        My.Computer.FileSystem.DeleteFile(PicturePath)
                    End If
                    PicturePath = ""
                End If
            End If
        End If

        Return PicturePath
    End Function

    ''' <summary>
    ''' Loads the record named by Tablename, SID_Field and SID. For the person table it reads the
    ''' person row, reuses SID for the person's company reference and switches to the company table.
    ''' For any other table the arguments are taken as the company record directly. It returns True
    ''' only when every attempted read produced a row; exceptions are logged and give False.
    ''' </summary>
    Friend Function Load(ByVal Tablename As String, ByVal SID_Field As String,
                         ByVal SID As String) As Boolean
        Dim bolResult As Boolean = False
        Dim strSQL As String = String.Empty

        Try
            ' Without a syncer the folder settings used below are not available, so nothing is
            ' loaded and the result stays False.
            If objSyncer Is Nothing = False Then
                strSID_Main = SID
                objLogger.Write($"strSID_Main = '{strSID_Main}'", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                '--> load person data
                If Tablename = objConnector.Settings.Table_PERSONEN Then
                    objLogger.Write($"Loading person data...", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                    System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                    ' The key value goes through GetSQLValue; table and column names are inserted
                    ' as given.
                    strSQL = "SELECT * FROM [" & Tablename & "] WHERE ([" & SID_Field & "] = " &
                        objConnector.objDb.GetSQLValue(SID, Tablename, SID_Field) & ")"
                    ' SID is cleared here so that a person without a company reference skips the
                    ' company part further down.
                    SID = ""

                    ' Reads a single row and leaves the reader open for Save's UpdateDbValue
                    ' comparisons.
                    If objDbRecord_P.Get_QueryResult(strSQL, CommandBehavior.SingleRow) Then
                        If Not objDbRecord_P.ResultSet Is Nothing Then
                            If objDbRecord_P.ResultSet.HasRows Then
                                bolResult = objDbRecord_P.ResultSet.Read

                                ' Read returns False when no row could be fetched. The failure is
                                ' logged, the result stays False and the company part is skipped.
                                If bolResult Then       'load person data
                                    strSID_Person = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_SID).Trim
                                    SID = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_SID_Firma).Trim
                                    strLastName = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Name)
                                    strFirstName = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Vorname)
                                    strNameSuffix = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Namenszusatz)
                                    strSalutation = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Anrede)
                                    strTitle = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Titel)

                                    ' When the title column is not configured, the grade is marked
                                    ' as not configured too. Without a grade column, a title
                                    ' containing a space is split: "Prof. Dr." becomes title
                                    ' "Prof." and grade "Dr.". Save joins them again before
                                    ' writing.
                                    If strTitle <> "**not used**" Then
                                        If objConnector.Settings.PERS_Grade.Length > 0 Then
                                            strGrade = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Grade)
                                        Else
                                            If strTitle.Length > 0 AndAlso strTitle.Contains(" ") Then
                                                strGrade = strTitle.Split(" ")(1)
                                                strTitle = strTitle.Split(" ")(0)
                                            End If
                                        End If
                                    Else
                                        strGrade = "**not used**"
                                        strTitle = "**not used**"
                                    End If

                                    ' The PERS_Grad column feeds Profession, not Grade.
                                    strProfession = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Grad)
                                    strJobTitle = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Position)
                                    strDepartment = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Abteilung)
                                    strLanguage = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Sprache)
                                    strBusinessPhone_P = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Telefon)
                                    strMainPhone_P = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_HauptTelefon)
                                    strHomeTelephoneNumber = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_Telefon)
                                    strMobileTelephoneNumber = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Mobil)
                                    strCarTelephoneNumber = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_AutoTelefon)
                                    strRadioTelephoneNumber = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_FunkTelefon)
                                    strBusinessFax_P = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Telefax)
                                    strHomeFaxNumber = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_Telefax)
                                    strEmailAddress_P = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Mail)
                                    strWebpage_P = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_Web)
                                    strHomeAddressStreet = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_Strasse)
                                    strHomeAddressPostOfficeBox = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_Postfach)
                                    strHomeAddressPostalCode = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_PLZ)
                                    strHomeAddressCity = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_Ort)
                                    strHomeAddressState = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_Bundesland)
                                    strHomeAddressCountry = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_PRIV_Land)
                                    strOtherAddressStreet = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_SONST_Strasse)
                                    strOtherAddressPostOfficeBox = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_SONST_Postfach)
                                    strOtherAddressPostalCode = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_SONST_PLZ)
                                    strOtherAddressCity = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_SONST_Ort)
                                    strOtherAddressState = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_SONST_Bundesland)
                                    strOtherAddressCountry = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_SONST_Land)
                                    ' Notes pass through GetPlainText first; trailing line breaks
                                    ' are removed further down.
                                    strNotes_P = GetPlainText(GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Bemerkung))
                                    strAssistant = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_AssistentName)
                                    strAssistantPhone = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_AssistentTel)
                                    strUserField1 = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Userfield1)
                                    strUserField2 = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Userfield2)
                                    strUserField3 = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Userfield3)
                                    strUserField4 = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Userfield4)
                                    ' The photo column holds a file path, and the picture itself
                                    ' is read from that file.
                                    strPicturePath = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Foto)
                                    strPicture = GetPicture(strPicturePath)
                                    ' CDate on GetDbValue's result; a date column that is not
                                    ' configured yields 4601-01-01.
                                    datBirthday = CDate(GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Geburtstag, True))
                                    datAnniversary = CDate(GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Jahrestag, True))
                                    datLastEdit_P = CDate(GetDbValue(objDbRecord_P, objConnector.Settings.PERS_LastDat, True))

                                    ' A non-empty company reference redirects the company query to
                                    ' the company table and its key column.
                                    If SID.Length > 0 Then
                                        Tablename = objConnector.Settings.Table_FIRMEN
                                        SID_Field = objConnector.Settings.FIRM_SID
                                    End If

                                    'person categories
                                    If Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                                        If objConnector.Settings.CategoryModel = 1 Then
                                            objLogger.Write($"Loading person categories...", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                            System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                                            Dim objcRMCategorySyncer As New clsCategorySyncer("", GetcRMCategorySIDsByItem(strSID_Person, "Person"), 2)
                                            strCategories_P = objcRMCategorySyncer.OLCategories_new
                                        Else
                                            If objConnector.Settings.PERS_Kategorie.Length > 0 Then         'cRM does not support categories for persons
                                                strCategories_P = GetDbValue(objDbRecord_P, objConnector.Settings.PERS_Kategorie)
                                            End If
                                        End If
                                    End If

                                    objLogger.Write($"Person loaded: {(strFirstName & " " & strLastName).Trim}", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                    System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                Else
                                    objLogger.Write($"Failed to read person record with SID = {SID}", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                    System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If
                            Else
                                objLogger.Write($"Person with SID = {SID} not found in database", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        End If
                    Else
                        objLogger.Write($"Failed to query person from database", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                        System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                Else
                    ' Not the person table, so there is no person part and the company part runs
                    ' with the arguments as given.
                    bolResult = True
                End If

                '--> load company data
                If bolResult AndAlso SID.Length > 0 Then
                    objLogger.Write($"Loading company data...", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                    System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                    bolResult = False

                    strSQL = "SELECT * FROM [" & Tablename & "] WHERE ([" & SID_Field & "] = " &
                        objConnector.objDb.GetSQLValue(SID, Tablename, SID_Field) & ")"

                    ' The same single-row read, this time into objDbRecord_C, which Save's company
                    ' update compares against.
                    If objDbRecord_C.Get_QueryResult(strSQL, CommandBehavior.SingleRow) Then
                        If Not objDbRecord_C.ResultSet Is Nothing Then
                            If objDbRecord_C.ResultSet.HasRows Then
                                bolResult = objDbRecord_C.ResultSet.Read

                                If bolResult Then       'load company data
                                    strSID_Company = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_SID).Trim
                                    ' The three company name columns are joined into one name.
                                    strCompanyName = ComposeCompanyName(GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Firma1), GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Firma2), GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Firma3))
                                    strBusinessAddressStreet = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Strasse)
                                    strBusinessAddressPostOfficeBox = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Postfach)
                                    strBusinessAddressPostalCode = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_PLZ)
                                    strBusinessAddressCity = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Ort)
                                    strBusinessAddressState = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Bundesland)
                                    strBusinessAddressCountry = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Land)
                                    strBusinessPhone_C = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Telefon1)
                                    strBusiness2TelephoneNumber = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Telefon2)
                                    strBusinessFax_C = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Telefax1)
                                    strEmailAddress_C = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Mail)
                                    strWebpage_C = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Web)
                                    strNotes_C = GetPlainText(GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Bemerkung))
                                    datLastEdit_C = CDate(GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_LastDat, True))

                                    'company categories
                                    If Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                                        If objConnector.Settings.CategoryModel = 1 Then
                                            objLogger.Write($"Loading company categories...", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                            System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                                            ' Same category handling as for the person, keyed by
                                            ' the company SID.
                                            Dim objcRMCategorySyncer As New clsCategorySyncer("", GetcRMCategorySIDsByItem(strSID_Company, "Company"), 2)
                                            strCategories_C = objcRMCategorySyncer.OLCategories_new
                                        Else
                                            If objConnector.Settings.FIRM_Kategorie.Length > 0 Then
                                                strCategories_C = GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Kategorie)
                                            End If
                                        End If
                                    End If

                                    objLogger.Write($"Company loaded: {strCompanyName}", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                    System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                Else
                                    objLogger.Write($"Failed to read company record with SID = {SID}", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                    System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End If
                            Else
                                objLogger.Write($"Company with SID = {SID} not found in database", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                                System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End If
                        End If
                    Else
                        objLogger.Write($"Failed to query company from database", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                        System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                    End If
                End If

                '--> format person notes
                objLogger.Write($"Formatting person notes...", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                ' A text ending in CRLF is cut at its last CRLF and trimmed. Example: "A" & vbCrLf
                ' & vbCrLf is cut at index 3 to "A" & vbCrLf, and Trim leaves "A". A text that is
                ' just vbCrLf has its last CRLF at index 0 and becomes "".
                If strNotes_P.Length > 0 AndAlso strNotes_P <> "**not used**" Then
                    If strNotes_P.EndsWith(vbCrLf) Then
                        If strNotes_P.LastIndexOf(vbCrLf) < 1 Then
                            strNotes_P = ""
                        Else
                            strNotes_P = strNotes_P.Substring(0, strNotes_P.LastIndexOf(vbCrLf)).Trim
                        End If
                    End If
                End If

                '--> format company notes
                objLogger.Write($"Formatting company notes...", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                ' Same trimming for the company notes.
                If strNotes_C.Length > 0 AndAlso strNotes_C <> "**not used**" Then
                    If strNotes_C.EndsWith(vbCrLf) Then
                        If strNotes_C.LastIndexOf(vbCrLf) < 1 Then
                            strNotes_C = ""
                        Else
                            strNotes_C = strNotes_C.Substring(0, strNotes_C.LastIndexOf(vbCrLf)).Trim
                        End If
                    End If
                End If

                '--> convert country names to long
                With objConnector.Settings
                    ' These names are kept in fields because Save uses them for the reverse
                    ' conversion.
                    strCountryTable = .Table_LAND
                    strCountryShort = .LAND_kurz
                    strCountryLong = .LAND_Lang
                End With
                ' Conversion runs only when the table and both columns are configured.
                If strCountryTable.Length > 0 AndAlso strCountryShort.Length > 0 AndAlso strCountryLong.Length > 0 Then
                    objLogger.Write($"Converting to long country names...", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                    System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                    ' Each country is converted on its own; blank and unconfigured values are not
                    ' looked up.
                    If strHomeAddressCountry.Trim.Length > 0 AndAlso strHomeAddressCountry <> "**not used**" Then
                        strHomeAddressCountry = GetCountryName_Long(strHomeAddressCountry)
                    End If

                    If strOtherAddressCountry.Trim.Length > 0 AndAlso strOtherAddressCountry <> "**not used**" Then
                        strOtherAddressCountry = GetCountryName_Long(strOtherAddressCountry)
                    End If

                    If strBusinessAddressCountry.Trim.Length > 0 AndAlso strBusinessAddressCountry <> "**not used**" Then
                        strBusinessAddressCountry = GetCountryName_Long(strBusinessAddressCountry)
                    End If
                End If
            Else
                objLogger.Write($"objSyncer ist Nothing", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
            End If
        Catch ex As SqlException
            ' Any error ends the load with False. Fields filled before the error keep their
            ' values, and the readers may already be positioned.
            bolResult = False
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        Catch ex As Exception
            bolResult = False
            objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return bolResult
    End Function

    ''' <summary>
    ''' Writes the contact back when something changed: first the company side (update, insert, or
    ''' deletion when its data was emptied), then the person side, but only if the company side
    ''' succeeded. Records without a SID are inserted with new GUIDs and get an abo row for the
    ''' current user. Returns True when nothing needed writing, when the folder is read-only, or
    ''' when every executed statement succeeded.
    ''' </summary>
    Friend Function Save() As Boolean
        Dim bolResult As Boolean = False
        Dim bolCreatePerson As Boolean = False
        Dim bolCreateCompany As Boolean = False
        Dim strSQL_UP As String = String.Empty
        Dim strTMP As String = String.Empty
        Dim strHomeAddressCountrySHORT As String = String.Empty
        Dim strOtherAddressCountrySHORT As String = String.Empty
        Dim strBusinessAddressCountrySHORT As String = String.Empty

        If bolDataChanged Then
            ' The DSGVO field list is built from the configured person column names. Empty names
            ' are removed walking backwards, so RemoveAt does not shift entries still to be
            ' checked.
            If strTABLE_UNIDSGVOLOG.Trim.Length > 0 Then
                With objConnector.Settings
                    strDSGVOFields.Add(.PERS_AssistentName)
                    strDSGVOFields.Add(.PERS_AssistentTel)
                    strDSGVOFields.Add(.PERS_AutoTelefon)
                    strDSGVOFields.Add(.PERS_Foto)
                    strDSGVOFields.Add(.PERS_FunkTelefon)
                    strDSGVOFields.Add(.PERS_Geburtstag)
                    strDSGVOFields.Add(.PERS_HauptTelefon)
                    strDSGVOFields.Add(.PERS_Jahrestag)
                    strDSGVOFields.Add(.PERS_Mail)
                    strDSGVOFields.Add(.PERS_Mobil)
                    strDSGVOFields.Add(.PERS_Name)
                    strDSGVOFields.Add(.PERS_Namenszusatz)
                    strDSGVOFields.Add(.PERS_PRIV_Bundesland)
                    strDSGVOFields.Add(.PERS_PRIV_Land)
                    strDSGVOFields.Add(.PERS_PRIV_Ort)
                    strDSGVOFields.Add(.PERS_PRIV_PLZ)
                    strDSGVOFields.Add(.PERS_PRIV_Postfach)
                    strDSGVOFields.Add(.PERS_PRIV_Strasse)
                    strDSGVOFields.Add(.PERS_PRIV_Telefax)
                    strDSGVOFields.Add(.PERS_PRIV_Telefon)
                    strDSGVOFields.Add(.PERS_SONST_Bundesland)
                    strDSGVOFields.Add(.PERS_SONST_Land)
                    strDSGVOFields.Add(.PERS_SONST_Ort)
                    strDSGVOFields.Add(.PERS_SONST_PLZ)
                    strDSGVOFields.Add(.PERS_SONST_Postfach)
                    strDSGVOFields.Add(.PERS_SONST_Strasse)
                    strDSGVOFields.Add(.PERS_Telefax)
                    strDSGVOFields.Add(.PERS_Telefon)
                    strDSGVOFields.Add(.PERS_Vorname)
                End With

                For intCount As Integer = strDSGVOFields.Count - 1 To 0 Step -1
                    If strDSGVOFields.Item(intCount).Trim.Length = 0 Then
                        strDSGVOFields.RemoveAt(intCount)
                    End If
                Next
            End If

            ' TimeStamp is one local time string shared by all LastDat and ErfDat columns of this
            ' save; the helpers turn it back into a date with CDate. SQL_TimeStamp is the same
            ' moment as an SQL literal, for the abo rows.
            Dim TimeStamp As String = CStr(Now)
            Dim SQL_TimeStamp As String = objConnector.objDb.GetSQLDate(CDate(TimeStamp))
            Dim strUserName As String = objConnector.Current_cRMUser_Name

            '--> convert to shortcut country names
            If strCountryTable.Length > 0 AndAlso strCountryShort.Length > 0 AndAlso strCountryLong.Length > 0 Then
                objLogger.Write($"Converting to short country names...", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

                If strHomeAddressCountry.Trim.Length > 0 AndAlso strHomeAddressCountry <> "**not used**" Then
                    strHomeAddressCountrySHORT = GetCountryName_Short(strHomeAddressCountry)
                End If

                If strOtherAddressCountry.Trim.Length > 0 AndAlso strOtherAddressCountry <> "**not used**" Then
                    strOtherAddressCountrySHORT = GetCountryName_Short(strOtherAddressCountry)
                End If

                If strBusinessAddressCountry.Trim.Length > 0 AndAlso strBusinessAddressCountry <> "**not used**" Then
                    strBusinessAddressCountrySHORT = GetCountryName_Short(strBusinessAddressCountry)
                End If
            End If

            ' For a contact with both sides, values are moved to whichever side has a column for
            ' them, before anything is written. Only the side about to be inserted gives its
            ' values away.
            If Has_Company() AndAlso Me.Has_Person() Then
                ' The company is not in the database yet. Company values without a company column
                ' go to their person counterpart, replacing what it held. Example: with no company
                ' mail column, the company e-mail value moves to EmailAddress_P, and
                ' EmailAddress_C becomes empty.
                If strSID_Company.Length = 0 Then
                    'move company attributes to empty person attributes
                    If strBusinessPhone_C.Length > 0 AndAlso objConnector.Settings.FIRM_Telefon1.Length = 0 Then
                        strBusinessPhone_P = strBusinessPhone_C
                        strBusinessPhone_C = ""
                    End If

                    If strBusinessFax_C.Length > 0 AndAlso objConnector.Settings.FIRM_Telefax1.Length = 0 Then
                        strBusinessFax_P = strBusinessFax_C
                        strBusinessFax_C = ""
                    End If

                    If strEmailAddress_C.Length > 0 AndAlso objConnector.Settings.FIRM_Mail.Length = 0 Then
                        strEmailAddress_P = strEmailAddress_C
                        strEmailAddress_C = ""
                    End If

                    If strWebpage_C.Length > 0 AndAlso objConnector.Settings.FIRM_Web.Length = 0 Then
                        strWebpage_P = strWebpage_C
                        strWebpage_C = ""
                    End If

                    If strCategories_C.Length > 0 AndAlso objConnector.Settings.FIRM_Kategorie.Length = 0 Then
                        strCategories_P = strCategories_C
                        strCategories_C = ""
                    End If

                    If strNotes_C.Length > 0 AndAlso objConnector.Settings.FIRM_Bemerkung.Length = 0 Then
                        strNotes_P = strNotes_C
                        strNotes_C = ""
                    End If
                End If

                ' The person is not in the database yet, so person values without a person column
                ' move to the company counterpart, the reverse of the block above.
                If strSID_Person.Length = 0 Then
                    'move person attributes to empty company attributes
                    If strBusinessPhone_P.Length > 0 AndAlso objConnector.Settings.PERS_Telefon.Length = 0 Then
                        strBusinessPhone_C = strBusinessPhone_P
                        strBusinessPhone_P = ""
                    End If

                    If strBusinessFax_P.Length > 0 AndAlso objConnector.Settings.PERS_Telefax.Length = 0 Then
                        strBusinessFax_C = strBusinessFax_P
                        strBusinessFax_P = ""
                    End If

                    If strEmailAddress_P.Length > 0 AndAlso objConnector.Settings.PERS_Mail.Length = 0 Then
                        strEmailAddress_C = strEmailAddress_P
                        strEmailAddress_P = ""
                    End If

                    If strWebpage_P.Length > 0 AndAlso objConnector.Settings.PERS_PRIV_Web.Length = 0 Then
                        strWebpage_C = strWebpage_P
                        strWebpage_P = ""
                    End If

                    If strCategories_P.Length > 0 AndAlso objConnector.Settings.PERS_Kategorie.Length = 0 Then
                        strCategories_C = strCategories_P
                        strCategories_P = ""
                    End If

                    If strNotes_P.Length > 0 AndAlso objConnector.Settings.PERS_Bemerkung.Length = 0 Then
                        strNotes_C = strNotes_P
                        strNotes_P = ""
                    End If
                End If
            End If

            '--> save company
            If Has_Company() Then
                ' A read-only folder, where cRMReadOnly is not 0, skips writing the company but
                ' still counts as success.
                If Val(objSyncer.objFolderSettings.Entry("cRMReadOnly")) = 0 Then
                    Dim strCompanyName_Array As String()
                    ReDim strCompanyName_Array(2)

                    ' With a known company SID only the changed columns are updated; otherwise a
                    ' new row is inserted.
                    If strSID_Company.Length > 0 Then
                        strSQL_UP = "UPDATE [" & objConnector.Settings.Table_FIRMEN & "] " &
                                    "  SET @FIELDS WHERE ([" & objConnector.Settings.FIRM_SID & "] = " &
                                    objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_SID, False) & ")"

                        ' The name is compared as a whole first. Only when the joined stored name
                        ' differs is the new name split, and each part is then compared with its
                        ' own column.
                        If strCompanyName <> ComposeCompanyName(GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Firma1), GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Firma2), GetDbValue(objDbRecord_C, objConnector.Settings.FIRM_Firma3)) Then
                            strCompanyName_Array = Split_CompanyName(strCompanyName)

                            strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Firma1, strCompanyName_Array(0), SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Firma2, strCompanyName_Array(1), SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Firma3, strCompanyName_Array(2), SQL_FieldType.SQL_String)
                        End If

                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Strasse, strBusinessAddressStreet, SQL_FieldType.SQL_String)
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Postfach, strBusinessAddressPostOfficeBox, SQL_FieldType.SQL_String)
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_PLZ, strBusinessAddressPostalCode, SQL_FieldType.SQL_String)
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Ort, strBusinessAddressCity, SQL_FieldType.SQL_String)
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Bundesland, strBusinessAddressState, SQL_FieldType.SQL_String)
                        ' The company country is written in the short form looked up above.
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Land, strBusinessAddressCountrySHORT, SQL_FieldType.SQL_String)
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Telefon1, strBusinessPhone_C, SQL_FieldType.SQL_String)
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Mail, strEmailAddress_C, SQL_FieldType.SQL_String)

                        ' The second phone, fax, web page and notes are written only for
                        ' company-only entries, as the setters accept them only then.
                        If Me.EntryType = ContactEntryType.CompanyOnly Then
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Telefon2, strBusiness2TelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Telefax1, strBusinessFax_C, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Web, strWebpage_C, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Bemerkung, strNotes_C, SQL_FieldType.SQL_String)
                        End If

                        'company categories
                        If Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                            ' The category column is written only for CategoryModel 0 with a
                            ' configured column; model 1 stores category links separately after
                            ' the statement.
                            If objConnector.Settings.CategoryModel = 0 AndAlso objConnector.Settings.FIRM_Kategorie.Length > 0 Then
                                strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Kategorie, strCategories_C, SQL_FieldType.SQL_String)
                            End If
                        End If

                        ' LastUser and LastDat also go through UpdateDbValue, so each is set only
                        ' when it differs from the stored value.
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_LastUser, strUserName, SQL_FieldType.SQL_String)
                        strTMP &= UpdateDbValue(objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_LastDat, TimeStamp, SQL_FieldType.SQL_Date, True)

                        ' Every fragment starts with a comma, so removing the first gives a valid
                        ' SET list. Example: ",[A] = 1,[B] = 2" becomes "[A] = 1,[B] = 2". With no
                        ' fragments at all, no statement is sent.
                        If strTMP.StartsWith(",") Then
                            strTMP = strTMP.Substring(1).Trim
                        End If
                        If strTMP.Trim.Length > 0 Then
                            strSQL_UP = strSQL_UP.Replace("@FIELDS", strTMP)
                        Else
                            strSQL_UP = ""
                        End If
                    Else
                        ' Insert path. The new GUID goes into strSID_Company before any column is
                        ' added, so the person insert and its log rows can refer to it.
                        bolCreateCompany = True
                        strSID_Company = objConnector.objDb.New_RowGUID

                        ' strSQL_UP carries the column list and strTMP the VALUES list.
                        ' InsertDbValue extends both, and a closing parenthesis joins them at the
                        ' end. Example: "INSERT INTO [T] ([SID],[NAME]" & ") VALUES (sid,name" &
                        ' ")".
                        strSQL_UP = "INSERT INTO [" & objConnector.Settings.Table_FIRMEN & "]" &
                                    "      ([" & objConnector.Settings.FIRM_SID & "]"
                        strTMP = ") VALUES (" & objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_SID, False)

                        strCompanyName_Array = Split_CompanyName(strCompanyName)

                        '--> move private web data to business web entry for unknown contacts
                        If strWebpage_P.Length > 0 AndAlso objConnector.Settings.PERS_PRIV_Web.Length = 0 Then
                            strWebpage_C = strWebpage_P
                            strWebpage_P = ""
                        End If

                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Firma1, strCompanyName_Array(0), SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Firma2, strCompanyName_Array(1), SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Firma3, strCompanyName_Array(2), SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Strasse, strBusinessAddressStreet, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Postfach, strBusinessAddressPostOfficeBox, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_PLZ, strBusinessAddressPostalCode, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Ort, strBusinessAddressCity, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Bundesland, strBusinessAddressState, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Land, strBusinessAddressCountrySHORT, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Telefon1, strBusinessPhone_C, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Mail, strEmailAddress_C, SQL_FieldType.SQL_String)

                        ' Insert counterpart of the company-only rule used for the update.
                        If Me.EntryType = ContactEntryType.CompanyOnly Then
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Telefon2, strBusiness2TelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Telefax1, strBusinessFax_C, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Web, strWebpage_C, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Bemerkung, strNotes_C, SQL_FieldType.SQL_String)
                        End If

                        'company categories
                        If Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                            If objConnector.Settings.CategoryModel = 0 AndAlso objConnector.Settings.FIRM_Kategorie.Length > 0 Then
                                strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_Kategorie, strCategories_C, SQL_FieldType.SQL_String)
                            End If
                        End If

                        ' A new company gets the last user and date plus the creator user and
                        ' date, all from the same TimeStamp.
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_LastUser, strUserName, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_LastDat, TimeStamp, SQL_FieldType.SQL_Date, True)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_ErfUser, strUserName, SQL_FieldType.SQL_String)
                        strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_ErfDat, TimeStamp, SQL_FieldType.SQL_Date, True)
                        '--> cRM company reference
                        If objSyncer.UserID_C.Length > 0 Then
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_REL_Emp, objSyncer.UserID_C, SQL_FieldType.SQL_Reference)
                        End If

                        strSQL_UP &= strTMP & ")"
                    End If

                    ' An empty statement means no column changed and counts as success. A failed
                    ' statement leaves bolResult False, which skips the whole person part.
                    If strSQL_UP.Length > 0 Then
                        If objConnector.objDb.Execute_Command(strSQL_UP) Then
                            bolResult = True

                            ' Only a newly created company gets an abo row, and only after its
                            ' insert succeeded.
                            If bolCreateCompany Then
                                Abo_Company_Create(SQL_TimeStamp, strUserName)
                            End If
                        End If
                    Else
                        bolResult = True
                    End If

                    '--> company categories
                    If strSID_Company.Length > 0 AndAlso Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                        If objConnector.Settings.CategoryModel = 1 Then              'Multiple
                            Try
                                Dim objcRMCategorySyncer As New clsCategorySyncer(strCategories_C, Nothing, 1)

                                SetcRMCategorySIDsByItem(strSID_Company, "Company", objcRMCategorySyncer.cRMCategories_new)
                            Catch ex As Exception
                                objLogger.Write(ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                            End Try
                        End If
                    End If
                Else
                    bolResult = True
                End If
            ElseIf strSID_Company.Length > 0 And Me.Has_Person = False Then
                Dim bolDeleteAllCompanyAbos As Boolean = False

                Me.CompanyAboDeleted = True

                ' Deleting in the database needs DeleteTocRM to be on and the folder not to be
                ' read-only. Otherwise only the current user's abo is removed below.
                If Val(objSyncer.objFolderSettings.Entry("DeleteTocRM")) <> 0 AndAlso Val(objSyncer.objFolderSettings.Entry("cRMReadOnly")) = 0 Then
                    '--> check whether company is used by other users
                    Dim intUsers As Integer = 0
                    Dim objDbRecord As New clsSQL_Reader(objConnector.objDb)
                    ' Counts all abo rows of the company, so the message can say how many other
                    ' users still use it.
                    Dim strCMD As String = "SELECT COUNT(*) " &
                                           " FROM [" & strTABLE_ABOS & "]" &
                                           " WHERE [" & strABOS_SID_Firma & "] = " & objConnector.objDb.GetSQLValue(strSID_Company, strTABLE_ABOS, strABOS_SID_Firma, False)
                    ' The count is used only if a row came back. Otherwise intUsers stays 0 and
                    ' the single-user message is shown.
                    objDbRecord.Get_QueryResult(strCMD, CommandBehavior.SingleRow)
                    With objDbRecord
                        If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                            If .ResultSet.Read Then
                                intUsers = CInt(IsNullOrNothing(.ResultSet(0), 0))
                            End If
                        End If
                    End With
                    objDbRecord.Close()

                    '--> end
                    Dim strMsg As String = String.Empty

                    ' With more than one abo the message names the other users. Exactly two abos
                    ' insert the 000457 text for @users; more insert the 000458 text with @count
                    ' set to intUsers - 1. Example: 4 abos give @count "3".
                    If intUsers > 1 Then
                        strMsg = GetCultureString("000456").Replace("@users", IIf(intUsers > 2, GetCultureString("000458").Replace("@count", (intUsers - 1).ToString), GetCultureString("000457")))
                    Else
                        strMsg = GetCultureString("000459")
                    End If

                    ' No is the default button, so only an explicit Yes deletes.
                    If MyMsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.SystemModal,
                                GetCultureString("000460")) = Windows.Forms.DialogResult.Yes Then           'delete company data
                        Me.CompanyAboDeleted = False
                        strSQL_UP = "DELETE " &
                                    " FROM [" & objConnector.Settings.Table_FIRMEN & "] WHERE ([" & objConnector.Settings.FIRM_SID & "] = " &
                                    objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_FIRMEN, objConnector.Settings.FIRM_SID, False) & ")"

                        bolResult = objConnector.objDb.Execute_Command(strSQL_UP)

                        ' After a successful delete every user's abo is removed, and for model 1
                        ' the category links are rewritten for the deleted SID.
                        If bolResult Then
                            bolDeleteAllCompanyAbos = True

                            '--> company categories
                            If strCategories_C.Length > 0 AndAlso objConnector.Settings.CategoryModel = 1 AndAlso Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                                Try
                                    Dim objcRMCategorySyncer As New clsCategorySyncer(strCategories_C, Nothing, 1)

                                    SetcRMCategorySIDsByItem(strSID_Company, "Company", objcRMCategorySyncer.cRMCategories_new)
                                Catch Ex As Exception
                                    objLogger.Write(Ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End Try
                            End If
                        End If

                        ' Cleared whether or not the delete succeeded, so the person handling
                        ' below sees no company SID.
                        strSID_Company = ""
                    Else
                        ' Answering No keeps the company row. The save still succeeds and only the
                        ' current user's abo goes.
                        bolResult = True
                    End If
                Else
                    bolResult = True
                End If

                'delete abos
                Abo_Company_Remove(strUserName, bolDeleteAllCompanyAbos)
            Else
                ' No company data and no company SID, so there is nothing to do on the company
                ' side.
                bolResult = True
            End If

            '--> save person
            If bolResult Then
                If Has_Person() Then
                    If Val(objSyncer.objFolderSettings.Entry("cRMReadOnly")) = 0 Then
                        ' Without a grade column, the grade is folded back into the title,
                        ' reversing Load's split: "Prof." and "Dr." give "Prof. Dr.". An empty
                        ' grade leaves the title as it is.
                        If objConnector.Settings.PERS_Grade.Length = 0 Then
                            strTitle = (strTitle & " " & strGrade).Trim
                        End If

                        If strSID_Person.Length > 0 Then
                            strSQL_UP = "UPDATE [" & objConnector.Settings.Table_PERSONEN & "] " &
                                        "  SET @FIELDS WHERE ([" & objConnector.Settings.PERS_SID & "] = " &
                                        objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & ")"

                            ' The company reference is set directly, not through UpdateDbValue. It
                            ' carries the company SID, or NULL when the contact has no company any
                            ' more.
                            If objConnector.Settings.PERS_SID_Firma.Length > 0 Then
                                If strSID_Company.Length > 0 Then
                                    strTMP = ",[" & objConnector.Settings.PERS_SID_Firma & "] = " &
                                          objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma, False)
                                Else
                                    strTMP = ",[" & objConnector.Settings.PERS_SID_Firma & "] = NULL"
                                End If
                            End If

                            ' Each column goes through UpdateDbValue, which also queues DSGVO log
                            ' rows for the listed fields.
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Name, strLastName, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Vorname, strFirstName, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Namenszusatz, strNameSuffix, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Anrede, strSalutation, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Titel, strTitle, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Grade, strGrade, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Grad, strProfession, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Position, strJobTitle, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Abteilung, strDepartment, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Sprache, strLanguage, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Telefon, strBusinessPhone_P, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_HauptTelefon, strMainPhone_P, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Telefon, strHomeTelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Mobil, strMobileTelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_AutoTelefon, strCarTelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_FunkTelefon, strRadioTelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Telefax, strBusinessFax_P, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Telefax, strHomeFaxNumber, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Mail, strEmailAddress_P, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Web, strWebpage_P, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Strasse, strHomeAddressStreet, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Postfach, strHomeAddressPostOfficeBox, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_PLZ, strHomeAddressPostalCode, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Ort, strHomeAddressCity, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Bundesland, strHomeAddressState, SQL_FieldType.SQL_String)
                            ' The person's private and other countries are written in the short
                            ' form looked up earlier.
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Land, strHomeAddressCountrySHORT, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Strasse, strOtherAddressStreet, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Postfach, strOtherAddressPostOfficeBox, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_PLZ, strOtherAddressPostalCode, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Ort, strOtherAddressCity, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Bundesland, strOtherAddressState, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Land, strOtherAddressCountrySHORT, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_AssistentName, strAssistant, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_AssistentTel, strAssistantPhone, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Userfield1, strUserField1, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Userfield2, strUserField2, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Userfield3, strUserField3, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Userfield4, strUserField4, SQL_FieldType.SQL_String)
                            ' SetPicture runs while the statement is being built, so the picture
                            ' file is already written or deleted before the UPDATE is sent.
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Foto, SetPicture(strPicturePath, strPicture), SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Geburtstag, datBirthday, SQL_FieldType.SQL_Date)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Jahrestag, datAnniversary, SQL_FieldType.SQL_Date)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_LastUser, strUserName, SQL_FieldType.SQL_String)
                            strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_LastDat, TimeStamp, SQL_FieldType.SQL_Date, True)

                            If Me.EntryType <> ContactEntryType.CompanyOnly Then
                                strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Bemerkung, strNotes_P, SQL_FieldType.SQL_String)
                            End If

                            'person categories
                            If Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                                If objConnector.Settings.CategoryModel = 0 AndAlso objConnector.Settings.PERS_Kategorie.Length > 0 Then         'cRM does not support categories for persons
                                    strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Kategorie, strCategories_P, SQL_FieldType.SQL_String)
                                End If
                            End If

                            ' On update the letter salutation is rewritten only when its column is
                            ' configured, AlwaysRefreshLetterAddress is set and LastName,
                            ' Salutation, Title or Grade changed. On insert it is always written
                            ' when the column is configured.
                            If objConnector.Settings.PERS_Briefanrede.Trim.Length > 0 AndAlso objConnector.Settings.AlwaysRefreshLetterAddress AndAlso bolLetterAddressDataChanged Then
                                strTMP &= UpdateDbValue(objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Briefanrede, GetLetterAddress(), SQL_FieldType.SQL_String)
                            End If

                            ' Same leading-comma removal and empty-statement rule as for the
                            ' company update.
                            If strTMP.StartsWith(",") Then
                                strTMP = strTMP.Substring(1).Trim
                            End If
                            If strTMP.Trim.Length > 0 Then
                                strSQL_UP = strSQL_UP.Replace("@FIELDS", strTMP)
                            Else
                                strSQL_UP = ""
                            End If
                        Else
                            ' A new person gets its GUID before any column is added, so SetPicture
                            ' can name the file after it and the DSGVO log rows can reference it.
                            bolCreatePerson = True
                            strSID_Person = objConnector.objDb.New_RowGUID

                            strSQL_UP = "INSERT INTO [" & objConnector.Settings.Table_PERSONEN & "]" &
                                        "      ([" & objConnector.Settings.PERS_SID & "]"
                            strTMP = ") VALUES (" & objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False)

                            ' The company reference is added only when there is a company;
                            ' otherwise the column is left out of the INSERT.
                            If objConnector.Settings.PERS_SID_Firma.Length > 0 AndAlso strSID_Company.Length > 0 Then
                                strSQL_UP &= ",[" & objConnector.Settings.PERS_SID_Firma & "]"
                                strTMP &= "," & objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma, False)
                            End If

                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Name, strLastName, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Vorname, strFirstName, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Namenszusatz, strNameSuffix, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Anrede, strSalutation, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Titel, strTitle, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Grade, strGrade, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Grad, strProfession, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Position, strJobTitle, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Abteilung, strDepartment, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Sprache, strLanguage, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Telefon, strBusinessPhone_P, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_HauptTelefon, strMainPhone_P, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Telefon, strHomeTelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Mobil, strMobileTelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_AutoTelefon, strCarTelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_FunkTelefon, strRadioTelephoneNumber, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Telefax, strBusinessFax_P, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Telefax, strHomeFaxNumber, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Mail, strEmailAddress_P, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Web, strWebpage_P, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Strasse, strHomeAddressStreet, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Postfach, strHomeAddressPostOfficeBox, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_PLZ, strHomeAddressPostalCode, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Ort, strHomeAddressCity, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Bundesland, strHomeAddressState, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_PRIV_Land, strHomeAddressCountrySHORT, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Strasse, strOtherAddressStreet, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Postfach, strOtherAddressPostOfficeBox, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_PLZ, strOtherAddressPostalCode, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Ort, strOtherAddressCity, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Bundesland, strOtherAddressState, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SONST_Land, strOtherAddressCountrySHORT, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_AssistentName, strAssistant, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_AssistentTel, strAssistantPhone, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Userfield1, strUserField1, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Userfield2, strUserField2, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Userfield3, strUserField3, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Userfield4, strUserField4, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Foto, SetPicture(strPicturePath, strPicture), SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Geburtstag, datBirthday, SQL_FieldType.SQL_Date)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Jahrestag, datAnniversary, SQL_FieldType.SQL_Date)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_LastUser, strUserName, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_LastDat, TimeStamp, SQL_FieldType.SQL_Date, True)

                            If Me.EntryType <> ContactEntryType.CompanyOnly Then
                                strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Bemerkung, strNotes_P, SQL_FieldType.SQL_String)
                            End If

                            If objConnector.Settings.PERS_Briefanrede.Trim.Length > 0 Then
                                strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Briefanrede, GetLetterAddress(), SQL_FieldType.SQL_String)
                            End If

                            'person categories
                            If Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                                If objConnector.Settings.CategoryModel = 0 AndAlso objConnector.Settings.PERS_Kategorie.Length > 0 Then         'cRM does not support categories for persons
                                    strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_Kategorie, strCategories_P, SQL_FieldType.SQL_String)
                                End If
                            End If

                            ' The creator user and date are written only when the person is
                            ' inserted.
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_ErfUser, strUserName, SQL_FieldType.SQL_String)
                            strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_ErfDat, TimeStamp, SQL_FieldType.SQL_Date, True)
                            '--> cRM person reference
                            If objSyncer.UserID_P.Length > 0 Then
                                ' A non-empty UserID_P from the syncer is stored as the person's
                                ' employee reference.
                                strTMP &= InsertDbValue(strSQL_UP, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_REL_Emp, objSyncer.UserID_P, SQL_FieldType.SQL_Reference)
                            End If

                            strSQL_UP &= strTMP & ")"
                        End If

                        ' An empty statement counts as success, as on the company side.
                        If strSQL_UP.Length > 0 Then
                            If objConnector.objDb.Execute_Command(strSQL_UP) Then
                                bolResult = True

                                ' Only a newly inserted person gets an abo row for the current
                                ' user.
                                If bolCreatePerson Then
                                    Abo_Person_Create(SQL_TimeStamp, strUserName)
                                End If
                            End If
                        Else
                            bolResult = True
                        End If

                        '--> person categories
                        If strSID_Person.Length > 0 AndAlso Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                            If objConnector.Settings.CategoryModel = 1 Then              'Multiple
                                Try
                                    Dim objcRMCategorySyncer As New clsCategorySyncer(strCategories_P, Nothing, 1)

                                    SetcRMCategorySIDsByItem(strSID_Person, "Person", objcRMCategorySyncer.cRMCategories_new)
                                Catch Ex As Exception
                                    objLogger.Write(Ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                End Try
                            End If
                        End If
                    Else
                        bolResult = True
                    End If
                ElseIf strSID_Person.Length > 0 Then
                    Dim bolDeleteAllPersonAbos As Boolean = False

                    If Val(objSyncer.objFolderSettings.Entry("DeleteTocRM")) <> 0 AndAlso Val(objSyncer.objFolderSettings.Entry("cRMReadOnly")) = 0 Then
                        '--> check whether person is used by other users
                        Dim intUsers As Integer = 0
                        Dim objDbRecord As New clsSQL_Reader(objConnector.objDb)
                        ' Counts every user's abo for the person, so the message can name the
                        ' others.
                        Dim strCMD As String = "SELECT COUNT(*) " &
                                               " FROM [" & strTABLE_ABOS & "]" &
                                               " WHERE [RECID_PERSONEN] = " & objConnector.objDb.GetSQLValue(strSID_Person, strTABLE_ABOS, "RECID_PERSONEN", False)
                        objDbRecord.Get_QueryResult(strCMD, CommandBehavior.SingleRow)
                        With objDbRecord
                            If Not .ResultSet Is Nothing AndAlso .ResultSet.HasRows Then
                                If .ResultSet.Read Then
                                    intUsers = CInt(IsNullOrNothing(.ResultSet(0), 0))
                                End If
                            End If
                        End With
                        objDbRecord.Close()

                        '--> end
                        Dim strMsg As String = String.Empty

                        If intUsers > 1 Then
                            strMsg = GetCultureString("000461").Replace("@users", IIf(intUsers > 2, GetCultureString("000458").Replace("@count", (intUsers - 1).ToString), GetCultureString("000457")))
                        Else
                            strMsg = GetCultureString("000462")
                        End If

                        If MyMsgBox(strMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.SystemModal,
                                    GetCultureString("000463")) = Windows.Forms.DialogResult.Yes Then           'delete person data
                            ' With a DSGVO log table the deletion runs as one T-SQL batch inside a
                            ' transaction. Communication rows are moved to the company, or deleted
                            ' when there is none. A log row with field ALLE is written, and then
                            ' the person is deleted and checked. Any error rolls everything back
                            ' and raises error 50001, so the batch fails as a whole.
                            If strTABLE_UNIDSGVOLOG.Trim.Length > 0 Then
                                strSQL_UP = "BEGIN TRY" & vbLf &
                                            "	BEGIN TRANSACTION;" & vbLf & vbLf &
                                            "	DECLARE @SID_P uniqueidentifier;" & vbLf &
                                            "	DECLARE @SID_F uniqueidentifier;" & vbLf &
                                            "	DECLARE @USERNAME nvarchar(20);" & vbLf &
                                            "	DECLARE @GRUND nvarchar(4000);" & vbLf & vbLf &
                                            "	SET @SID_P = " & objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & ";" & vbLf &
                                            "	SET @SID_F = " & objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma, False) & ";" & vbLf &
                                            "	SET @USERNAME = " & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 20) & ";" & vbLf & vbLf &
                                            "	IF (@SID_F IS NOT NULL)" & vbLf &
                                            "		BEGIN" & vbLf &
                                            "			UPDATE [dbo].[" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbLf &
                                            "			   SET [" & objConnector.Settings.KOMM_SID_Firma & "] = @SID_F" & vbLf &
                                            "			 WHERE ([" & objConnector.Settings.KOMM_SID_Pers & "] = @SID_P)" & vbLf &
                                            "			   AND ([" & objConnector.Settings.KOMM_SID_Firma & "] IS NULL);" & vbLf & vbLf &
                                            "			UPDATE [dbo].[" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbLf &
                                            "			   SET [" & objConnector.Settings.KOMM_SID_Pers & "] = NULL" & vbLf &
                                            "			 WHERE ([" & objConnector.Settings.KOMM_SID_Pers & "] = @SID_P);" & vbLf &
                                            "		END" & vbLf &
                                            "	ELSE" & vbLf &
                                            "		DELETE" & vbLf &
                                            "		  FROM [dbo].[" & objConnector.Settings.Table_KOMMUNIKATION & "]" & vbLf &
                                            "		 WHERE ([" & objConnector.Settings.KOMM_SID_Pers & "] = @SID_P);" & vbLf & vbLf &
                                            "	CREATE TABLE #tmpDelPers" & vbLf &
                                            "		([SID_PERSONEN] uniqueidentifier NOT NULL);" & vbLf & vbLf &
                                            "	INSERT INTO #tmpDelPers" & vbLf &
                                            "		([SID_PERSONEN])" & vbLf &
                                            "	VALUES" & vbLf &
                                            "		(@SID_P);" & vbLf & vbLf

                                If strTABLE_UNIDSGVOLOG = "PERSONENÄNDERUNGEN" Then
                                    strSQL_UP &=
                                                    "	INSERT INTO [dbo].[PERSONENÄNDERUNGEN]" & vbLf &
                                                    "			   ([SID_PERSONENÄNDERUNGEN]" & vbLf &
                                                    "			   ,[RECID_PERSONEN]" & vbLf &
                                                    "			   ,[RECID_ADRESSEN]" & vbLf &
                                                    "			   ,[DATUM]" & vbLf &
                                                    "			   ,[CRMUSERNAME]" & vbLf &
                                                    "			   ,[FELD]" & vbLf &
                                                    "			   ,[ALTER_WERT]" & vbLf &
                                                    "			   ,[NEUER_WERT]" & vbLf &
                                                    "			   ,[ÄNDERUNGSGRUND]" & vbLf &
                                                    "			   ,[HERKUNFT])" & vbLf &
                                                    "		 VALUES" & vbLf &
                                                    "			   (newid()" & vbLf &
                                                    "			   ,@SID_P" & vbLf &
                                                    "			   ,@SID_F" & vbLf &
                                                    "			   ,getdate()" & vbLf &
                                                    "			   ,@USERNAME" & vbLf &
                                                    "			   ,'ALLE'" & vbLf &
                                                    "			   ,NULL" & vbLf &
                                                    "			   ,'Datensatz gelöscht'" & vbLf &
                                                    "			   ,'Löschung in Outlook'" & vbLf &
                                                    "			   ,'Outlook');" & vbLf
                                Else
                                    strSQL_UP &= "INSERT INTO [dbo].[uni_DSGVO_Log]" & vbLf &
                                                    "           ([SID_uni_DSGVO_Log]" & vbLf &
                                                    "           ,[TABELLE]" & vbLf &
                                                    "           ,[ANSICHT]" & vbLf &
                                                    "           ,[RECID_uni_DSGVO_Center]" & vbLf &
                                                    "           ,[RECID_PERSONEN]" & vbLf &
                                                    "           ,[RECID_FIRMEN]" & vbLf &
                                                    "           ,[DATUM]" & vbLf &
                                                    "           ,[CRMUSERNAME]" & vbLf &
                                                    "           ,[FELD]" & vbLf &
                                                    "           ,[ALTER_WERT]" & vbLf &
                                                    "           ,[NEUER_WERT]" & vbLf &
                                                    "           ,[ÄNDERUNGSGRUND]" & vbLf &
                                                    "           ,[HERKUNFT])" & vbLf &
                                                    "     VALUES" & vbLf &
                                                    "           (newid()" & vbLf &
                                                    "           ," & objConnector.objDb.GetSQLString(objConnector.Settings.Table_PERSONEN, 128) & vbLf &
                                                    "           ," & objConnector.objDb.GetSQLString(objConnector.Settings.cRM_PersonView, 30) & vbLf &
                                                    "           ,(SELECT TOP 1 [SID_uni_DSGVO_Center] FROM [dbo].[uni_DSGVO_Center])" & vbLf &
                                                    "           ," & objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & vbLf &
                                                    "           ," & objConnector.objDb.GetSQLValue(strSID_Company, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID_Firma, False) & vbLf &
                                                    "           ,getdate()" & vbLf &
                                                    "           ," & objConnector.objDb.GetSQLString(objConnector.Current_cRMUser_Name, 20) & vbLf &
                                                    "           ,'ALLE'" & vbLf &
                                                    "           ,NULL" & vbLf &
                                                    "           ,'Datensatz gelöscht'" & vbLf &
                                                    "           ,'Löschung in Outlook'" & vbLf &
                                                    "           ,'Outlook')" & vbLf
                                End If

                                ' The delete goes through the temporary table and is then checked.
                                ' If the person row still exists, error 50002 is raised inside the
                                ' TRY, and the CATCH turns it into a rollback.
                                strSQL_UP &= vbLf &
                                             "	DELETE" & vbLf &
                                             "	  FROM [dbo].[" & objConnector.Settings.Table_PERSONEN & "]" & vbLf &
                                             "	 WHERE ([" & objConnector.Settings.Table_PERSONEN & "].[" & objConnector.Settings.PERS_SID & "] IN (SELECT t.[SID_PERSONEN]" & vbLf &
                                             "											FROM #tmpDelPers t" & vbLf &
                                             "										 )" & vbLf &
                                             "		   );" & vbLf & vbLf &
                                             "	IF EXISTS(SELECT 1" & vbLf &
                                             "				FROM [dbo].[" & objConnector.Settings.Table_PERSONEN & "]" & vbLf &
                                             "			   WHERE ([" & objConnector.Settings.PERS_SID & "] IN (SELECT [SID_PERSONEN]" & vbLf &
                                             "										   FROM  #tmpDelPers" & vbLf &
                                             "										)" & vbLf &
                                             "					 )" & vbLf &
                                             "			 )" & vbLf &
                                             "		THROW 50002, N'Löschfehler', 1;" & vbLf & vbLf &
                                             "	DROP TABLE  #tmpDelPers;" & vbLf & vbLf &
                                             "	COMMIT TRANSACTION;" & vbLf &
                                             "END TRY" & vbLf &
                                             "BEGIN CATCH" & vbLf &
                                             "	ROLLBACK TRANSACTION;" & vbLf &
                                             "	THROW 50001, N'Personenlöschung fehlgeschlagen', 1;" & vbLf &
                                             "END CATCH"
                            Else
                                ' Without a log table, a plain DELETE removes only the person row
                                ' and leaves the communication rows untouched.
                                strSQL_UP = "DELETE " &
                                            " FROM [" & objConnector.Settings.Table_PERSONEN & "]" &
                                            " WHERE ([" & objConnector.Settings.PERS_SID & "] = " & objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & ")"
                            End If

                            bolResult = objConnector.objDb.Execute_Command(strSQL_UP)

                            ' After a successful delete every user's abo for the person is
                            ' removed, and for model 1 the category links are rewritten.
                            If bolResult Then
                                bolDeleteAllPersonAbos = True

                                '--> person categories
                                If strCategories_P.Length > 0 AndAlso objConnector.Settings.CategoryModel = 1 AndAlso Val(objSyncer.objFolderSettings.Entry("UseCategories")) <> 0 Then
                                    Try
                                        Dim objcRMCategorySyncer As New clsCategorySyncer(strCategories_P, Nothing, 1)

                                        SetcRMCategorySIDsByItem(strSID_Person, "Person", objcRMCategorySyncer.cRMCategories_new)
                                    Catch Ex As Exception
                                        objLogger.Write(Ex, , Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                                    End Try
                                End If
                            End If
                        Else
                            ' Answering No keeps the person row, and only the current user's abo
                            ' goes.
                            bolResult = True
                        End If
                    Else
                        bolResult = True
                    End If

                    'delete abos
                    Abo_Person_Remove(strUserName, bolDeleteAllPersonAbos)
                Else
                    ' No person data and no person SID, so there is nothing to do on the person
                    ' side.
                    bolResult = True
                End If
            End If
        Else
            ' Nothing has changed since the last load or save. No statement is sent and True is
            ' returned, but strSID_Main may still be filled below.
            bolResult = True
        End If

        ' A contact saved for the first time gets its main SID here. A contact with neither side
        ' filled keeps an empty one.
        If strSID_Main.Length = 0 Then
            If EntryType = ContactEntryType.CompanyOnly Then
                strSID_Main = strSID_Company
            Else
                If Has_Person() Then
                    strSID_Main = strSID_Person
                End If
            End If
        End If

        If bolResult Then
            ' Only a fully successful save clears the change flag, so after a failure a later Save
            ' tries the whole contact again. The company and letter flags are not reset here.
            bolDataChanged = False

            objLogger.Write($"Contact saved, SID = {strSID_Main}", UNILOG_MSGLEVEL.LOGLEVEL_DEBUG, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                            System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)

            ' The collected log inserts run in one batch after the contact, preceded by a
            ' temporary table that holds the person SID. A failure of this batch is logged but
            ' does not change the result.
            If DSGVO_Command.Trim.Length > 0 Then
                DSGVO_Command = "CREATE TABLE #tmpInsPers" & vbLf &
                                "	([SID_PERSONEN] uniqueidentifier NOT NULL);" & vbLf & vbLf &
                                "INSERT INTO #tmpInsPers ([SID_PERSONEN]) VALUES (" &
                                objConnector.objDb.GetSQLValue(strSID_Person, objConnector.Settings.Table_PERSONEN, objConnector.Settings.PERS_SID, False) & ");" &
                                vbLf & vbLf &
                                DSGVO_Command
                ' Execute_Command's result only decides whether the failure is logged.
                If objConnector.objDb.Execute_Command(DSGVO_Command) = False Then
                    objLogger.Write($"Failed to save DSGVO log entries, SID = {strSID_Main}", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                                    System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
                End If
            End If
        Else
            ' The result stays False, and bolDataChanged stays set for a later attempt.
            objLogger.Write($"Failed to save contact, SID = {strSID_Main}", UNILOG_MSGLEVEL.LOGLEVEL_ERROR, System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Name,
                            System.Reflection.MethodBase.GetCurrentMethod.Name, Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End If

        Return bolResult
    End Function

End Class
