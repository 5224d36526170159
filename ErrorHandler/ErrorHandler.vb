' Shows the error and feature-request dialogs, each with a fresh screenshot, and sends unattended
' emails, all through one shared EmailSettings instance. The constructor fills in the addresses on
' that instance. Both dialogs receive the same object, so anything they change on it stays for
' later calls. NewBackgroundEmail overwrites the subject, body and attachments before sending. The
' two NewError overloads differ only in where the version string comes from.
Imports System.Drawing.Image
Imports System
Imports System.Drawing.Imaging
Imports System.Drawing
Imports FileTools

Public Class ErrorHandler

    ''' <summary>
    ''' Read only by the two-argument NewError. If it is never set, that overload passes Nothing to
    ''' the dialog.
    ''' </summary>
    Public SoftwareVersion As String
    ''' <summary>
    ''' Friend, so only code in this assembly can reach it.
    ''' </summary>
    Friend EmailSettings As New EmailSettings

    Public Function NewError(ByVal ex As Exception, ByVal ShowCloseApplication As Boolean, ByVal SoftwareVersion As String) As Boolean
        ' CaptureScreen and CaptureScreenToFile are separate calls, so the preview image and the
        ' saved JPEG come from two captures.
        Dim myCapture As New ScreenShotDemo.ScreenCapture
        ' The capture and the dialog are disposed once the dialog closes.
        Using img As Image = myCapture.CaptureScreen
            Dim imagefilepath As String = FileTools.GetTempFilePath("jpg", False)
            myCapture.CaptureScreenToFile(imagefilepath, ImageFormat.Jpeg)
            Using myfrmError As New frmError
                myfrmError.Text = ex.Source
                myfrmError.PictureBox1.Image = img
                myfrmError.ScreenCaptureImagePath = imagefilepath
                myfrmError.MyException = ex
                myfrmError.SoftwareVersion = SoftwareVersion
                myfrmError.EmailSettings = EmailSettings
                myfrmError.cmdCloseApplication.Visible = ShowCloseApplication
                ' The result is inverted: OK gives False, and any other dialog result, including
                ' closing the window, gives True.
                If myfrmError.ShowDialog() = DialogResult.OK Then
                    Return False
                Else
                    Return True
                End If
            End Using
        End Using
    End Function

    Public Function NewError(ByVal ex As Exception, ByVal ShowCloseApplication As Boolean) As Boolean
        ' Uses the version stored on this instance.
        Return NewError(ex, ShowCloseApplication, SoftwareVersion)
    End Function

    Public Function NewFeatureRequest(ByVal SoftwareVersion As String) As Boolean
        Dim myCapture As New ScreenShotDemo.ScreenCapture
        ' The capture and the dialog are disposed once the dialog closes.
        Using img As Image = myCapture.CaptureScreen
            Dim imagefilepath As String = FileTools.GetTempFilePath("jpg", False)
            myCapture.CaptureScreenToFile(imagefilepath, ImageFormat.Jpeg)
            Using myfrmFeatureRequest As New frmFeatureRequest
                myfrmFeatureRequest.PictureBox1.Image = img
                myfrmFeatureRequest.ScreenCaptureImagePath = imagefilepath
                myfrmFeatureRequest.SoftwareVersion = SoftwareVersion
                myfrmFeatureRequest.EmailSettings = EmailSettings
                ' Same inverted result as NewError: OK gives False, anything else True.
                If myfrmFeatureRequest.ShowDialog() = DialogResult.OK Then
                    Return False
                Else
                    Return True
                End If
            End Using
        End Using
    End Function

    Public Function NewBackgroundEmail(ByVal Subject As String, ByVal Body As String, ByVal AttachmentFilepath As String) As Boolean
        EmailSettings.Subject = Subject
        EmailSettings.Body = Body
        ' Clearing first means only this one file is attached, whatever a dialog or earlier call
        ' left in the list.
        EmailSettings.AttachmentPaths.Clear()
        EmailSettings.AttachmentPaths.Add(AttachmentFilepath)
        ' True only when the send completed. On any failure it returns False and nothing is shown
        ' to the user.
        Return EmailSettings.SendEmail
    End Function

    Public Sub New()
        ' Recipient and sender are the same here, so every message goes to, and appears to come
        ' from, this one mailbox unless assembly code changes EmailSettings.
        EmailSettings.ToEmailAddress = "developer@mail.example"
        EmailSettings.ReturnEmailAddress = "developer@mail.example"
    End Sub

End Class
