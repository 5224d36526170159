/*
 * Tests XmlTreeview by loading XML from a temp file or an XmlDocument and then checking node
 * labels, image indexes, add and save events, the Error property and the saved document. Each test
 * shows the tree on a real form through Ui.Show and disposes that form with using. Temp files are
 * deleted once the form is closed. Labels flattens the tree so that a whole tree can be compared
 * as one ordered list.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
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

    static XmlDocument Document(string xml)
    {
        XmlDocument doc = new XmlDocument();
        doc.LoadXml(xml);
        return doc;
    }

    static IEnumerable<string> Labels(TreeNodeCollection nodes)
    {
        // Depth-first preorder: each node's text comes before its descendants, so the Config tree
        // yields config, item, item.
        return nodes.Cast<TreeNode>().SelectMany(n => new[] { n.Text }.Concat(Labels(n.Nodes)));
    }

    [Fact]
    public void LoadXmlFillsTheTreeWithImagesAndEvents()
    {
        XmlTreeview tree = new XmlTreeview { ImageList = new ImageList(), DefaultImageIndex = 3, DefaultSelectedImageIndex = 4 };
        tree.TreeNodeImages["item"] = 1;
        tree.TreeNodeSelectedImages["item"] = 2;
        List<string> added = new List<string>();
        int completed = 0;
        tree.onAddNode += (x, t) => { added.Add(x.Name); return t; };
        tree.onLoadComplete += t => completed++;
        // The trailing comment is a non-element node; the asserts below expect only three tree
        // nodes and three onAddNode calls, so the comment must produce neither.
        string file = TempFile(Config + "<!-- comment -->");
        using (Ui.Show(tree))
        {
            Assert.True(tree.LoadXml(file));
            Assert.Equal(new[] { "config", "item", "item" }, Labels(tree.Nodes));
            Assert.Equal(new[] { "config", "item", "item" }, added);
            Assert.Equal(1, completed);
            TreeNode root = tree.Nodes[0];
            // The root has no "item" entry in either map, so it falls back to the defaults 3 and
            // 4, while each item gets the mapped 1 and 2.
            Assert.Equal(new[] { 3, 4, 1, 2 }, new[] { root.ImageIndex, root.SelectedImageIndex, root.Nodes[0].ImageIndex, root.Nodes[0].SelectedImageIndex });
            tree.TreeNodeImages["config"] = 5;
            Assert.True(tree.LoadXml(file));
            // Only the plain image map gained a "config" entry, so the reloaded root takes 5 but
            // its selected image stays at the default 4.
            Assert.Equal(new[] { 5, 4 }, new[] { tree.Nodes[0].ImageIndex, tree.Nodes[0].SelectedImageIndex });
        }
        File.Delete(file);
    }

    [Fact]
    public void LoadXmlLabelsByInnerTextOrAttribute()
    {
        XmlTreeview tree = new XmlTreeview { TreeNodeTextSource = TreeNodeTextSources.XmlNodeInnerText };
        using (Ui.Show(tree))
        {
            Assert.True(tree.LoadXml(Document(Config)));
            // The root's inner text joins its children's texts, "1" and "2", into "12".
            Assert.Equal(new[] { "12", "1", "2" }, Labels(tree.Nodes));
            tree.TreeNodeTextSource = TreeNodeTextSources.XmlNodeAttribute;
            tree.XmlAttributeName = "name";
            // Substring(8) drops the leading "<config>" (8 characters), leaving the same items and
            // closing tag under a root that now carries name="c".
            Assert.True(tree.LoadXml(Document("<config name=\"c\">" + Config.Substring(8))));
            Assert.Equal(new[] { "c", "a", "b" }, Labels(tree.Nodes));
        }
    }

    [Fact]
    public void LoadXmlFailsWithErrorOnBadXmlOrAMissingLabelAttribute()
    {
        XmlTreeview tree = new XmlTreeview { TreeNodeTextSource = TreeNodeTextSources.XmlNodeAttribute, XmlAttributeName = "name" };
        string broken = TempFile("<config><item>");
        string unlabelled = TempFile("<config name=\"c\"><item name=\"a\"/><item/></config>");
        using (Ui.Show(tree))
        {
            Assert.False(tree.LoadXml(broken));
            // A parse failure is reported as a wrapper whose InnerException is the XmlException.
            Assert.IsType<XmlException>(tree.Error.InnerException);
            Assert.False(tree.LoadXml(unlabelled));
            Assert.NotNull(tree.Error.InnerException);
            // The second item lacks the name attribute, so the load fails and leaves no nodes
            // behind.
            Assert.Empty(tree.Nodes);
        }
        File.Delete(broken);
        File.Delete(unlabelled);
    }

    [Fact]
    public void AFailedLoadDoesNotFailTheNextOne()
    {
        XmlTreeview tree = new XmlTreeview();
        using (Ui.Show(tree))
        {
            Assert.False(tree.LoadXml(Path.Combine(Path.GetTempPath(), "missing.xml")));
            // Unlike a parse error, a missing file is stored in Error directly rather than as its
            // inner exception.
            Assert.IsType<FileNotFoundException>(tree.Error);
            Assert.True(tree.LoadXml(Document(Config)));
            // A later successful load resets Error to null.
            Assert.Null(tree.Error);
        }
    }

    [Fact]
    public void NodeDataIsReadAndWrittenThroughTheElement()
    {
        XmlTreeview tree = new XmlTreeview();
        using (Ui.Show(tree))
        {
            tree.LoadXml(Document(Config));
            // The second item under the root, the one named "b".
            TreeNode item = tree.Nodes[0].Nodes[1];
            Assert.Equal("b", tree.GetTreeNodeAttribute(item, "name"));
            Assert.Equal("2", tree.GetTreeNodeInnerText(item));
            tree.SetTreeNodeAttribute(item, "name", "z");
            tree.SetTreeNodeInnerText(item, "9");
            // Both setters change the element in place, so its OuterXml shows the new attribute
            // value and text.
            Assert.Equal("<item name=\"z\">9</item>", tree.GetTreeNodeXml(item).OuterXml);
            XmlElement other = Document("<other/>").DocumentElement;
            tree.SetTreeNodeXml(item, other);
            Assert.Same(other, tree.GetTreeNodeXml(item));
        }
    }

    [Fact]
    public void SaveXmlToDiskCreatesTheFileWithTheDocumentAsItWas()
    {
        XmlTreeview tree = new XmlTreeview();
        // A random name under the temp folder is not created beforehand, so the save itself must
        // create the file.
        string target = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        List<string> saved = new List<string>();
        int completed = 0;
        tree.onSaveNode += (t, x) => { saved.Add(t.Text); return x; };
        tree.onSaveComplete += t => completed++;
        using (Ui.Show(tree))
        {
            Assert.True(tree.LoadXml(Document(Config)));
            Assert.True(tree.SaveXmlToDisk(target));
        }
        XmlDocument written = new XmlDocument();
        written.Load(target);
        Assert.Equal(Config, written.DocumentElement.OuterXml);
        // onSaveNode is called for the two items but not for the root.
        Assert.Equal(new[] { "item", "item" }, saved);
        Assert.Equal(1, completed);
        File.Delete(target);
    }

    [Fact]
    public void ARootWithoutChildElementsIsSavedOnce()
    {
        XmlTreeview tree = new XmlTreeview();
        string file = TempFile("<note lang=\"en\">hello</note>");
        using (Ui.Show(tree))
        {
            Assert.True(tree.LoadXml(file));
            // A root with only text and an attribute appears exactly once in the rebuilt document.
            Assert.Equal("<note lang=\"en\">hello</note>", tree.GetXmlDocument().OuterXml);
        }
        File.Delete(file);
    }

    [Fact]
    public void SavingAnEmptyTreeFailsWithError()
    {
        XmlTreeview tree = new XmlTreeview();
        int completed = 0;
        tree.onSaveComplete += t => completed++;
        string target = Path.GetTempFileName();
        using (Ui.Show(tree))
        {
            Assert.Null(tree.GetXmlDocument());
            Assert.False(tree.SaveXmlToDisk(target));
            Assert.NotNull(tree.Error);
            // Even when saving fails, onSaveComplete still runs once.
            Assert.Equal(1, completed);
        }
        File.Delete(target);
    }
}
