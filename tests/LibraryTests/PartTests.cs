/*
 * Checks the smaller library helpers one behaviour per test: CSV parsing into tables and arrays,
 * sorting, path splitting and building, file array input and output and comparison, folder walking
 * order and cancelling, recursive enabling of group boxes, regex helpers, rich text logging, shell
 * context menu registration and delimited substring extraction. Tests that touch the file system
 * or registry create their own temporary files, folders or keys and remove them at the end.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

public class PartTests
{
    /// <summary>
    /// Creates a new temp file and overwrites it with text; the caller must delete it.
    /// </summary>
    static string TempFile(string text)
    {
        string path = Path.GetTempFileName();
        File.WriteAllText(path, text);
        return path;
    }

    /// <summary>
    /// Reads the first column of each row as a string, in row order.
    /// </summary>
    static IEnumerable<string> Column(DataTable table)
    {
        return table.Rows.Cast<DataRow>().Select(row => (string)row[0]);
    }

    [Fact]
    public void CsvFileSkipsCommentsNamesColumnsFromTheHeaderAndWidensForLongRows()
    {
        // Traced: both "#" lines are skipped, "Name, Age" is the header, " a , 1 " is trimmed to a
        // and 1, and "b,2,extra" brings a third field.
        string file = TempFile("# exported\nName, Age\n a , 1 \n# note\nb,2,extra\n");
        DataTable table = CSV.PopulateDataTableFromUploadedFile(file, true);
        // Header names keep the space after the comma (" Age"), while the added column gets a
        // generated name from its one-based position.
        Assert.Equal("Name, Age,Column-3", CSV.DatatableHeadertoString(table));
        Assert.Equal(2, table.Rows.Count);
        Assert.Equal("a,1,", CSV.DataRowtoString(table.Rows[0]));
        // The first row is shorter than the widened table, so its added cell is DBNull, which
        // DataRowtoString shows as empty.
        Assert.Equal(DBNull.Value, table.Rows[0][2]);
        Assert.Equal("b,2,extra", CSV.DataRowtoString(table.Rows[1]));
        File.Delete(file);
    }

    [Fact]
    public void CsvStreamWithoutHeaderKeepsTheFirstLineAsData()
    {
        // Without a header every column gets a generated name and "x,,y" stays as the first data
        // row.
        DataTable table = CSV.PopulateDataTableFromUploadedFile(new MemoryStream(Encoding.UTF8.GetBytes("x,,y\n1,2,3\n")), false);
        Assert.Equal("Column-1,Column-2,Column-3", CSV.DatatableHeadertoString(table));
        Assert.Equal(new[] { "x", "1" }, Column(table));
        Assert.Equal(new[] { "x", "", "y" }, CSV.CsvSplit("x,,y"));
        // A quoted field keeps its comma and loses its quotes.
        Assert.Equal(new[] { "1", "Smith, John", "3" }, CSV.CsvSplit("1,\"Smith, John\",3"));
    }

    [Fact]
    public void ConvertCSVTo2DArrayGivesEmptyStringsForShortRows()
    {
        string file = TempFile("a,b,c\n1,2\n");
        // With the header line skipped, the two-field row is padded to the header's three columns
        // with "".
        Assert.Equal(new string[,] { { "1", "2", "" } }, CSV.ConvertCSVTo2DArray(file, true));
        File.Delete(file);
    }

    [Fact]
    public void AlphabeticSortReturnsTheRowsInOrder()
    {
        DataTable table = new DataTable();
        table.Columns.Add("Name");
        foreach (string name in new[] { "b", "a", "c" }) table.Rows.Add(name);
        // Both sorts start from the same unsorted table, b a c.
        DataTable ascending = DatatableFuncs.AlphabeticSort(table, "Name", DatatableFuncs.SortMethod.Ascending);
        Assert.Equal(new[] { "a", "b", "c" }, Column(ascending));
        DataTable descending = DatatableFuncs.AlphabeticSort(table, "Name", DatatableFuncs.SortMethod.Descending);
        Assert.Equal(new[] { "c", "b", "a" }, Column(descending));
    }

    [Fact]
    public void PathSplitAndPathMakeRoundTripDriveAndUncPaths()
    {
        // For a UNC path the server counts as the drive and the share starts the path; the
        // extension comes without its dot.
        FileTools.FileToolsSplitPath unc = FileTools.PathSplit(@"\\server\share\f.txt");
        Assert.Equal(new[] { @"\\server", @"\share\", "f", "txt" }, new[] { unc.Drive, unc.Path, unc.Filename, unc.Extension });
        Assert.Equal(@"\\server\share\f.txt", FileTools.PathMake(unc.Drive, unc.Path, unc.Filename, unc.Extension));
        FileTools.FileToolsSplitPath drive = FileTools.PathSplit(@"C:\dir\a.tar.gz");
        // Only the last dot separates the extension, so "a.tar.gz" splits into "a.tar" and "gz".
        Assert.Equal(new[] { "C:", @"\dir\", "a.tar", "gz" }, new[] { drive.Drive, drive.Path, drive.Filename, drive.Extension });
        Assert.Equal(@"C:\dir\a.tar.gz", FileTools.PathMake(drive.Drive, drive.Path, drive.Filename, drive.Extension));
    }

    [Fact]
    public void PathMakeBuildsEachShape()
    {
        // A folder with no file name loses its trailing backslash, an extension may come with or
        // without its dot, a drive is dropped when the folder is empty, and a drive alone gets a
        // root backslash.
        Assert.Equal(@"C:\dir\f", FileTools.PathMake("C:", @"\dir\", "f"));
        Assert.Equal(@"C:\dir", FileTools.PathMake("C:", @"\dir\"));
        Assert.Equal("f.txt", FileTools.PathMake("", "", "f", ".txt"));
        Assert.Equal("f.txt", FileTools.PathMake("C:", "", "f", "txt"));
        Assert.Equal(@"dir\f.txt", FileTools.PathMake("", @"dir\", "f", "txt"));
        Assert.Equal(@"C:\", FileTools.PathMake("C:"));
    }

    [Fact]
    public void FileArraysTempPathsAndCompare()
    {
        List<string> lines = new List<string> { "one", "", "three" };
        string first = Path.GetTempFileName();
        string second = Path.GetTempFileName();
        // Round trip including an empty line; the read replaces the "old" entry instead of
        // appending to it.
        FileTools.FileWriteFromArray(first, ref lines);
        List<string> read = new List<string> { "old" };
        FileTools.FileReadToArray(first, ref read);
        Assert.Equal(lines, read);

        // Expected: a bare name of the form tmp...txt, not a full path, and no file created.
        string temp = FileTools.GetTempFilePath("txt", true);
        Assert.Matches(@"^tmp[^\\/]*\.txt$", temp);
        Assert.False(File.Exists(temp));

        File.WriteAllText(second, File.ReadAllText(first));
        // Compare is true for equal content and false for same-length different content, different
        // length, a missing file and an empty path.
        Assert.True(FileTools.File_Compare(first, second));
        File.WriteAllText(second, File.ReadAllText(first).Replace("one", "two"));
        Assert.False(FileTools.File_Compare(first, second));
        File.WriteAllText(second, "one");
        Assert.False(FileTools.File_Compare(first, second));
        Assert.False(FileTools.File_Compare(first, second + ".missing"));
        Assert.False(FileTools.File_Compare(first, ""));
        File.Delete(first);
        File.Delete(second);
    }

    /// <summary>
    /// Builds root with a.txt and sub\b.txt and returns root; the caller deletes it.
    /// </summary>
    static string WalkTree()
    {
        string root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(Path.Combine(root, "sub"));
        File.WriteAllText(Path.Combine(root, "a.txt"), "a");
        File.WriteAllText(Path.Combine(root, "sub", "b.txt"), "b");
        return root;
    }

    /// <summary>
    /// Turns every walker event into a string so their whole order can be asserted as one list.
    /// </summary>
    static List<string> Record(FolderWalker walker)
    {
        List<string> events = new List<string>();
        walker.Starting += () => events.Add("start");
        walker.NewFolder += d => events.Add("folder " + d.Name);
        walker.NewFolderFiles += f => events.Add("files " + f.Count);
        walker.NewFile += f => events.Add("file " + f.Name);
        walker.Finished += (folders, files) => events.Add("finished " + folders.Count + " " + files.Count);
        return events;
    }

    [Fact]
    public void FolderWalkerWalksDepthFirstWithFilesFirst()
    {
        string root = WalkTree();
        FolderWalker walker = new FolderWalker(root);
        List<string> events = Record(walker);
        walker.Start();
        // A folder's files are reported before its subfolders are entered; Finished receives two
        // folders and two files.
        Assert.Equal(new[] { "start", "folder " + Path.GetFileName(root), "files 1", "file a.txt",
            "folder sub", "files 1", "file b.txt", "finished 2 2" }, events);
        Directory.Delete(root, true);
    }

    [Fact]
    public void FolderWalkerFilesLastNoRecursionAndCancel()
    {
        string root = WalkTree();
        FolderWalker walker = new FolderWalker(root) { ProcessFilesFirst = false };
        List<string> events = Record(walker);
        walker.Start();
        // With files last, sub is walked first, so root's a.txt comes after b.txt.
        Assert.Equal(new[] { "start", "folder " + Path.GetFileName(root), "folder sub", "files 1", "file b.txt",
            "files 1", "file a.txt", "finished 2 2" }, events);

        // The second argument turns recursion off, so sub is never visited.
        walker = new FolderWalker(root, false);
        events = Record(walker);
        walker.Start();
        Assert.Equal(new[] { "start", "folder " + Path.GetFileName(root), "files 1", "file a.txt", "finished 1 1" }, events);

        walker = new FolderWalker(root);
        events = Record(walker);
        // Subscribed after the recording handler, so the root folder is still recorded and its
        // files still reported before the walk stops, and Finished is still raised.
        walker.NewFolder += d => walker.Cancel();
        walker.Start();
        Assert.Equal(new[] { "start", "folder " + Path.GetFileName(root), "files 1", "file a.txt", "finished 1 1" }, events);
        Directory.Delete(root, true);
    }

    [Fact]
    public void FrameEnableSetsNestedBoxesAndTheirControls()
    {
        GroupBox outer = new GroupBox { Name = "outer" };
        GroupBox inner = new GroupBox { Name = "inner" };
        Button button = new Button { Name = "button" };
        // The inner text box starts disabled, so the test shows enabling reaches controls at every
        // nesting level.
        TextBox text = new TextBox { Name = "text", Enabled = false };
        inner.Controls.Add(text);
        outer.Controls.Add(button);
        outer.Controls.Add(inner);
        using (Ui.Show(outer))
        {
            FrameControl.FrameEnable(ref outer, false);
            Assert.False(outer.Enabled || inner.Enabled || button.Enabled || text.Enabled);
            FrameControl.FrameEnable(ref outer, true);
            Assert.True(outer.Enabled && inner.Enabled && button.Enabled && text.Enabled);
        }
    }

    [Fact]
    public void RegExpTestsReplacesAndReturnsMatches()
    {
        Assert.True(RegExp.StringRegExpTest("order 42", @"\d+"));
        Assert.False(RegExp.StringRegExpTest("order", @"\d+"));
        // "$1" inserts the first captured group in place of the match.
        Assert.Equal("order #42", RegExp.StringRegExpReplace("order 42", @"(\d+)", "#$1", 0));
        // Every match is returned in order; no match gives an empty list.
        Assert.Equal(new[] { "4", "42" }, RegExp.StringRegExpReturnList("4 and 42", @"\d+"));
        Assert.Empty(RegExp.StringRegExpReturnList("none", @"\d+"));
        Assert.Equal("42", RegExp.StringRegExpReturnString("order 42", @"\d+"));
        Assert.Equal("", RegExp.StringRegExpReturnString("order", @"\d+"));
        Assert.Equal("42", RegExp.StringRegExpReturnGroupValue("order 42", @"(\w+) (\d+)", 2));
        // A group number beyond the pattern's groups gives "".
        Assert.Equal("", RegExp.StringRegExpReturnGroupValue("order 42", @"(\w+) (\d+)", 5));
    }

    [Fact]
    public void RichTextLogWriterAppendsLinesWithFontAndAlignment()
    {
        RichTextBox box = new RichTextBox();
        using (Ui.Show(box))
        {
            RichTextLogWriter writer = new RichTextLogWriter(box);
            Font bold = new Font(box.Font, FontStyle.Bold);
            writer.RichTextWriteLine("first");
            writer.RichTextWriteLine("second", bold, HorizontalAlignment.Center);
            // Each call appends a line break; carriage returns are stripped so the comparison does
            // not depend on how the box stores line breaks.
            Assert.Equal("first\nsecond\n", box.Text.Replace("\r", ""));
            // Selecting the second line lets its alignment and font be read back.
            box.Select(box.Text.IndexOf("second"), 6);
            Assert.Equal(HorizontalAlignment.Center, box.SelectionAlignment);
            Assert.True(box.SelectionFont.Bold);
        }
    }

    [Fact]
    public void ShellContextMenuRegistersAndUnregistersUnderTheProgId()
    {
        // Random names keep the test away from existing file associations.
        string extension = ".testext" + Guid.NewGuid().ToString("N");
        string progId = "testfile" + Guid.NewGuid().ToString("N");
        // The extension's default value names the ProgID, under which Register is expected to
        // write the verb.
        using (RegistryKey key = Registry.ClassesRoot.CreateSubKey(extension)) key.SetValue("", progId);
        try
        {
            // Expected layout: progId\shell\Convert holds the menu text and its command subkey
            // holds the command line.
            ShellContextMenu.Register(extension, "Convert", "Convert here", "convert \"%1\"");
            using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(progId + @"\shell\Convert"))
                Assert.Equal("Convert here", key.GetValue(""));
            using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(progId + @"\shell\Convert\command"))
                Assert.Equal("convert \"%1\"", key.GetValue(""));
            ShellContextMenu.Unregister(extension, "Convert");
            Assert.Null(Registry.ClassesRoot.OpenSubKey(progId + @"\shell\Convert"));
            // Removing a verb that is already gone is expected not to throw.
            ShellContextMenu.Unregister(extension, "Convert");
        }
        finally
        {
            // The false argument keeps DeleteSubKeyTree from throwing when a key is already gone.
            Registry.ClassesRoot.DeleteSubKeyTree(extension, false);
            Registry.ClassesRoot.DeleteSubKeyTree(progId, false);
        }
    }

    [Fact]
    public void ReturnTextBetweenCharWithAndWithoutTheDelimiters()
    {
        // true keeps the delimiters in the result, false strips them.
        Assert.Equal("[ab]", StringTools.ReturnTextBetweenChar("x[ab]y", '[', ']', true));
        Assert.Equal("ab", StringTools.ReturnTextBetweenChar("x[ab]y", '[', ']', false));
        // Identical opening and closing characters work.
        Assert.Equal("b", StringTools.ReturnTextBetweenChar("a'b'c", '\'', '\'', false));
        // A missing closing or opening delimiter gives "".
        Assert.Equal("", StringTools.ReturnTextBetweenChar("x[ab", '[', ']', true));
        Assert.Equal("", StringTools.ReturnTextBetweenChar("xab]", '[', ']', true));
    }
}
