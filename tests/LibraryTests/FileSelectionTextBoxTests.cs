/*
 * Exercises FileTextbox and FolderTextBox through their handlers and public properties. Each test
 * instance gets its own random folder under the temp path holding data\a.txt, created in the
 * constructor and deleted with everything under it in Dispose. Tests collect FileChanged or
 * FolderChanged values in a list so they can assert both the results and how many checks ran.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using FileSelectionTextBox;
using Xunit;

public class FileSelectionTextBoxTests : IDisposable
{
    /// <summary>
    /// A random name per instance keeps tests from colliding on files, since xUnit builds a new
    /// instance for each test.
    /// </summary>
    readonly string root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
    readonly string file;
    readonly string folder;

    public FileSelectionTextBoxTests()
    {
        folder = Path.Combine(root, "data");
        file = Path.Combine(folder, "a.txt");
        Directory.CreateDirectory(folder);
        // The file must exist for the valid-path assertions; its content does not matter.
        File.WriteAllText(file, "x");
    }

    public void Dispose()
    {
        // The recursive delete also removes the base and sub folders that one test adds.
        Directory.Delete(root, true);
    }

    [Fact]
    public void FileTextboxChecksThePathOnLeaveAndOnEnter()
    {
        FileTextbox box = new FileTextbox();
        List<bool> changes = new List<bool>();
        box.FileChanged += changes.Add;
        using (Ui.Show(box))
        {
            TextBox text = Ui.Find<TextBox>(box, "txtFileFolder");
            // Setting FilePath alone runs no check, so the list stays empty until the leave.
            box.FilePath = Path.Combine(folder, "missing.txt");
            Ui.Raise(text, "OnLeave", EventArgs.Empty);
            Assert.Equal(Color.Red, text.ForeColor);
            Assert.Equal("File does not exist.", Ui.ErrorOf(box));
            Assert.False(box.FileExists);

            box.FilePath = file;
            Ui.Raise(text, "OnKeyDown", new KeyEventArgs(Keys.Return));
            Assert.Equal(Color.Black, text.ForeColor);
            Assert.Equal("", Ui.ErrorOf(box));
            Assert.True(box.FileExists);
            Assert.Equal(file, box.FileInfo.FullName);
            // One value per check, in order: the missing file, then a.txt.
            Assert.Equal(new[] { false, true }, changes);
        }
    }

    [Fact]
    public void RelativePathsAreWrittenAndResolvedAgainstBasePath()
    {
        // Example: the base is root\base\sub and the file root\data\a.txt, so only the path up to
        // root is shared and the dropped text becomes "..\..\data\a.txt", which AbsolutePath
        // resolves back to the file.
        string basePath = Path.Combine(root, "base", "sub");
        Directory.CreateDirectory(basePath);
        FileTextbox fileBox = new FileTextbox { ShowRelativePath = true, BasePath = basePath };
        FolderTextBox folderBox = new FolderTextBox { ShowRelativePath = true, BasePath = basePath };
        using (Ui.Show(fileBox, folderBox))
        {
            Ui.Raise(Ui.Find<TextBox>(fileBox, "txtFileFolder"), "OnDragDrop", Ui.Drop(file));
            Assert.False(Path.IsPathRooted(fileBox.FilePath));
            Assert.Equal(file, fileBox.AbsolutePath);
            Assert.True(fileBox.CheckPath());
            Assert.True(fileBox.FileExists);
            Assert.Equal(file, fileBox.FileInfo.FullName);

            Ui.Raise(Ui.Find<TextBox>(folderBox, "txtFileFolder"), "OnDragDrop", Ui.Drop(folder));
            Assert.False(Path.IsPathRooted(folderBox.FolderPath));
            Assert.Equal(folder, Path.GetFullPath(Path.Combine(basePath, folderBox.FolderPath)));
            Assert.True(folderBox.CheckPath());

            // Resolved against BasePath this is sub\missing.txt, which does not exist.
            fileBox.FilePath = "missing.txt";
            Assert.False(fileBox.CheckPath());

            // With no base path Path.Combine throws, AbsolutePath falls back to the bare text, and
            // the test expects that bare name not to be found either.
            fileBox.BasePath = null;
            folderBox.BasePath = null;
            Ui.Raise(Ui.Find<TextBox>(fileBox, "txtFileFolder"), "OnLeave", EventArgs.Empty);
            Assert.Equal("File does not exist.", Ui.ErrorOf(fileBox));
            Ui.Raise(Ui.Find<TextBox>(folderBox, "txtFileFolder"), "OnLeave", EventArgs.Empty);
            Assert.Equal("Folder does not exist.", Ui.ErrorOf(folderBox));
        }
    }

    [Fact]
    public void BrowseOpensTheFileDialogWithFilterAndTakesTheChosenFile()
    {
        // Starting from old.txt in the data folder, the dialog opens in that folder with old.txt
        // as its file name.
        FileTextbox box = new FileTextbox { Filter = "Text files|*.txt", FilePath = Path.Combine(folder, "old.txt") };
        List<bool> changes = new List<bool>();
        box.FileChanged += changes.Add;
        using (Ui.Show(box))
        {
            Ui.WithDialog(() => Ui.Find<Button>(box, "cmdBrowse").PerformClick(), dialog =>
            {
                List<ComboBox> boxes = dialog.Controls.OfType<ComboBox>().ToList();
                Assert.Contains(boxes, c => c.Items.Contains("Text files"));
                // The editable combo box holds the file name; writing the full path there and
                // pressing Open chooses a.txt.
                boxes.First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
                dialog.Controls.OfType<Button>().First(b => b.Text == "Open").PerformClick();
            });
            Assert.Equal(file, box.FilePath);
            // A single true from the one CheckPath that follows OK.
            Assert.Equal(new[] { true }, changes);
        }
    }

    [Fact]
    public void DragEnterAcceptsFilesMatchingTheFilterAndDropTakesTheFirst()
    {
        // Traced through DragEnter: "a.txt" ends in "txt", found in "*.TXT", giving Copy; "b.xml"
        // ends in "xml", giving None.
        FileTextbox box = new FileTextbox { DragDropFileFilter = "*.txt" };
        List<bool> changes = new List<bool>();
        box.FileChanged += changes.Add;
        using (Ui.Show(box))
        {
            TextBox text = Ui.Find<TextBox>(box, "txtFileFolder");
            DragEventArgs e = Ui.Drop(file);
            Ui.Raise(text, "OnDragEnter", e);
            Assert.Equal(DragDropEffects.Copy, e.Effect);
            e = Ui.Drop(Path.Combine(folder, "b.xml"));
            Ui.Raise(text, "OnDragEnter", e);
            Assert.Equal(DragDropEffects.None, e.Effect);
            // Data carrying only text has no file list, so it is refused even though the text is a
            // valid path.
            e = new DragEventArgs(new DataObject(DataFormats.Text, file), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None);
            Ui.Raise(text, "OnDragEnter", e);
            Assert.Equal(DragDropEffects.None, e.Effect);
            // Null is turned into ".*" on the next DragEnter, which accepts any file.
            box.DragDropFileFilter = null;
            e = Ui.Drop(Path.Combine(folder, "b.xml"));
            Ui.Raise(text, "OnDragEnter", e);
            Assert.Equal(DragDropEffects.Copy, e.Effect);

            // Two files are dropped and only the first, b.xml, is taken; it does not exist, so the
            // only FileChanged value is false.
            Ui.Raise(text, "OnDragDrop", Ui.Drop(Path.Combine(folder, "b.xml"), file));
            Assert.Equal(Path.Combine(folder, "b.xml"), box.FilePath);
            Assert.Equal(new[] { false }, changes);
        }
    }

    [Fact]
    public void FolderTextBoxChecksTrimsOnEnterAndTakesADroppedFolder()
    {
        FolderTextBox box = new FolderTextBox();
        List<bool> changes = new List<bool>();
        box.FolderChanged += changes.Add;
        using (Ui.Show(box))
        {
            TextBox text = Ui.Find<TextBox>(box, "txtFileFolder");
            box.FolderPath = Path.Combine(root, "missing");
            Ui.Raise(text, "OnLeave", EventArgs.Empty);
            Assert.Equal(Color.Red, text.ForeColor);
            Assert.Equal("Folder does not exist.", Ui.ErrorOf(box));
            Assert.False(box.FolderExists);

            // The test expects the trailing separators to be trimmed once Return is pressed.
            box.FolderPath = folder + @"\\";
            Ui.Raise(text, "OnKeyDown", new KeyEventArgs(Keys.Return));
            Assert.Equal(folder, box.FolderPath);
            Assert.Equal(Color.Black, text.ForeColor);
            Assert.True(box.FolderExists);
            Assert.Equal(folder, box.DirectoryInfo.FullName);

            box.FolderPath = "";
            Ui.Raise(text, "OnDragDrop", Ui.Drop(folder));
            Assert.Equal(folder, box.FolderPath);
            Ui.Raise(text, "OnDragDrop", Ui.Drop(Path.Combine(root, "missing")));
            Assert.Equal("", box.FolderPath);
            // One value per check: the missing folder, the trimmed folder after Return, the
            // dropped folder, then the dropped missing folder, which leaves the text empty.
            Assert.Equal(new[] { false, true, true, false }, changes);
        }
    }

    [Fact]
    public void FolderBrowseInRelativeModeWritesThePathRelativeToBasePath()
    {
        // Both the base and the start folder lie under root; pressing OK keeps the preselected
        // data folder, written as "data" relative to root.
        FolderTextBox box = new FolderTextBox { ShowRelativePath = true, BasePath = root, FolderPath = folder };
        using (Ui.Show(box))
        {
            Ui.WithDialog(() => Ui.Find<Button>(box, "cmdBrowse").PerformClick(),
                dialog => dialog.Controls.OfType<Button>().First(b => b.Text == "OK").PerformClick());
            Assert.Equal("data", box.FolderPath);
            Assert.True(box.CheckPath());
        }
    }
}
