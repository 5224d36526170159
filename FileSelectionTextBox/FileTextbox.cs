/*
 * Combines a text box and a "..." browse button into one control for picking a single file, by
 * typing, by browsing or by dragging a file onto the box. Every entry route ends in CheckPath,
 * which colours the text red or black, sets or clears the error icon and raises FileChanged with
 * whether the file exists. ShowRelativePath and BasePath are shared by all routes: when on,
 * browsed and dropped paths are written relative to BasePath, and AbsolutePath resolves the text
 * back against it before checking. Filter governs the browse dialog and DragDropFileFilter governs
 * which dragged files are accepted.
 */
using System;

namespace FileSelectionTextBox
{

    /// <summary>
    /// A Custom control that contains a Textbox and a button combined.
    /// </summary>
    public class FileTextbox : System.Windows.Forms.UserControl
    {

        #region " Windows Form Designer generated code "

        public FileTextbox()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Raised by every CheckPath call, not only when the result changes, so checking the same
        /// valid path twice raises true twice; nothing is raised when the browse dialog is
        /// cancelled.
        /// </summary>
        public event FileChangedEventHandler FileChanged;
        /// <summary>
        /// IsValid is the value CheckPath returns: true when the resolved path names an existing
        /// file.
        /// </summary>
        public delegate void FileChangedEventHandler(bool IsValid);

        private System.Windows.Forms.ErrorProvider ErrorProvider1;
        private System.Windows.Forms.Button cmdBrowse;
        private System.Windows.Forms.ToolTip ToolTip1;

        //UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only when disposing is true; the base call runs in
            // both cases.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Owns the ErrorProvider and ToolTip created in InitializeComponent, so disposing it
        /// releases both.
        /// </summary>
        private System.ComponentModel.IContainer components;


        internal System.Windows.Forms.OpenFileDialog OpenFileDialog1;
        internal System.Windows.Forms.TextBox txtFileFolder;
        internal System.Windows.Forms.SaveFileDialog SaveFileDialog1;
        /// <summary>
        /// The text box is anchored left and right so it stretches with the control while the
        /// button stays pinned to the right edge; AllowDrop on the text box is what lets the
        /// DragEnter and DragDrop handlers run at all.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.OpenFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.SaveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.cmdBrowse = new System.Windows.Forms.Button();
            this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.txtFileFolder = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // OpenFileDialog1
            // 
            this.OpenFileDialog1.FileName = "OpenFileDialog1";
            // 
            // cmdBrowse
            // 
            this.cmdBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdBrowse.Location = new System.Drawing.Point(338, 0);
            this.cmdBrowse.Name = "cmdBrowse";
            this.cmdBrowse.Size = new System.Drawing.Size(26, 20);
            this.cmdBrowse.TabIndex = 3;
            this.cmdBrowse.Text = "...";
            this.ToolTip1.SetToolTip(this.cmdBrowse, "Browse for a file");
            this.cmdBrowse.UseVisualStyleBackColor = true;
            this.cmdBrowse.Click += new System.EventHandler(this.cmdBrowse_Click);
            // 
            // ErrorProvider1
            // 
            this.ErrorProvider1.ContainerControl = this;
            // 
            // txtFileFolder
            // 
            this.txtFileFolder.AllowDrop = true;
            this.txtFileFolder.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFileFolder.Location = new System.Drawing.Point(0, 0);
            this.txtFileFolder.Name = "txtFileFolder";
            this.txtFileFolder.Size = new System.Drawing.Size(340, 20);
            this.txtFileFolder.TabIndex = 2;
            this.txtFileFolder.DragDrop += new System.Windows.Forms.DragEventHandler(this.txtFileFolder_DragDrop);
            this.txtFileFolder.Leave += new System.EventHandler(this.txtFileFolder_LostFocus);
            this.txtFileFolder.DragEnter += new System.Windows.Forms.DragEventHandler(this.txtFileFolder_DragEnter);
            // 
            // FileTextbox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cmdBrowse);
            this.Controls.Add(this.txtFileFolder);
            this.Name = "FileTextbox";
            this.Size = new System.Drawing.Size(364, 23);
            this.txtFileFolder.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtFileFolder_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #region " Properties and Methods "
        /// <summary>
        /// Turns browsed and dropped absolute paths into paths relative to sBasePath when
        /// ShowRelativePath is on.
        /// </summary>
        private InputOutput.PathFunctions MyPath = new InputOutput.PathFunctions();

        /// <summary>
        /// May stay null; AbsolutePath then falls back to the raw text.
        /// </summary>
        private string sBasePath;

