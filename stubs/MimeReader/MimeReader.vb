' Stand-in for the MimeReader / RxMailMessage library (reading a stored .eml file into a MailMessage-like object):
' MimeReader.GetEmail(path) and RxMailMessage (Body, IsBodyHtml, AlternateViews from System.Net.Mail.MailMessage, and
' Entities: the messages attached to it). The parsing is handed on to the package MimeKit. Global namespace, as
' clsEMLReader uses the types without an Imports line.

''' <summary>A mail read from MIME text: the body as MailMessage keeps it, plus the attached messages.</summary>
Public Class RxMailMessage
    Inherits MailMessage

    ''' <summary>Messages attached to this one (message/rfc822 parts), read the same way.</summary>
    Public ReadOnly Property Entities As New List(Of RxMailMessage)

    Friend Shared Function FromMime(message As MimeKit.MimeMessage) As RxMailMessage
        Dim mail As New RxMailMessage()
        mail.Subject = If(message.Subject, "")

        Dim textBody As String = message.TextBody
        Dim htmlBody As String = message.HtmlBody
        ' The plain text is the body when there is one; otherwise the HTML text, marked as HTML.
        If Not String.IsNullOrEmpty(textBody) Then
            mail.Body = textBody
            mail.IsBodyHtml = False
        ElseIf Not String.IsNullOrEmpty(htmlBody) Then
            mail.Body = htmlBody
            mail.IsBodyHtml = True
        End If
        ' Every text form of the body is also offered as an alternate view of its media type.
        If Not String.IsNullOrEmpty(textBody) Then
            mail.AlternateViews.Add(AlternateView.CreateAlternateViewFromString(textBody, Nothing, "text/plain"))
        End If
        If Not String.IsNullOrEmpty(htmlBody) Then
            mail.AlternateViews.Add(AlternateView.CreateAlternateViewFromString(htmlBody, Nothing, "text/html"))
        End If

        ' BodyParts lists every leaf part, attachments included; an attached message is one leaf.
        For Each part As MimeKit.MimeEntity In message.BodyParts
            Dim attached As MimeKit.MessagePart = TryCast(part, MimeKit.MessagePart)
            If attached IsNot Nothing AndAlso attached.Message IsNot Nothing Then
                mail.Entities.Add(FromMime(attached.Message))
            End If
        Next
        Return mail
    End Function
End Class

''' <summary>Reads .eml files.</summary>
Public Class MimeReader

    ''' <summary>Reads the MIME message stored in the file.</summary>
    Public Function GetEmail(path As String) As RxMailMessage
        Using stream As IO.FileStream = IO.File.OpenRead(path)
            Return RxMailMessage.FromMime(MimeKit.MimeMessage.Load(stream))
        End Using
    End Function

End Class
