/*
 * A Windows Forms user control that pairs a text box with a browse button for picking a folder by
 * typing, browsing or dropping a file or folder onto the box. Browsing, dropping, pressing Enter
 * and leaving the box all end in CheckPath, which turns the text red with an error icon when the
 * folder is missing and raises FolderChanged with the outcome. ShowRelativePath and BasePath are
 * shared state read on each browse, drop and check. When relative mode is on, chosen folders are
 * written relative to BasePath, and typed text is resolved against BasePath before it is tested.
 */
using System;

namespace FileSelectionTextBox
{

   /// <summary>
   /// A custom control that contains a Textbox and a button combined.
   /// </summary>
   public class FolderTextBox : System.Windows.Forms.UserControl
    {

        #region " Windows Form Designer generated code "

        public FolderTextBox()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Raised by every CheckPath call with whether the folder exists; nothing is raised while
        /// no handler is attached.
        /// </summary>
        public event FolderChangedEventHandler FolderChanged;
        public delegate void FolderChangedEventHandler(bool IsValid);

        //UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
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
        /// Owns the tooltip and error provider, so disposing it in Dispose releases both.
        /// </summary>
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.ErrorProvider ErrorProvider1;
        private System.Windows.Forms.Button cmdBrowse;
        private System.Windows.Forms.ToolTip ToolTip1;
        internal System.Windows.Forms.FolderBrowserDialog FolderBrowserDialog1;
        internal System.Windows.Forms.TextBox txtFileFolder;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.cmdBrowse = new System.Windows.Forms.Button();
            this.FolderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.txtFileFolder = new System.Windows.Forms.TextBox();
            this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // cmdBrowse
            // 
            this.cmdBrowse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdBrowse.Location = new System.Drawing.Point(306, 0);
            this.cmdBrowse.Name = "cmdBrowse";
            this.cmdBrowse.Size = new System.Drawing.Size(26, 20);
            this.cmdBrowse.TabIndex = 3;
            this.cmdBrowse.Text = "...";
            this.ToolTip1.SetToolTip(this.cmdBrowse, "Browse for a folder");
            this.cmdBrowse.UseVisualStyleBackColor = true;
            this.cmdBrowse.Click += new System.EventHandler(this.cmdBrowse_Click);
            // 
            // txtFileFolder
            // 
            this.txtFileFolder.AllowDrop = true;
            this.txtFileFolder.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFileFolder.Location = new System.Drawing.Point(0, 0);
            this.txtFileFolder.Name = "txtFileFolder";
            this.txtFileFolder.Size = new System.Drawing.Size(309, 20);
            this.txtFileFolder.TabIndex = 2;
            this.txtFileFolder.DragDrop += new System.Windows.Forms.DragEventHandler(this.txtFileFolder_DragDrop);
            this.txtFileFolder.Leave += new System.EventHandler(this.txtFileFolder_LostFocus);
            this.txtFileFolder.DragEnter += new System.Windows.Forms.DragEventHandler(this.txtFileFolder_DragEnter);
            // 
            // ErrorProvider1
            // 
            this.ErrorProvider1.ContainerControl = this;
            // 
            // FolderTextBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cmdBrowse);
            this.Controls.Add(this.txtFileFolder);
            this.Name = "FolderTextBox";
            this.Size = new System.Drawing.Size(332, 23);
            this.txtFileFolder.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtFileFolder_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #region " Properties and Methods "

        /// <summary>
        /// Used to turn a chosen absolute folder into text relative to BasePath when relative mode
        /// is on.
        /// </summary>
        private InputOutput.PathFunctions MyPath = new InputOutput.PathFunctions();

        private string sBasePath;
        private bool bShowRelativePath;

        private void txtFileFolder_LostFocus(object sender, System.EventArgs e)
        {
            CheckPath();
        }

        private void cmdBrowse_Click(object sender, System.EventArgs e)
        {
            // The dialog opens at whatever the box currently holds.
            FolderBrowserDialog1.SelectedPath = txtFileFolder.Text;

            FolderBrowserDialog1.ShowNewFolderButton = true;
            if (FolderBrowserDialog1.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                if (bShowRelativePath == false)
                {
                    txtFileFolder.Text = FolderBrowserDialog1.SelectedPath;
                }
                else
                {
                    txtFileFolder.Text = MyPath.RelativePath(sBasePath, FolderBrowserDialog1.SelectedPath);
                }
                // Setting Text does not raise Leave, so the check is run here to refresh the error
                // state and raise FolderChanged for the new value.
                CheckPath();
            }

        }

