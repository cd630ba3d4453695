''' <summary>
''' Reads an .eml file once, in the constructor, through MimeReader, and keeps a single text body
''' plus a flag saying whether that body looks like HTML. The body comes from the top-level message,
''' or else from the first entity that yields non-empty text. For each part, a non-HTML, non-empty
''' Body is returned trimmed. Otherwise the last text/html alternate view is decoded, and failing
''' that an HTML Body is used.
''' </summary>
Public Class clsEMLReader

    Private mime As New MimeReader
    Private mm As RxMailMessage = Nothing
    Private strBody As String = String.Empty
    Private bolIsHTML As Boolean = False

    Public Sub New(sEMlPath As String)
        mm = mime.GetEmail(sEMlPath)
        strBody = GetBody()
        ' The check is case-insensitive and only looks at the ends of the text, so "<HTML>…"
        ' counts as HTML. Text such as "<!DOCTYPE html><html>…" counts only if it ends with
        ' "</html>".
        bolIsHTML = strBody.ToLower.StartsWith("<html>") OrElse strBody.ToLower.EndsWith("</html>")
    End Sub

    Public ReadOnly Property BodyIsHTML As Boolean
        Get
            Return bolIsHTML
        End Get
    End Property

    Public ReadOnly Property Body As String
        Get
            Return strBody
        End Get
    End Property

    Private Function GetBody() As String
        Dim strBody As String = Me.Get_MessageText(mm)

        ' Entities are checked only when the top-level part gives no text, and the loop stops at
        ' the first one that does.
        If strBody.Length = 0 Then
            For Each obj As RxMailMessage In mm.Entities
                strBody = Me.Get_MessageText(obj)
                If strBody.Length > 0 Then Exit For
            Next
        End If

        Return strBody
    End Function

    Private Function Get_MessageText(ByRef objMimePart As RxMailMessage) As String

        If objMimePart.IsBodyHtml = False AndAlso Not String.IsNullOrEmpty(objMimePart.Body) Then
            Return objMimePart.Body.Trim
        Else
            Dim strBody As String = String.Empty
            ' get content
            For Each objAlternate As System.Net.Mail.AlternateView In objMimePart.AlternateViews
                ' Plain-text views are skipped here; if several text/html views exist, the last
                ' one wins because the loop never exits early.
                If String.Compare(objAlternate.ContentType.MediaType, "text/plain", True) <> 0 Then
                    If String.Compare(objAlternate.ContentType.MediaType, "text/html", True) = 0 Then
                        strBody = ViewToString(objAlternate)
                    End If
                End If
            Next

            If strBody.Length = 0 Then
                If objMimePart.IsBodyHtml AndAlso Not String.IsNullOrEmpty(objMimePart.Body) Then
                    strBody = objMimePart.Body
                End If
            End If
            Return strBody.Trim
        End If

    End Function

    Private Shared Function ViewToString(ByVal view As System.Net.Mail.AlternateView) As String
        ' UTF-8 is the fallback: an unrecognised charset name makes GetEncoding throw
        ' ArgumentException, which is swallowed, so UTF-8 stays.
        Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
        If Not String.IsNullOrEmpty(view.ContentType.CharSet) Then
            Try
                enc = System.Text.Encoding.GetEncoding(view.ContentType.CharSet)
            Catch ex As ArgumentException
            End Try
        End If
        Return StreamToString(view.ContentStream, enc)
    End Function

    Private Shared Function StreamToString(ByVal stream As IO.Stream, ByVal enc As System.Text.Encoding) As String
        Dim sMessage As String = String.Empty
        Using theReader As IO.StreamReader = New IO.StreamReader(stream, enc)
            sMessage = theReader.ReadToEnd()
            stream.Seek(0, IO.SeekOrigin.Begin)
            stream.Close()
        End Using

        Return sMessage
    End Function

End Class
