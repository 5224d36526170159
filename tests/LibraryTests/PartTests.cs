using System.Data;
using System.IO;
using Xunit;

public class PartTests
{
    static string TempFile(string text)
    {
        string path = Path.GetTempFileName();
        File.WriteAllText(path, text);
        return path;
    }

    [Fact]
    public void ConvertCSVTo2DArrayGivesEmptyStringsForShortRows()
    {
        string file = TempFile("a,b,c\n1,2\n");
        Assert.Equal(new string[,] { { "1", "2", "" } }, CSV.ConvertCSVTo2DArray(file, true));
        File.Delete(file);
    }

    [Fact]
    public void AlphabeticSortReturnsTheRowsInOrder()
    {
        DataTable table = new DataTable();
        table.Columns.Add("Name");
        foreach (string name in new[] { "b", "a", "c" }) table.Rows.Add(name);
        DataTable ascending = DatatableFuncs.AlphabeticSort(table, "Name", DatatableFuncs.SortMethod.Ascending);
        Assert.Equal("a,b,c", string.Join(",", Column(ascending)));
        DataTable descending = DatatableFuncs.AlphabeticSort(table, "Name", DatatableFuncs.SortMethod.Descending);
        Assert.Equal("c,b,a", string.Join(",", Column(descending)));
    }

    static System.Collections.Generic.IEnumerable<string> Column(DataTable table)
    {
        foreach (DataRow row in table.Rows) yield return (string)row[0];
    }

    [Fact]
    public void PathSplitAndPathMakeRoundTripDriveAndUncPaths()
    {
        FileTools.FileToolsSplitPath unc = FileTools.PathSplit(@"\\server\share\f.txt");
        Assert.Equal(new[] { @"\\server", @"\share\", "f", "txt" }, new[] { unc.Drive, unc.Path, unc.Filename, unc.Extension });
        Assert.Equal(@"\\server\share\f.txt", FileTools.PathMake(unc.Drive, unc.Path, unc.Filename, unc.Extension));
        FileTools.FileToolsSplitPath drive = FileTools.PathSplit(@"C:\dir\a.tar.gz");
        Assert.Equal(new[] { "C:", @"\dir\", "a.tar", "gz" }, new[] { drive.Drive, drive.Path, drive.Filename, drive.Extension });
        Assert.Equal(@"C:\dir\a.tar.gz", FileTools.PathMake(drive.Drive, drive.Path, drive.Filename, drive.Extension));
    }
}
