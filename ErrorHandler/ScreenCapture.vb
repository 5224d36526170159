Namespace ScreenShotDemo

    ''' <summary>
    ''' Captures the whole primary screen for the error and feature request dialogs.
    ''' </summary>
    Public Class ScreenCapture

        ''' <summary>
        ''' Copies the primary screen into a new bitmap the size of its bounds; the caller owns the
        ''' returned image.
        ''' </summary>
        Public Function CaptureScreen() As Image
            Dim Bounds As Rectangle = Screen.PrimaryScreen.Bounds
            Dim Capture As New Bitmap(Bounds.Width, Bounds.Height)
            Using g As Graphics = Graphics.FromImage(Capture)
                g.CopyFromScreen(Bounds.Location, Point.Empty, Bounds.Size)
            End Using
            Return Capture
        End Function

        Public Sub CaptureScreenToFile(ByVal FileName As String, ByVal Format As Imaging.ImageFormat)
            ' The Using block disposes the captured bitmap once it is saved, because CaptureScreen
            ' hands it over to the caller.
            Using img As Image = CaptureScreen()
                img.Save(FileName, Format)
            End Using
        End Sub

    End Class

End Namespace
