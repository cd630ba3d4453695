Option Explicit On

Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Ver- und Entschlüsselung von Texten (Kennwörter, Lizenztexte, Vorlagen) mit AES und einem
''' 128-Bit-Schlüssel, der aus dem übergebenen Schlüsseltext gebildet wird. Das Ergebnis ist
''' Base64-Text: der zufällige Initialisierungsvektor (16 Byte), gefolgt von den verschlüsselten
''' UTF-8-Bytes.
''' </summary>
Public Class clsCryptString

#Region "Methods"

    ''' <summary>
    ''' Verschlüsselt den Text. Ein leerer Text bleibt leer; bei einem Fehler wird "" geliefert.
    ''' </summary>
    Public Function Encrypt_128Bit(ByVal Text As String, ByVal Key As String) As String
        Dim strResult As String = String.Empty

        If Text Is Nothing OrElse Text.Length = 0 Then Return strResult

        Try
            Using objAES As Aes = Aes.Create()
                objAES.KeySize = 128
                objAES.Key = GetKey(Key)
                objAES.GenerateIV()
                Using objEncryptor As ICryptoTransform = objAES.CreateEncryptor()
                    Dim bytPlain() As Byte = Encoding.UTF8.GetBytes(Text)
                    Dim bytCrypted() As Byte = objEncryptor.TransformFinalBlock(bytPlain, 0, bytPlain.Length)
                    Dim bytResult(objAES.IV.Length + bytCrypted.Length - 1) As Byte
                    objAES.IV.CopyTo(bytResult, 0)
                    bytCrypted.CopyTo(bytResult, objAES.IV.Length)
                    strResult = Convert.ToBase64String(bytResult)
                End Using
            End Using
        Catch ex As Exception
            If objLogger IsNot Nothing Then objLogger.Write(ex, "Encrypt_128Bit", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return strResult
    End Function

    ''' <summary>
    ''' Entschlüsselt einen mit Encrypt_128Bit erzeugten Text. Ein leerer Text bleibt leer; ein
    ''' Text, der sich nicht entschlüsseln lässt (falscher Schlüssel, kein Base64), ergibt "".
    ''' </summary>
    Public Function Decrypt_128Bit(ByVal Text As String, ByVal Key As String) As String
        Dim strResult As String = String.Empty

        If Text Is Nothing OrElse Text.Trim.Length = 0 Then Return strResult

        Try
            Dim bytData() As Byte = Convert.FromBase64String(Text.Trim)
            Using objAES As Aes = Aes.Create()
                objAES.KeySize = 128
                objAES.Key = GetKey(Key)
                Dim bytIV(objAES.BlockSize \ 8 - 1) As Byte
                If bytData.Length > bytIV.Length Then
                    Array.Copy(bytData, 0, bytIV, 0, bytIV.Length)
                    objAES.IV = bytIV
                    Using objDecryptor As ICryptoTransform = objAES.CreateDecryptor()
                        Dim bytPlain() As Byte = objDecryptor.TransformFinalBlock(bytData, bytIV.Length, bytData.Length - bytIV.Length)
                        strResult = Encoding.UTF8.GetString(bytPlain)
                    End Using
                End If
            End Using
        Catch ex As Exception
            ' Kein verschlüsselter Text oder falscher Schlüssel
            If objLogger IsNot Nothing Then objLogger.Write("Text can't be decrypted: " & ex.Message, UNI_Logger.Log.UNILOG_MSGLEVEL.Warning, "clsCryptString", "Decrypt_128Bit", System.Threading.Thread.CurrentThread.ManagedThreadId.ToString)
        End Try

        Return strResult
    End Function

#End Region

#Region "Private Helper"

    ''' <summary>
    ''' 128-Bit-Schlüssel (16 Byte) aus dem Schlüsseltext: die ersten 16 Byte seines SHA-256-Hashwerts.
    ''' </summary>
    Private Function GetKey(ByVal Key As String) As Byte()
        Dim bytKey(15) As Byte
        Using objSHA As SHA256 = SHA256.Create()
            Array.Copy(objSHA.ComputeHash(Encoding.UTF8.GetBytes(IsNullOrNothing(Key, ""))), bytKey, 16)
        End Using
        Return bytKey
    End Function

#End Region

End Class
