' Holds the fields of one outgoing message and sends it over SMTP. When a field is empty, the
' getters fall back to a placeholder subject and body, and to the recipient as sender. SendEmail
' reads each property when it builds the message, so whatever was set before the call is what goes
' out. Any failure is reported only as a False result, never as an exception.
Imports System.Windows.Forms
Imports System.Net
Imports System.Net.Mail

Public Class EmailSettings

    Private sSubject As String
    Private sBody As String
    Private sToEmailAddress As String
    Private sReturnEmailAddress As String

    Public Property Subject() As String
        Get
            ' In VB, Nothing and an empty string both compare equal to "", so either one yields
            ' the placeholder.
            If sSubject = "" Then Return "Subject"
            Return sSubject
        End Get
        Set(ByVal Value As String)
            sSubject = Value
        End Set
    End Property

    Public Property Body() As String
        Get
            If sBody = "" Then Return "Body"
            Return sBody
        End Get
        Set(ByVal Value As String)
            sBody = Value
        End Set
    End Property

    Public Property ToEmailAddress() As String
        Get
            Return sToEmailAddress
        End Get
        Set(ByVal Value As String)
            sToEmailAddress = Value
        End Set
    End Property

    Public Property ReturnEmailAddress() As String
        Get
            ' With no return address set, the message appears to come from its own recipient.
            If sReturnEmailAddress = "" Then Return ToEmailAddress
            Return sReturnEmailAddress
        End Get
        Set(ByVal Value As String)
            sReturnEmailAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty list. The setter replaces the list, so a list a caller held earlier no
    ''' longer affects the message.
    ''' </summary>
    Dim sAttachmentPaths As New List(Of String)
    Public Property AttachmentPaths() As List(Of String)
        Get
            Return sAttachmentPaths
        End Get
        Set(ByVal Value As List(Of String))
            sAttachmentPaths = Value
        End Set
    End Property

    Public Function SendEmail() As Boolean
        Try
            ' Disposing the message closes its attachment files, whether or not the send worked.
            Using msg As MailMessage = New MailMessage
                msg.From = New MailAddress(ReturnEmailAddress)
                msg.To.Add(ToEmailAddress)
                msg.Subject = Subject
                msg.Body = Body

                For Each Path As String In AttachmentPaths
                    ' Each file is opened as it is added. A missing or locked file throws here,
                    ' and the whole send returns False.
                    msg.Attachments.Add(New Attachment(Path))
                Next

                ' The body is sent as HTML, so plain line breaks in it collapse unless it carries
                ' markup.
                msg.IsBodyHtml = True
                Using client As SmtpClient = New SmtpClient
                    ' A host from the application's mail settings takes precedence. The fixed
                    ' server is used only when none is configured.
                    If String.IsNullOrEmpty(client.Host) Then client.Host = "smtp.sbcglobal.yahoo.com"
                    ' The account and TLS come from the same config element as the server, through
                    ' its userName, password and enableSsl attributes.
                    client.Send(msg)
                End Using
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