        private void txtFileFolder_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // A file drop yields an array of dropped paths; only the first is used.
            string[] files = (string[])e.Data.GetData(System.Windows.Forms.DataFormats.FileDrop, true);
            string folderPath = null;
            // For a dropped file the folder holding it is taken. The path is rebuilt from its
            // drive and directory parts with an empty name and extension, then stripped of
            // trailing backslashes.
            if (System.IO.File.Exists(files[0]))
            {
                FileTools.FileToolsSplitPath splitPath;

                splitPath = FileTools.PathSplit(files[0]);
                folderPath = FileTools.PathMake(splitPath.Drive, splitPath.Path, "", "");
                folderPath = folderPath.TrimEnd('\\');
            }
            else if (System.IO.Directory.Exists(files[0]))
            {
                folderPath = files[0];
                folderPath = folderPath.TrimEnd('\\');
            }
            else
            {
                // Anything neither a file nor a folder clears the box; in absolute mode the check
                // below then reports the empty path as missing.
                folderPath = "";
            }
            if (bShowRelativePath == false)
            {
                txtFileFolder.Text = folderPath;
            }
            else
            {
                txtFileFolder.Text = MyPath.RelativePath(sBasePath, folderPath);
            }
            CheckPath();
        }

        private void txtFileFolder_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Only file drops are offered the Copy effect; any other data gets None, so the drop
            // is refused.
            if (e.Data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop))
            {
                e.Effect = System.Windows.Forms.DragDropEffects.Copy;
            }
            else
            {
                e.Effect = System.Windows.Forms.DragDropEffects.None;
            }
        }

        private void txtFileFolder_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Trailing backslashes are removed before checking, so "C:\Data\" is shown and tested
            // as "C:\Data".
            if (e.KeyData == System.Windows.Forms.Keys.Return)
            {
                txtFileFolder.Text = txtFileFolder.Text.TrimEnd('\\');
                CheckPath();
            }
        }

        public bool ShowRelativePath
        {
            get { return bShowRelativePath; }
            set { bShowRelativePath = value; }
        }

        public string BasePath
        {
            get { return sBasePath; }
            set { sBasePath = value; }
        }

        /// <summary>
        /// The setter only changes the text; call CheckPath afterwards to update the error icon and
        /// raise FolderChanged.
        /// </summary>
        public string FolderPath
        {
            get { return txtFileFolder.Text; }
            set { txtFileFolder.Text = value; }
        }

        /// <summary>
        /// Built from the raw text, so in relative mode a relative entry resolves against the
        /// process's current directory rather than BasePath.
        /// </summary>
        public System.IO.DirectoryInfo DirectoryInfo
        {
            get { return new System.IO.DirectoryInfo(txtFileFolder.Text); }
        }

        /// <summary>
        /// Like DirectoryInfo, this tests the text as typed and ignores BasePath.
        /// </summary>
        public bool FolderExists
        {
            get { return System.IO.Directory.Exists(txtFileFolder.Text); }
        }

        /// <summary>
        /// Returns true when the folder exists. Earlier errors are cleared first, so a passing
        /// check removes a stale error icon.
        /// </summary>
        public bool CheckPath()
        {
            bool CheckPath = true;
            ErrorProvider1.Clear();

            // In absolute mode the text itself is the path tested.
            if (bShowRelativePath == false)
            {
                if (!System.IO.Directory.Exists(txtFileFolder.Text))
                {
                    ErrorProvider1.SetError(this, "Folder does not exist.");
                    txtFileFolder.ForeColor = System.Drawing.Color.Red;
                    CheckPath = false;
                    if (FolderChanged != null)
                    {
                        FolderChanged(false);
                    }
                }
                else
                {
                    txtFileFolder.ForeColor = System.Drawing.Color.Black;
                    if (FolderChanged != null)
                    {
                        FolderChanged(true);
                    }
                }
            }
            else
            {
                string rootPath;
                string fullpath;

                // Path.Combine returns the text unchanged when it is already rooted, and
                // GetFullPath folds any "..": base "C:\Data" with "..\Logs" resolves to "C:\Logs".
                // With no BasePath, or characters that a path cannot hold, the path is taken as typed.
                try
                {
                    rootPath = System.IO.Path.Combine(sBasePath, txtFileFolder.Text);
                    fullpath = System.IO.Path.GetFullPath(rootPath);
                }
                catch (System.Exception)
                {
                    fullpath = txtFileFolder.Text;
                }
                // The same red or black marking and event as the absolute branch, applied to the
                // resolved path.
                if (!System.IO.Directory.Exists(fullpath))
                {
                    ErrorProvider1.SetError(this, "Folder does not exist.");
                    txtFileFolder.ForeColor = System.Drawing.Color.Red;
                    CheckPath = false;
                    if (FolderChanged != null)
                    {
                        FolderChanged(false);
                    }
                }
                else
                {
                    txtFileFolder.ForeColor = System.Drawing.Color.Black;
                    if (FolderChanged != null)
                    {
                        FolderChanged(true);
                    }
                }
            }

            return CheckPath;
        }
        #endregion

    }
}
