namespace garsavo
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.IO;
	using System.Windows.Forms;
	using System.Xml;

	public delegate void LoadCompleteHandler(XmlTreeview xtv);
	public delegate void SaveCompleteHandler(XmlTreeview xtv);
	public delegate TreeNode AddNodeHandler(XmlNode xNode, TreeNode tNode);
	public delegate XmlNode SaveNodeHandler(TreeNode tNode, XmlNode xNode);

	/// <summary>
	/// These values choose where each node's label comes from: the element name, its inner text, or
	/// the attribute named by XmlAttributeName.
	/// </summary>
	public enum TreeNodeTextSources {XmlNodeName=0, XmlNodeInnerText=1, XmlNodeAttribute=2}

	/// <summary>
	/// XmlTreeView displays  Xml Documents. Derived from TreeView.
	/// </summary>
	public class XmlTreeview : System.Windows.Forms.TreeView
	{
	    /* public variables */
		public XmlDocument sourceXml;
		/// <summary>
		/// These tables map element names to boxed int image indexes. A name with no entry falls
		/// back to DefaultImageIndex.
		/// </summary>
		public Hashtable TreeNodeImages = new Hashtable();
		public Hashtable TreeNodeSelectedImages = new Hashtable();
		public Exception Error=null;
		public int DefaultImageIndex=0;
		public int DefaultSelectedImageIndex=0;
		public bool UseStandardImageIndexForSelected=false;
		public string XmlAttributeName=null;
		public TreeNodeTextSources TreeNodeTextSource = TreeNodeTextSources.XmlNodeName;

	    // Required designer variable.
	    private System.ComponentModel.Container components=null;

		public XmlTreeview()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		public event LoadCompleteHandler onLoadComplete;
		public event SaveCompleteHandler onSaveComplete;
		public event AddNodeHandler onAddNode;
		public event SaveNodeHandler onSaveNode;

		#region Component Designer generated code	
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Name = "XmlTreeview";
		}
		#endregion
        
        /// <summary>
        /// loadXml(XmlDocument doc) Load the XmlDocument from an existing object and update the Nodes
        /// </summary>
        public bool LoadXml(XmlDocument doc)
		{
			this.Error = null;
			// As when loading from a file, the new document replaces the old tree.
			this.Nodes.Clear();
			this.sourceXml = doc;
			AddTreeNode(sourceXml.DocumentElement,null);
			if(Error!=null)
			{
				// The traversal exception is kept as InnerException under a more general message.
				Exception xe = new Exception("\n\nError occurred whilst adding nodes to tree, please check your configuration.",Error);
				this.Error = xe;
				return false;
			}
			if(onLoadComplete!=null)
			{
				onLoadComplete(this);
			}
			return true;
		}
        
		/// <summary>
		/// loadXml(string path) Load a new XmlDocument from disk and update the nodes
		/// </summary>
		public bool LoadXml(string path)
		{
			this.Error = null;
			XmlDocument doc = new XmlDocument();
			// With no resolver, external DTDs and entities are not fetched while the document is
			// parsed.
			doc.XmlResolver = null;
			StreamReader sr=null;
			// The old tree is cleared before the file is opened, so any failure leaves the control
			// empty.
			this.Nodes.Clear();
			try
			{
				sr = new StreamReader(path);
			}
			catch(FileNotFoundException fnfe)
			{
				Error = fnfe;
				return false;
			}
			try
			{
				doc.Load(sr);
			}
			catch(XmlException xe)
			{
				Exception ee = new Exception("\n\nPlease check that the source Xml Document is parseable.",xe);
				this.Error = ee;
				return false;
			}
			finally
			{
				// The reader is closed whether or not parsing succeeds.
				sr.Close();
			}
			// The document is kept only after a full parse, so a parse failure does not replace
			// the stored document.
			this.sourceXml = doc;
			AddTreeNode(sourceXml.DocumentElement,null);
			if(Error!=null)
			{
				Exception ee = new Exception("\n\nError occurred whilst adding nodes to tree, please check your configuration.",Error);
				this.Error=ee;
				return false;
			}
			if(onLoadComplete!=null)
			{
				onLoadComplete(this);
			}
			return true;
		}


		/// <summary>
		/// ProcessTreeNode - internal function that handles most of the nodecreation
		/// </summary>
		private TreeNode ProcessTreeNode(XmlNode xNode,TreeNodeCollection tCol)
		{
			TreeNode tNode = new TreeNode();
			switch(TreeNodeTextSource)
			{
				case TreeNodeTextSources.XmlNodeAttribute:
					// Attribute mode needs every element to carry the attribute named by
					// XmlAttributeName. A missing attribute throws here, and AddTreeNode catches
					// it into Error.
					tNode = tCol.Add(xNode.Attributes[XmlAttributeName].Value);
					break;
				
				case TreeNodeTextSources.XmlNodeInnerText:
					tNode = tCol.Add(xNode.InnerText);
					break;
				
				case TreeNodeTextSources.XmlNodeName:
					tNode = tCol.Add(xNode.Name);
					break;
			}
			// Tag keeps the source node. The getters and setters cast it to XmlElement, which
			// holds because only elements are added.
			tNode.Tag = xNode;
			if(ImageList!=null)
			{
				if(TreeNodeImages[xNode.Name]!=null)
				{
					tNode.ImageIndex = (int)TreeNodeImages[xNode.Name];
					if(UseStandardImageIndexForSelected)
					{
						// When UseStandardImageIndexForSelected is set, selected nodes reuse the
						// normal image and the selected-image table is not read.
						tNode.SelectedImageIndex = (int)TreeNodeImages[xNode.Name];
					}
					else
					{
						// A name with no selected-image entry falls back to DefaultSelectedImageIndex.
						tNode.SelectedImageIndex = (int)(TreeNodeSelectedImages[xNode.Name] ?? DefaultSelectedImageIndex);
					}
				}
				else
				{
					tNode.ImageIndex = DefaultImageIndex;
					if(UseStandardImageIndexForSelected)
					{
						tNode.SelectedImageIndex = DefaultImageIndex;
					}
					else
					{
						tNode.SelectedImageIndex = DefaultSelectedImageIndex;
					}
				}
				// onAddNode only runs when an ImageList is set. The node it returns becomes the
				// parent that this node's child elements are added under.
				if(onAddNode!=null)
				{
					tNode = onAddNode(xNode,tNode);
				}
			}
			
			return tNode;
		}
		
		/// <summary>
		/// AddTreeNode - internal function, adds processed nodes to the treeview
		/// </summary>
		private void AddTreeNode(XmlNode inXmlNode, TreeNode inTreeNode)
		{
			// A null parent marks the document root, which goes into the control's top-level Nodes
			// collection.
			if(inTreeNode==null)
			{
				try
				{
					inTreeNode = ProcessTreeNode(inXmlNode,this.Nodes);
				}
				catch(Exception e)
				{
					this.Error = e;
					this.Nodes.Clear();
				}
			}
			if(inXmlNode.HasChildNodes)
			{
				XmlNode newXmlNode;
				TreeNode newTreeNode;
				XmlNodeList nodeList;
				int i;
				nodeList=inXmlNode.ChildNodes;
				// A failing child records Error and clears the whole tree, but the loop keeps
				// going over the remaining siblings, so the caller only sees the last exception.
				for(i=0; i<=nodeList.Count-1; i++)
				{
					try
					{
						newXmlNode=inXmlNode.ChildNodes[i];
						// Text, comment and other non-element children are skipped. Their content
						// only reaches the rebuilt XML through the InnerText copy.
						if(newXmlNode.NodeType==XmlNodeType.Element)
						{
							newTreeNode=ProcessTreeNode(newXmlNode,inTreeNode.Nodes);
							AddTreeNode(newXmlNode,newTreeNode);
						}
					}
					catch(Exception e)
					{
						this.Error = e;
						this.Nodes.Clear();
					}
				}
			}
		}

		/// <summary>
		/// GetTreeNodeXml(TreeNode tNode) return the XmlElement object associated with a treenode
		/// </summary>
		public XmlElement GetTreeNodeXml(TreeNode tNode)
		{
			return (XmlElement)tNode.Tag;
		}
		
		/// <summary>
		/// SetTreeNodeXml(TreeNode tNode) association a treenode with an XmlElement object
		/// </summary>
		public void SetTreeNodeXml(TreeNode tNode,XmlElement xEl)
		{
			tNode.Tag = xEl;
		}
		
		/// <summary>
		/// SetTreeNodeAttribute(TreeNode tNode, string attName, string attValue) Set an attribute value 
        /// for a given treenode and attribute name
		/// </summary>
		public void SetTreeNodeAttribute(TreeNode tNode,string attName, string attValue)
		{
			XmlElement xEl = (XmlElement)tNode.Tag;
			xEl.Attributes[attName].Value=attValue;
		}
		
		/// <summary>
		/// GetTreeNodeAttribute(TreeNode tNode, string attName) Get an attribute value for a 
		/// given treenode and attribute name
		/// </summary>
		public string GetTreeNodeAttribute(TreeNode tNode,string attName)
		{
			XmlElement xEl = (XmlElement)tNode.Tag;
			return xEl.Attributes[attName].Value;
		}
		
		/// <summary>
		/// SetTreeNodeInnerText(TreeNode tNode, string innerText) Set an innertext value 
        /// for a given treenode
		/// </summary>
		public void SetTreeNodeInnerText(TreeNode tNode,string innerText)
		{
			XmlElement xEl = (XmlElement)tNode.Tag;
			xEl.InnerText=innerText;
		}
		
		/// <summary>
		/// GetTreeNodeInnerText(TreeNode tNode) Get an innertext value for a 
		/// given treenode
		/// </summary>
		public string GetTreeNodeInnerText(TreeNode tNode)
		{
			XmlElement xEl = (XmlElement)tNode.Tag;
			return xEl.InnerText;
		}

		/// <summary>
		/// SaveXmlToDisk(string path) Save the XmlDocument to Disk - creates it if it doesn't exist
		/// </summary>
		public bool SaveXmlToDisk(string path)
		{
			FileStream fs=null;

			try
			{
				// An absent file is created empty first. The StreamWriter then writes over the
				// file from the start.
				if(!File.Exists(path))
				{
					fs = new FileStream(path,FileMode.CreateNew);
					fs.Close();
				}
				// GetXmlDocument returns null for an empty tree. Save then throws, the writer is
				// closed all the same, and the catch below reports it through Error.
				using(StreamWriter sw = new StreamWriter(path))
				{
					this.GetXmlDocument().Save(sw);
					sw.Close();
				}
			}
			catch(Exception ex)
			{
				this.Error = ex;
				// onSaveComplete fires on failure as well as on success. Handlers should check
				// Error to tell the two apart.
				if(onSaveComplete!=null)
				{
					onSaveComplete(this);
				}
				return false;
			}
			if(onSaveComplete!=null)
			{
				onSaveComplete(this);
			}
			return true;
		}

		/// <summary>
		/// GetXmlDocument() Obtains the current XmlDocument from the TreeView and outputs
		/// a new XmlDocument to return. Does not update sourceXml
		/// </summary>
		public XmlDocument GetXmlDocument()
		{
			XmlDocument doc=new XmlDocument();
			XmlElement tXml;
			XmlAttribute att;
			int i;
			// With no tree nodes there is nothing to rebuild from, so callers must handle null.
			if(this.Nodes.Count==0) // Return null if there is no nodes in the treeview
			{
				return null;
			}
			tXml=GetTreeNodeXml(this.Nodes[0]);
			// The root is rebuilt from the element in the first node's Tag. Any later edits to the
			// original document are read back from that element.
			doc.AppendChild(doc.CreateElement(GetTreeNodeXml(this.Nodes[0]).Name));
			// Only an element whose tree node has no child nodes takes the inner text, which would
			// otherwise repeat the text of all its descendants.
			if(this.Nodes[0].Nodes.Count==0)
			{
				doc.DocumentElement.InnerText=tXml.InnerText;
			}
			for(i=0; i<=tXml.Attributes.Count-1; i++)
			{
				att = doc.DocumentElement.OwnerDocument.CreateAttribute(tXml.Attributes[i].Name);
				att.Value = tXml.Attributes[i].Value;
				doc.DocumentElement.Attributes.Append(att);
			}
			if(this.Nodes[0].Nodes.Count>0)
			{
				AddXmlNode(this.Nodes[0],doc.DocumentElement);
			}
			
				
			return doc;
		}

		/// <summary>
		/// AddXmlNode(TreeNode inTreeNode, XmlNode inXmlNode) Recursive function used to create new XmlElement tags
		/// </summary>
		private void AddXmlNode(TreeNode inTreeNode, XmlNode inXmlNode)
		{
			XmlAttribute att;
			XmlElement xe, tXml;
			XmlNode xn;
			TreeNode tn;
			int i,j;
			if(inTreeNode.Nodes.Count>0)
			{
				for(i=0; i<=inTreeNode.Nodes.Count-1; i++)
				{
					tn=inTreeNode.Nodes[i];
					tXml=(XmlElement)tn.Tag;
					xe=inXmlNode.OwnerDocument.CreateElement(tXml.Name);
					xn=inXmlNode.AppendChild(xe);
					// Only a node without child nodes takes the inner text, as for the root.
					if(tn.Nodes.Count==0)
					{
						xn.InnerText=tXml.InnerText;
					}
					for(j=0; j<=tXml.Attributes.Count-1; j++)
					{
						att = inXmlNode.OwnerDocument.CreateAttribute(tXml.Attributes[j].Name);
						att.Value = tXml.Attributes[j].Value;
						xn.Attributes.Append(att);
					}
					if(onSaveNode!=null)
					{
						// The hook may return a different node. Whatever it returns is what this
						// node's children are appended to.
						xn=onSaveNode(tn,xn);
					}
					if(tn.Nodes.Count>0)
					{
						AddXmlNode(tn,xn);
					}
				}
			}
			else
			{
				tXml=(XmlElement)inTreeNode.Tag;
				xe=inXmlNode.OwnerDocument.CreateElement(tXml.Name);
				xn=inXmlNode.AppendChild(xe);
				for(j=0; j<=tXml.Attributes.Count-1; j++)
				{
					att = inXmlNode.OwnerDocument.CreateAttribute(tXml.Attributes[j].Name);
					att.Value = tXml.Attributes[j].Value;
					xn.Attributes.Append(att);
				}
				if(onSaveNode!=null)
				{
					xn=onSaveNode(inTreeNode,xn);
				}
			}
			
			
		}

		// End of Main Class Available Functions
	}
}
