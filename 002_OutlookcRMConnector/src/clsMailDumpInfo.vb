''' <summary>
''' Carries one mail's data with its linked company, person and address. The constructor copies the
''' strings as given, except the mail, company and person IDs, which become Guids when non-empty and
''' otherwise stay Guid.Empty; the employee ID stays a string. A malformed ID string makes the Guid
''' constructor throw, and a Nothing ID argument fails on Length. Mind the argument order: Pers_Name
''' fills LastName and comes before Pers_Firstname, which fills FirstName.
''' </summary>
Public Class clsMailDumpInfo
  Public Property SID() As Guid = Guid.Empty 'Konverter
  Public Property Subject() As String = String.Empty
  Public Property RECID_Comp() As Guid = Guid.Empty 'Konverter
  Public Property RECID_Pers() As Guid = Guid.Empty 'Konverter
  Public Property RECID_Emp() As String = String.Empty
  Public Property Company() As String = String.Empty
  Public Property Salutation() As String = String.Empty
  Public Property FirstName() As String = String.Empty
  Public Property LastName() As String = String.Empty
  Public Property Street() As String = String.Empty
  Public Property ZIP() As String = String.Empty
  Public Property City() As String = String.Empty

  Public Sub New(Mail_SID As String, Mail_Subject As String, RECID_C As String, RECID_P As String, RECID_E As String, CompName As String, _
                 Pers_Salutation As String, Pers_Name As String, Pers_Firstname As String, _
                 Adr_Street As String, Adr_ZIP As String, Adr_City As String)
    If Mail_SID.Length > 0 Then
      Me.SID = New Guid(Mail_SID)
    End If
    Me.Subject = Mail_Subject
    If RECID_C.Length > 0 Then
      Me.RECID_Comp = New Guid(RECID_C)
    End If
    If RECID_P.Length > 0 Then
      Me.RECID_Pers = New Guid(RECID_P)
    End If
    Me.RECID_Emp = RECID_E
    Me.Company = CompName
    Me.Salutation = Pers_Salutation
    Me.FirstName = Pers_Firstname
    Me.LastName = Pers_Name
    Me.Street = Adr_Street
    Me.ZIP = Adr_ZIP
    Me.City = Adr_City
  End Sub
End Class
