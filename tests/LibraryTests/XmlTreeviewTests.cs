using System.IO;
using System.Xml;
using garsavo;
using Xunit;

public class XmlTreeviewTests
{
    const string Config = "<config><item name=\"a\">1</item><item name=\"b\">2</item></config>";

    static string TempFile(string text)
    {
        string path = Path.GetTempFileName();
        File.WriteAllText(path, text);
        return path;
    }

    [Fact]
    public void AFailedLoadDoesNotFailTheNextOne()
    {
        XmlTreeview tree = new XmlTreeview();
        using (Ui.Show(tree))
        {
            Assert.False(tree.LoadXml(Path.Combine(Path.GetTempPath(), "missing.xml")));
            Assert.IsType<FileNotFoundException>(tree.Error);
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(Config);
            Assert.True(tree.LoadXml(doc));
            Assert.Null(tree.Error);
        }
    }

    [Fact]
    public void SaveXmlToDiskWritesTheLoadedDocumentBackAsItWas()
    {
        XmlTreeview tree = new XmlTreeview();
        string source = TempFile(Config);
        string target = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        using (Ui.Show(tree))
        {
            Assert.True(tree.LoadXml(source));
            Assert.True(tree.SaveXmlToDisk(target));
        }
        XmlDocument saved = new XmlDocument();
        saved.Load(target);
        Assert.Equal(Config, saved.DocumentElement.OuterXml);
        File.Delete(source);
        File.Delete(target);
    }
}
