' Shows an exception to the user as an HTML report that they can annotate, add files to and email.
' The caller sets the four Friend fields before showing the form, because Load needs EmailSettings
' and every report build reads MyException. The report is written to a temporary .htm file and
' shown in WebBrowser1 on load and on each tab change, so typed notes appear in it. The email uses
' the same HTML as its body and attaches the screen capture plus each ListBox1 path. The caller
' reads DialogResult: OK to continue and Cancel to close the application.
Imports System.IO

Public Class frmError

    Friend MyException As Exception
    Friend SoftwareVersion As String
    Friend ScreenCaptureImagePath As String
    Friend EmailSettings As EmailSettings

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinueApplication.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCloseApplication.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the capture with the shell Edit verb and blocks until that editor exits, then reloads
    ''' PictureBox1 so that saved edits are shown and later attached.
    ''' </summary>
    Private Sub cmdEditPicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditPicture.Click
        Dim p As New System.Diagnostics.Process
        p.StartInfo.Verb = "Edit"
        p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        p.StartInfo.FileName = ScreenCaptureImagePath
        p.StartInfo.UseShellExecute = True
        p.Start()
        p.WaitForExit()
        PictureBox1.Load(ScreenCaptureImagePath)
    End Sub

    Private Sub frmError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starts with no attachments, so none are left over from an earlier use of the same
        ' settings object.
        Me.EmailSettings.AttachmentPaths.Clear()
        ReloadWebReport()
    End Sub

    Private Sub ReloadWebReport()
        Dim FileName As String = FileTools.GetTempFilePath("htm", False)
        Dim FS As New FileStream(FileName, FileMode.OpenOrCreate, FileAccess.Write)
        Dim SW As New StreamWriter(FS)
        With SW
            Try
                SW.Write(GetHTMLErrorMessageString(MyException, txtUserData.Text, txtReturnEmailAddress.Text, SoftwareVersion))
            Catch ex As IO.IOException

            Finally
                ' Closing in Finally flushes the writer before the browser loads the file.
                .Close()
            End Try
        End With
        WebBrowser1.Navigate(FileName)
    End Sub

    Private Sub cmdEmailReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmailReport.Click
        If txtUserData.Text = "" Or txtReturnEmailAddress.Text = "" Then
            MsgBox("You must enter some information on the error and a return email address to continue.", MsgBoxStyle.Exclamation)
        Else

            ' Stays disabled while the send runs on this thread, then is re-enabled whatever the
            ' result.
            cmdEmailReport.Enabled = False

            Me.EmailSettings.Subject = "Error Report Generated for " & MyException.Source
            Me.EmailSettings.Body = GetHTMLErrorMessageString(MyException, txtUserData.Text, txtReturnEmailAddress.Text, SoftwareVersion)
            ' Clearing first stops repeat sends from attaching the capture and the files more than once.
            Me.EmailSettings.AttachmentPaths.Clear()
            Me.EmailSettings.AttachmentPaths.Add(ScreenCaptureImagePath)
            ' User-added files follow the capture, in list order.
            For Each s As String In ListBox1.Items
                Me.EmailSettings.AttachmentPaths.Add(s)
            Next
            Dim SendOK As Boolean = Me.EmailSettings.SendEmail()
            cmdEmailReport.Enabled = True
            If SendOK = True Then
                MsgBox("Email sent, thank you.", MsgBoxStyle.Information)
            Else
                MsgBox("The email could not be sent. Please report the error to the developer manually.", MsgBoxStyle.Exclamation)
            End If
        End If
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Rebuilds the report so that notes or an email address typed on another tab appear in it.
        ReloadWebReport()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim p As New Process()
            p.StartInfo.FileName = "psr.exe"
            p.Start()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Nothing stops the same path from being added twice, and each entry becomes an
        ' attachment.
        ListBox1.Items.Add(FileTextBox1.AbsolutePath)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ListBox1.Items.Remove(ListBox1.SelectedItem)
    End Sub

    Private Sub cmdSaveReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveReport.Click

    End Sub


End Class
