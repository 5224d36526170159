Imports System.IO

Public Class EmailTests

    <Fact>
    Public Sub BackgroundEmailSendsExactlyItsOneAttachment()
        Dim Handler As New ErrorHandler.ErrorHandler
        Dim First As String = Path.GetTempFileName()
        Dim Second As String = Path.GetTempFileName()
        ' Count is the number of messages the mail log already holds, so Since(Count) returns only
        ' the messages this test sends.
        Dim Count As Integer = Messages().Count
        Assert.True(Handler.NewBackgroundEmail("Nightly log", "<p>Done</p>", First))
        ' Both sends go through one handler, and the second message must carry only Second, so
        ' files from the first call do not pile up.
        Assert.True(Handler.NewBackgroundEmail("Nightly log", "<p>Done</p>", Second))
        Dim Sent As List(Of String) = Since(Count)
        Assert.Equal(2, Sent.Count)
        Assert.Equal("developer@mail.example", Header(Sent(1), "To"))
        Assert.Equal("Nightly log", Header(Sent(1), "Subject"))
        Assert.Equal("<p>Done</p>", HtmlBody(Sent(1)))
        Assert.Equal({Path.GetFileName(Second)}, AttachmentNames(Sent(1)))
    End Sub

    <Fact>
    Public Sub BackgroundEmailReturnsFalseOnAnyFailure()
        Dim Handler As New ErrorHandler.ErrorHandler
        Dim Count As Integer = Messages().Count
        ' A file that does not exist makes the send fail, so it returns False and no message
        ' reaches the log.
        Assert.False(Handler.NewBackgroundEmail("Log", "Body", Path.Combine(Path.GetTempPath(), "missing.log")))
        Assert.Equal(Count, Messages().Count)
    End Sub

    <Fact>
    Public Sub EmptySettingsSendPlaceholdersFromTheRecipientAndFailuresReturnFalse()
        Dim Settings As New ErrorHandler.EmailSettings With {.ToEmailAddress = "support@mail.example"}
        Dim Count As Integer = Messages().Count
        ' With only a recipient set, the message goes out from that recipient, with the
        ' placeholder subject and body.
        Assert.True(Settings.SendEmail())
        Dim Sent As String = Since(Count).Single()
        Assert.Equal("support@mail.example", Header(Sent, "From"))
        Assert.Equal("Subject", Header(Sent, "Subject"))
        Assert.Equal("Body", HtmlBody(Sent))
        ' Null attachment paths and an unparsable recipient each return False instead of raising,
        ' and neither sends anything, so only one message arrives in all.
        Settings.AttachmentPaths = Nothing
        Assert.False(Settings.SendEmail())
        Assert.False(New ErrorHandler.EmailSettings With {.ToEmailAddress = "not an address"}.SendEmail())
        Assert.Equal(Count + 1, Messages().Count)
    End Sub

End Class
