using System.IO;
using System.Windows.Forms;
using FileSelectionTextBox;
using Xunit;

public class FileSelectionTextBoxTests
{
    [Fact]
    public void DroppedFileIsWrittenRelativeToBasePathAndResolvesBack()
    {
        string root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        string basePath = Path.Combine(root, "base", "sub");
        string file = Path.Combine(root, "data", "a.txt");
        Directory.CreateDirectory(basePath);
        Directory.CreateDirectory(Path.GetDirectoryName(file));
        File.WriteAllText(file, "x");
        FileTextbox box = new FileTextbox { ShowRelativePath = true, BasePath = basePath };
        using (Ui.Show(box))
        {
            Ui.Raise(Ui.Find<TextBox>(box, "txtFileFolder"), "OnDragDrop", Ui.Drop(file));

            Assert.False(Path.IsPathRooted(box.FilePath));
            Assert.Equal(file, box.AbsolutePath);
            Assert.True(box.CheckPath());
        }
        Directory.Delete(root, true);
    }
}