        private string sFilter;
        /// <summary>
        /// A null or empty value is rewritten to ".*" by the first DragEnter, so after a drag the
        /// getter returns ".*" rather than null.
        /// </summary>
        private string sDragDropFileFilter;
        private bool bShowRelativePath;

        /// <summary>
        /// Wired to Leave, so the check runs whenever focus moves out of the text box.
        /// </summary>
        private void txtFileFolder_LostFocus(object sender, System.EventArgs e)
        {
            CheckPath();
        }

        private void cmdBrowse_Click(object sender, System.EventArgs e)
        {
            // Splits the current text so the dialog opens in that folder with that name
            // preselected; for example "C:\dir\a.txt" gives InitialDirectory "C:\dir" and FileName
            // "a.txt".
            FileTools.FileToolsSplitPath MyInfo = FileTools.PathSplit(txtFileFolder.Text);
            OpenFileDialog1.FileName = FileTools.PathMake("", "", MyInfo.Filename, MyInfo.Extension);
            OpenFileDialog1.InitialDirectory = FileTools.PathMake(MyInfo.Drive, MyInfo.Path, "", "");
            OpenFileDialog1.Filter = sFilter;

            // On Cancel the text is left untouched and no check or event follows.
            if (OpenFileDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                if (bShowRelativePath == false)
                {
                    txtFileFolder.Text = OpenFileDialog1.FileName;
                }
                else
                {
                    // Example: with BasePath "C:\base\sub" and a chosen "C:\data\a.txt", only "C:"
                    // is shared, so the text becomes "..\..\data\a.txt".
                    txtFileFolder.Text = MyPath.RelativePath(sBasePath, OpenFileDialog1.FileName);
                }
                CheckPath();
            }

        }

        private void txtFileFolder_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Only the first dropped file is used; acceptance by DragDropFileFilter was decided in
            // DragEnter, not here.
            string[] files = (string[])e.Data.GetData(System.Windows.Forms.DataFormats.FileDrop, true);
            if (bShowRelativePath == false)
            {
                txtFileFolder.Text = files[0];
            }
            else
            {
                txtFileFolder.Text = MyPath.RelativePath(sBasePath, files[0]);
            }
            CheckPath();
        }

