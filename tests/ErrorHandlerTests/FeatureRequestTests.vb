''' <summary>
''' Drives the feature request dialog through Run: it checks the screen capture shown, fills in the
''' request and return address, and sends twice, closing each confirmation box, before Continue
''' makes NewFeatureRequest return False. The mail log must then hold two messages, the second with
''' the escaped request, the version and the capture as its only attachment.
''' </summary>
Public Class FeatureRequestTests

    <Fact>
    Public Sub EmailReportSendsTheRequestWithOnlyTheCaptureAndContinueReturnsFalse()
        Dim Count As Integer = Messages().Count
        Dim CloseSentMessage As Action =
            Sub()
                Assert.Equal("Email sent, thank you.", MessageText())
                Top().Close()
            End Sub
        Dim Result As Boolean = Run(Function() New ErrorHandler.ErrorHandler().NewFeatureRequest("2.0"),
            Sub()
                Assert.Equal(Screen.PrimaryScreen.Bounds.Size, Find(Of PictureBox)("PictureBox1").Image.Size)
                Find(Of TextBox)("txtUserData").Text = "Export to <CSV>"
                Find(Of TextBox)("txtReturnEmailAddress").Text = "user@mail.example"
                Find(Of Button)("cmdEmailReport").PerformClick()
                ' Each click blocks on its confirmation box until the next step closes it, so this
                ' second click runs only after the first box is gone.
                Find(Of Button)("cmdEmailReport").PerformClick()
            End Sub,
            CloseSentMessage,
            CloseSentMessage,
            Sub() Find(Of Button)("cmdContinueApplication").PerformClick())
        Assert.False(Result)
        Dim Sent As List(Of String) = Since(Count)
        Assert.Equal(2, Sent.Count)
        For Each Value As String In {"Feature Request", "2.0", "Export to &lt;CSV&gt;", "user@mail.example"}
            Assert.Contains(Value, HtmlBody(Sent(1)))
        Next
        Assert.Matches("^tmp.*\.jpg$", AttachmentNames(Sent(1)).Single())
    End Sub

End Class
