' Shows a feature-request form whose preview, a browser control, is rebuilt from the user's text
' boxes on load and on every tab change. The HTML is written to a temporary file that the browser
' then opens. The email button builds the same HTML into the shared EmailSettings object, attaches
' the screen capture, and sends it. The three Friend fields must be set before the form is used,
' because the click handlers dereference them. Editing the picture blocks until the external
' editor exits and then reloads the image.
Imports System.IO

Public Class frmFeatureRequest
    ''' <summary>
    ''' Passed into the HTML builder both for the preview and for the email body.
    ''' </summary>
    Friend SoftwareVersion As String
    ''' <summary>
    ''' Image opened by the shell editor, reloaded into the picture box afterwards, and sent as the
    ''' only email attachment.
    ''' </summary>
    Friend ScreenCaptureImagePath As String
    Friend EmailSettings As EmailSettings

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinueApplication.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdEditPicture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditPicture.Click

        Dim P As New Process
        With P
            ' The "Edit" verb runs whatever edit action the shell has registered for the image's
            ' file type.
            .StartInfo.Verb = "Edit"
            .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            .StartInfo.FileName = ScreenCaptureImagePath
            .StartInfo.UseShellExecute = True
            .Start()
            ' Waiting until the editor closes lets the reload below pick up the saved changes; the
            ' form does not respond meanwhile.
            .WaitForExit()
        End With

        PictureBox1.Load(ScreenCaptureImagePath)

    End Sub

    Private Sub frmFeatureRequest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ReloadWebReport()
    End Sub

    Private Sub ReloadWebReport()
        Dim S As String
        Dim F As FileStream
        Dim SW As StreamWriter


        'Opening and writing the HTML file
        S = FileTools.GetTempFilePath("htm", False)
        F = New FileStream(S, FileMode.Create, FileAccess.Write)
        SW = New StreamWriter(F)

        With SW
            Try
                ' An IOException is swallowed, which can leave a partial or empty file; Finally
                ' still closes the writer so the file is flushed before navigation.
                .Write(GetHTMLFeatureRequestMessageString(txtUserData.Text, txtReturnEmailAddress.Text, SoftwareVersion))
            Catch ex As IOException
            Finally
                .Close()
            End Try
        End With

        WebBrowser1.Navigate(S)

    End Sub

    Private Sub cmdEmailReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmailReport.Click
        Dim EmailSent As Boolean

        ' Disabled during the synchronous send so the request cannot be sent twice by repeated
        ' clicks.
        cmdEmailReport.Enabled = False
        EmailSettings.Body = GetHTMLFeatureRequestMessageString(txtUserData.Text, txtReturnEmailAddress.Text, SoftwareVersion)
        ' Cleared first so that sending again does not pile up duplicate attachments.
        EmailSettings.AttachmentPaths.Clear()
        EmailSettings.AttachmentPaths.Add(ScreenCaptureImagePath)

        EmailSent = EmailSettings.SendEmail()

        cmdEmailReport.Enabled = True

        If EmailSent Then
            MsgBox("Email sent, thank you.", MsgBoxStyle.Information)
        Else
            MsgBox("The email could not be sent. Please report the error to the developer manually.", MsgBoxStyle.Exclamation)
        End If

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Regenerating here makes the preview reflect text edited on the other tab.
        ReloadWebReport()
    End Sub
End Class
