Imports System.IO
Imports System.Threading

Public Class ErrorDialogTests

    ''' <summary>
    ''' Returns an exception that was really thrown, so its Source, TargetSite and stack trace are
    ''' filled in; the angle brackets in its message check that reports escape HTML.
    ''' </summary>
    Private Function Thrown() As Exception
        Try
            Throw New InvalidOperationException("Broken <thing>")
        Catch ex As Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Lists the temp folder's tmp*.htm files; comparing a snapshot taken before an action with one
    ''' taken after picks out the report that action wrote.
    ''' </summary>
    Private Function Reports() As String()
        Return Directory.GetFiles(Path.GetTempPath(), "tmp*.htm")
    End Function

    <Fact>
    Public Sub NewErrorShowsTheCaptureAndReturnsFalseOnContinue()
        Dim ex As Exception = Thrown()
        ' Run starts the step timer and then opens the dialog, which blocks until a step closes
        ' it; clicking Continue makes NewError return False, and True as its second argument shows
        ' the Close button.
        Dim Result As Boolean = Run(Function() New ErrorHandler.ErrorHandler().NewError(ex, True, "1.2"),
            Sub()
                Assert.Equal(ex.Source, Top().Text)
                Assert.True(Find(Of Button)("cmdCloseApplication").Visible)
                ' PictureBox1 shows a capture of the whole primary screen, as ScreenCapture makes
                ' it.
                Assert.Equal(Screen.PrimaryScreen.Bounds.Size, Find(Of PictureBox)("PictureBox1").Image.Size)
                Find(Of Button)("cmdContinueApplication").PerformClick()
            End Sub)
        Assert.False(Result)
    End Sub

    <Fact>
    Public Sub NewErrorWithoutVersionOrSourceReturnsTrueOnClose()
        Dim Handler As New ErrorHandler.ErrorHandler
        ' The exception is never thrown, so it has no stack trace, and no version is passed; the
        ' dialog must still open, and Close makes NewError return True.
        Dim Result As Boolean = Run(Function() Handler.NewError(New Exception("Never thrown"), True),
            Sub() Find(Of Button)("cmdCloseApplication").PerformClick())
        Assert.True(Result)
    End Sub

    <Fact>
    Public Sub TabChangeWritesTheReportToANewFile()
        Dim Handler As New ErrorHandler.ErrorHandler With {.SoftwareVersion = "3.4"}
        Dim Before As String() = Nothing
        Run(Function() Handler.NewError(Thrown(), True),
            Sub()
                Find(Of TextBox)("txtUserData").Text = "Clicked <Save>"
                ' The snapshot comes after the text is set, and selecting the third tab writes the
                ' report, so Single asserts that exactly one new file appeared.
                Before = Reports()
                Find(Of TabControl)("TabControl1").SelectedIndex = 2
                Dim Report As String = File.ReadAllText(Reports().Except(Before).Single())
                ' The message and user text must appear HTML-escaped, and the version comes from
                ' the SoftwareVersion property because NewError is given none.
                Assert.Contains("Broken &lt;thing&gt;", Report)
                Assert.Contains("3.4", Report)
                Assert.Contains("Clicked &lt;Save&gt;", Report)
                ' Top is the dialog here, so closing it lets NewError return and Run finish.
                Top().Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub EmailReportSendsTheReportTheCaptureAndTheAttachments()
        Dim ex As Exception = Thrown()
        Dim Attachment As String = Path.GetTempFileName()
        Dim Count As Integer = Messages().Count
        Dim Capture As String = Nothing
        ' With False as the second argument the Close button is hidden.
        Run(Function() New ErrorHandler.ErrorHandler().NewError(ex, False, "1.2"),
            Sub()
                Assert.False(Find(Of Button)("cmdCloseApplication").Visible)
                Find(Of TextBox)("txtUserData").Text = "Clicked <Save>"
                Find(Of TextBox)("txtReturnEmailAddress").Text = "user@mail.example"
                Find(Of TabControl)("TabControl1").SelectedIndex = 3
                ' The file is put in the picker, and Button2 adds it to the attachment list before
                ' the report is sent.
                Find(Of FileSelectionTextBox.FileTextbox)("FileTextBox1").FilePath = Attachment
                Find(Of Button)("Button2").PerformClick()
                ' Sending opens a confirmation message box, which blocks this step; the next step
                ' runs inside that box on a timer of its own.
                Find(Of Button)("cmdEmailReport").PerformClick()
            End Sub,
            Sub()
                Assert.Equal("Email sent, thank you.", MessageText())
                Top().Close()
            End Sub,
            Sub() Find(Of Button)("cmdContinueApplication").PerformClick())
        Dim Sent As String = Since(Count).Single()
        Assert.Equal("Error Report Generated for " & ex.Source, Header(Sent, "Subject"))
        Dim Body As String = HtmlBody(Sent)
        For Each Value As String In {"Broken &lt;thing&gt;", ex.Source, "1.2", ex.TargetSite.ToString(), "Clicked &lt;Save&gt;", "user@mail.example"}
            Assert.Contains(Value, Body)
        Next
        Assert.Contains("ErrorDialogTests.Thrown", Body)
        Dim Names As List(Of String) = AttachmentNames(Sent)
        Assert.Equal(2, Names.Count)
        ' The capture is saved as a temp .jpg, attached first, and read back from the temp folder;
        ' its first two bytes must be the JPEG start-of-image marker.
        Assert.Matches("^tmp.*\.jpg$", Names(0))
        Assert.Equal({&HFF, &HD8}, File.ReadAllBytes(Path.Combine(Path.GetTempPath(), Names(0))).Take(2).Select(Function(b) CInt(b)))
        Assert.Equal(Path.GetFileName(Attachment), Names(1))
    End Sub

    <Fact>
    Public Sub EmailReportSentTwiceAttachesTheCaptureAndEachFileOnce()
        Dim Count As Integer = Messages().Count
        ' The steps send, close the box, send again and close that box; the last CloseMessage
        ' closes the dialog, because it is then the top form.
        Dim Send As Action = Sub() Find(Of Button)("cmdEmailReport").PerformClick()
        Dim CloseMessage As Action = Sub() Top().Close()
        Run(Function() New ErrorHandler.ErrorHandler().NewError(Thrown(), True, "1.2"),
            Sub()
                Find(Of TextBox)("txtUserData").Text = "Clicked Save"
                Find(Of TextBox)("txtReturnEmailAddress").Text = "user@mail.example"
                Find(Of TabControl)("TabControl1").SelectedIndex = 3
                Find(Of FileSelectionTextBox.FileTextbox)("FileTextBox1").FilePath = Path.GetTempFileName()
                Find(Of Button)("Button2").PerformClick()
                Send()
            End Sub,
            CloseMessage, Send, CloseMessage, CloseMessage)
        ' Each of the two messages carries the capture and the one file exactly once, so a second
        ' send adds no duplicate attachments.
        Assert.Equal({2, 2}, Since(Count).Select(Function(m) AttachmentNames(m).Count))
    End Sub

    <Fact>
    Public Sub EmailReportWithAnEmptyFieldOnlyWarns()
        Dim Count As Integer = Messages().Count
        Dim CloseWarning As Action =
            Sub()
                Assert.Equal("You must enter some information on the error and a return email address to continue.", MessageText())
                Top().Close()
            End Sub
        ' The first send lacks user text and the second lacks a return address; each only shows
        ' the warning, and the last step closes the dialog, so no message is sent.
        Run(Function() New ErrorHandler.ErrorHandler().NewError(Thrown(), True, "1.2"),
            Sub()
                Find(Of TextBox)("txtReturnEmailAddress").Text = "user@mail.example"
                Find(Of Button)("cmdEmailReport").PerformClick()
            End Sub,
            CloseWarning,
            Sub()
                Find(Of TextBox)("txtUserData").Text = "Clicked Save"
                Find(Of TextBox)("txtReturnEmailAddress").Text = ""
                Find(Of Button)("cmdEmailReport").PerformClick()
            End Sub,
            CloseWarning,
            Sub() Top().Close())
        Assert.Equal(Count, Messages().Count)
    End Sub

    <Fact>
    Public Sub AttachmentsAddResolvesTheFileAndDeleteRemovesTheSelectedEntry()
        Dim Folder As String = Path.GetTempPath()
        Run(Function() New ErrorHandler.ErrorHandler().NewError(Thrown(), True, "1.2"),
            Sub()
                Find(Of TabControl)("TabControl1").SelectedIndex = 3
                Dim Box As FileSelectionTextBox.FileTextbox = Find(Of FileSelectionTextBox.FileTextbox)("FileTextBox1")
                Dim List As ListBox = Find(Of ListBox)("ListBox1")
                ' With a relative path shown, FilePath is resolved against BasePath, and the list
                ' holds the full paths.
                Box.ShowRelativePath = True
                Box.BasePath = Folder
                Box.FilePath = "a.txt"
                Find(Of Button)("Button2").PerformClick()
                Box.FilePath = "b.txt"
                Find(Of Button)("Button2").PerformClick()
                Assert.Equal({Path.Combine(Folder, "a.txt"), Path.Combine(Folder, "b.txt")}, List.Items.Cast(Of String))
                ' With no entry selected, Button3 removes nothing.
                Find(Of Button)("Button3").PerformClick()
                Assert.Equal(2, List.Items.Count)
                List.SelectedIndex = 0
                Find(Of Button)("Button3").PerformClick()
                Assert.Equal({Path.Combine(Folder, "b.txt")}, List.Items.Cast(Of String))
                Top().Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub StepsRecorderButtonStartsPsrAndIgnoresAFailure()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim Marker As String = Path.Combine(Folder, "started")
        Dim OldPath As String = Environment.GetEnvironmentVariable("PATH")
        Directory.CreateDirectory(Folder)
        ' The fake psr.exe is a shell script that creates the marker file, and chmod makes it
        ' executable so that starting a process can run it.
        File.WriteAllText(Path.Combine(Folder, "psr.exe"), "#!/bin/sh" & vbLf & "touch '" & Marker & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(Folder, "psr.exe")).WaitForExit()
        Run(Function() New ErrorHandler.ErrorHandler().NewError(Thrown(), True, "1.2"),
            Sub()
                Find(Of TabControl)("TabControl1").SelectedIndex = 3
                ' With PATH pointing nowhere, psr.exe cannot be found, and the click must not
                ' raise or the step fails; PATH then points at the fake script for the second
                ' click.
                Environment.SetEnvironmentVariable("PATH", "/nonexistent")
                Find(Of Button)("Button1").PerformClick()
                Environment.SetEnvironmentVariable("PATH", Folder & ":" & OldPath)
                Find(Of Button)("Button1").PerformClick()
            End Sub,
            Sub() Top().Close())
        ' PATH is restored here in case a step failed before restoring it, and the script runs on
        ' its own, so the test waits up to five seconds for the marker.
        Environment.SetEnvironmentVariable("PATH", OldPath)
        Assert.True(SpinWait.SpinUntil(Function() File.Exists(Marker), 5000))
        Directory.Delete(Folder, True)
    End Sub

End Class