        /// <summary>
        /// Sets the drop effect shown while dragging over the box; a None effect means DragDrop is
        /// not raised for that drag.
        /// </summary>
        private void txtFileFolder_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {
            e.Effect = System.Windows.Forms.DragDropEffects.Copy;

            // The field itself is overwritten, so a null or empty filter becomes ".*" for good and
            // accepts everything.
            if (sDragDropFileFilter == null) sDragDropFileFilter = ".*";
            if (string.IsNullOrEmpty(sDragDropFileFilter)) sDragDropFileFilter = ".*";

            if (e.Data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop))
            {
                string[] FileNames = (string[])e.Data.GetData(System.Windows.Forms.DataFormats.FileDrop, true);
                // Tests whether the last three characters of the first dragged name, upper-cased,
                // appear anywhere in the upper-cased filter: "a.txt" gives "TXT", found in
                // "*.TXT", so Copy; "b.xml" gives "XML", not found, so None.
                if (sDragDropFileFilter.ToUpper().Contains(FileNames[0].ToUpper().Substring(FileNames[0].Length - 3)) | sDragDropFileFilter == ".*")
                {
                    e.Effect = System.Windows.Forms.DragDropEffects.Copy;
                }
                else
                {
                    e.Effect = System.Windows.Forms.DragDropEffects.None;
                }
            }
            else
            {
                // Data without a file list, such as plain text, is refused.
                e.Effect = System.Windows.Forms.DragDropEffects.None;
            }
        }

        private void txtFileFolder_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // KeyData includes modifier keys, so Shift+Return or Ctrl+Return does not trigger the
            // check.
            if (e.KeyData == System.Windows.Forms.Keys.Return)
            {
                CheckPath();
            }
        }
        /// <summary>
        /// Gets or sets a value indicated if relative path checking should be used.
        /// </summary>

        [System.ComponentModel.Browsable(true), System.ComponentModel.DefaultValue("False"), System.ComponentModel.Bindable(false), System.ComponentModel.Category("Misc"), System.ComponentModel.Description("Changes between absolute and relative paths."), System.ComponentModel.DesignOnly(false), System.ComponentModel.DisplayName("ShowRelativePath"), System.ComponentModel.ReadOnly(false)]
        public bool ShowRelativePath
        {
            get { return bShowRelativePath; }
            set { bShowRelativePath = value; }
        }

        /// <summary>
        /// Setting it runs no check; AbsolutePath and CheckPath read it on their next use.
        /// </summary>
        public string BasePath
        {
            get { return sBasePath; }
            set { sBasePath = value; }
        }

        public string FilePath
        {
            get { return txtFileFolder.Text; }
            // Setting the text does not run CheckPath or raise FileChanged; call CheckPath
            // afterwards to validate it.
            set { txtFileFolder.Text = value; }
        }

        public System.IO.FileInfo FileInfo
        {
            // A new FileInfo on each call, built from AbsolutePath, so it follows ShowRelativePath
            // and BasePath.
            get { return new System.IO.FileInfo(AbsolutePath); }
        }

        [System.ComponentModel.Browsable(true), System.ComponentModel.DefaultValue(""), System.ComponentModel.Bindable(false), System.ComponentModel.Category("Misc"), System.ComponentModel.Description("The filter to be applied to the FileOpenDialog."), System.ComponentModel.DesignOnly(false), System.ComponentModel.DisplayName("Filter"), System.ComponentModel.ReadOnly(false)]
        public string Filter
        {
            get
            {
                return sFilter;
            }
            set
            {
                sFilter = value;
            }
        }
        [System.ComponentModel.Browsable(true), System.ComponentModel.DefaultValue(".*"), System.ComponentModel.Bindable(false), System.ComponentModel.Category("Misc"), System.ComponentModel.Description("The filter to be applied files dragged onto the control."), System.ComponentModel.DesignOnly(false), System.ComponentModel.DisplayName("DragDropFileFilter"), System.ComponentModel.ReadOnly(false)]
        public string DragDropFileFilter
        {
            get
            {
                return sDragDropFileFilter;
            }
            set
            {
                sDragDropFileFilter = value;
            }
        }

        [System.ComponentModel.Browsable(false)]
        public bool FileExists
        {
            // File.Exists returns false for missing files and for null, empty or invalid paths
            // instead of throwing.
            get { return System.IO.File.Exists(AbsolutePath); }
        }

        /// <summary>
        /// The path as typed, or resolved against BasePath when ShowRelativePath is on, as CheckPath
        /// resolves it. A path that cannot be resolved, with no BasePath or with characters that a
        /// path cannot hold, is taken as typed.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public string AbsolutePath
        {
            get
            {
                if (bShowRelativePath == false) return txtFileFolder.Text;
                try
                {
                    // Example: BasePath "C:\base\sub" and text "..\..\data\a.txt" combine and
                    // normalise to "C:\data\a.txt"; a rooted text makes Combine ignore BasePath.
                    return System.IO.Path.GetFullPath(System.IO.Path.Combine(sBasePath, txtFileFolder.Text));
                }
                catch (System.Exception)
                {
                    return txtFileFolder.Text;
                }
            }
        }

        /// <summary>
        /// Reports one result three ways at once: the return value, the error icon with the text
        /// colour, and a FileChanged event with the same value. It can be called directly to
        /// validate text set through FilePath.
        /// </summary>
        public bool CheckPath()
        {
            bool CheckPath = true;
            // Clearing first means a valid path leaves no stale error icon from an earlier check.
            ErrorProvider1.Clear();
            if (bShowRelativePath == false)
            {
                // In absolute mode the raw text is checked, so a relative text is resolved against
                // the process's current directory.
                if (!System.IO.File.Exists(txtFileFolder.Text))
                {
                    ErrorProvider1.SetError(this, "File does not exist.");
                    txtFileFolder.ForeColor = System.Drawing.Color.Red;
                    CheckPath = false;
                    if (FileChanged != null)
                    {
                        FileChanged(false);
                    }
                }
                else
                {
                    txtFileFolder.ForeColor = System.Drawing.Color.Black;
                    if (FileChanged != null)
                    {
                        FileChanged(true);
                    }
                }
            }
            else
            {
                // Same outcome as the branch above, but a relative text is resolved against
                // BasePath through AbsolutePath.
                if (!System.IO.File.Exists(AbsolutePath))
                {
                    ErrorProvider1.SetError(this, "File does not exist.");
                    txtFileFolder.ForeColor = System.Drawing.Color.Red;
                    CheckPath = false;
                    if (FileChanged != null)
                    {
                        FileChanged(false);
                    }
                }
                else
                {
                    txtFileFolder.ForeColor = System.Drawing.Color.Black;
                    if (FileChanged != null)
                    {
                        FileChanged(true);
                    }
                }
            }

            return CheckPath;
        }
        #endregion

    }

}
