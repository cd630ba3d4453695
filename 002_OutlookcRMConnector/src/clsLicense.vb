''' <summary>
''' Decrypts the license string once in the constructor, splits it at "|" and exposes the parts
''' through read-only properties. Part 0 must equal the application's major version for the license
''' to be valid; parts 1 to 4 (user count, expiry read as day, month and year at character positions
''' 0, 3 and 6, project ID, database name) are skipped when missing or blank and can only clear
''' validity. A past or unparsable date marks the license invalid and exceeded; any other exception,
''' such as from decryption, only clears validity; both are logged. OrgLicense keeps the encrypted
''' input when the version matched.
''' </summary>
Public Class clsLicense

  Public ReadOnly Property IsValid As Boolean
    Get
      Return (Me.bolValid)

    End Get
  End Property

  Public ReadOnly Property IsExceeded As Boolean
    Get
      Return (Me.bolDateExceeded)

    End Get
  End Property

  Public ReadOnly Property MainVersion As Integer
    Get
      Return (Me.intMainVersion)

    End Get
  End Property

  Public ReadOnly Property ConcurrentUsers As Integer
    Get
      Return (Me.intConcurrentUsers)

    End Get
  End Property

  Public ReadOnly Property ValidUntil As Date?
    Get
      Return (Me.datValidUntil)

    End Get
  End Property

  Public ReadOnly Property ProjectID As String
    Get
      Return (Me.strProjectID)

    End Get
  End Property

  Public ReadOnly Property DbName As String
    Get
      Return (Me.strDbName)

    End Get
  End Property

  Public ReadOnly Property OrgLicense As String
    Get
      Return (Me.strLicenseOrg)

    End Get
  End Property

  Private bolValid As Boolean = False
  Private bolDateExceeded As Boolean = False
  Private intMainVersion As Integer = -1
  Private intConcurrentUsers As Integer = -1
  Private datValidUntil As Date? = Nothing
  Private strProjectID As String = String.Empty
  Private strDbName As String = String.Empty
  Private strLicenseOrg As String = String.Empty

  Public Sub New(CryptedLic As String)
    'Entschlüsseln
    Dim objCrypt As New clsCryptString()
    Try
      Dim strPlain_Lic As String = objCrypt.Decrypt_128Bit(IsNullOrNothing(CryptedLic, ""), Crypting_GetINIKey())
      objCrypt = Nothing
      Dim arrLicParts() As String = Split(strPlain_Lic, "|")


      If arrLicParts.GetUpperBound(0) >= 0 Then
        If arrLicParts(0).Trim.Length > 0 Then
          intMainVersion = Val(arrLicParts(0))
          bolValid = (intMainVersion = My.Application.Info.Version.Major)
          If bolValid Then
            strLicenseOrg = CryptedLic
          End If
        End If
      End If

      If arrLicParts.GetUpperBound(0) >= 1 Then
        If arrLicParts(1).Trim.Length > 0 Then
          intConcurrentUsers = Val(arrLicParts(1))
        End If
      End If

      If arrLicParts.GetUpperBound(0) >= 2 Then
        If arrLicParts(2).Trim.Length > 0 Then
          Try
            datValidUntil = DateSerial((Val(arrLicParts(2).Substring(6, 4))), (Val(arrLicParts(2).Substring(3, 2))), (Val(arrLicParts(2).Substring(0, 2))))

            If Now.Date > datValidUntil Then
              bolValid = False
              bolDateExceeded = True
            End If
          Catch ex As Exception
            bolValid = False
            bolDateExceeded = True
            objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
          End Try
        End If
      End If

      If arrLicParts.GetUpperBound(0) >= 3 Then
        If arrLicParts(3).Trim.Length > 0 Then
          strProjectID = arrLicParts(3)
          If strProjectID <> objConnector.Current_cRMProject_ID Then
            bolValid = False
          End If
        End If
      End If

      If arrLicParts.GetUpperBound(0) >= 4 Then
        If arrLicParts(4).Trim.Length > 0 Then
          strDbName = arrLicParts(4)
          If strDbName <> objConnector.objDb.DatabaseName Then
            bolValid = False
          End If
        End If
      End If
    Catch ex As Exception
      bolValid = False
      objLogger.Write(ex, "", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString())
    End Try
  End Sub

End Class
