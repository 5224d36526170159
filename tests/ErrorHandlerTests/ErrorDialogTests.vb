Imports System.IO

Public Class ErrorDialogTests

    Private Function Thrown() As Exception
        Try
            Throw New InvalidOperationException("Broken <thing>")
        Catch ex As Exception
            Return ex
        End Try
    End Function

    <Fact>
    Public Sub NewErrorOpensTheDialogWithTheScreenCapture()
        Dim Handler As New ErrorHandler.ErrorHandler
        Dim Result As Boolean = Run(Function() Handler.NewError(Thrown(), True, "1.2"),
            Sub()
                Dim Capture As Image = Find(Of PictureBox)("PictureBox1").Image
                Assert.Equal(Screen.PrimaryScreen.Bounds.Size, Capture.Size)
                Find(Of Button)("cmdContinueApplication").PerformClick()
            End Sub)
        Assert.False(Result)
    End Sub

    <Fact>
    Public Sub AddListsTheAbsolutePathOfTheFile()
        Dim Folder As String = Path.GetTempPath()
        Run(Function() New ErrorHandler.ErrorHandler().NewError(Thrown(), True, "1.2"),
            Sub()
                Find(Of TabControl)("TabControl1").SelectedIndex = 3
                Dim Box As FileSelectionTextBox.FileTextbox = Find(Of FileSelectionTextBox.FileTextbox)("FileTextBox1")
                Box.ShowRelativePath = True
                Box.BasePath = Folder
                Box.FilePath = "a.txt"
                Find(Of Button)("Button2").PerformClick()
                Assert.Equal(Path.Combine(Folder, "a.txt"), Find(Of ListBox)("ListBox1").Items(0))
                Top().Close()
            End Sub)
    End Sub

End Class
