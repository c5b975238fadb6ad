/*
 * A modal dialog that lets the user browse a SharePoint document library through a
 * SharePointConnection and pick a document or folder path. The constructor loads the list metadata
 * and shows the library root. Double-clicking a folder pushes its path onto a stack and reloads
 * the view, while double-clicking ".." pops the stack and reloads the parent level. Choosing a
 * document by double-click, or an item accepted by the OK button, stores its URL with the list's
 * RootFolder prefix removed and sets DialogResult to OK. Callers read SelectedPath after the
 * dialog closes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using GarbeNix.TaskFactory.ConnectionManagers.Sharepoint;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Tasks.UI.SharepointDocumentsTask
{
    public class SharepointDocumentBrowser : System.Windows.Forms.Form
    {
        private GarbeNix.TaskFactory.ConnectionManagers.Sharepoint.SharePointConnection _connection = null;
        /// <summary>
        /// Marker shown as the first entry of every listing; LoadImageBox and both handlers compare
        /// against it to mean "go up one level".
        /// </summary>
        private const string _ELLIPSIS = "..";
        private System.ComponentModel.IContainer components;


        public string SelectedPath
        {
            get { return _path; }
        }
        /// <summary>
        /// Remains empty unless a double-click or OK succeeds, so a cancelled dialog yields an
        /// empty SelectedPath.
        /// </summary>
        private string _path = String.Empty;

        private string _basePath = String.Empty;
        private string _currentPath = String.Empty;
        private string _documentsList = String.Empty;
        private string _currentSubFolder = String.Empty;

        /// <summary>
        /// Folder paths from the library root downward; the top is the folder currently shown and
        /// an empty stack means the root.
        /// </summary>
        Stack<string> _subFolders = new Stack<string>();

        /// <summary>
        /// List metadata node whose RootFolder attribute is stripped from item URLs to form the
        /// returned path.
        /// </summary>
        private System.Xml.XmlNode _currentList;

        private BrowserTypeEnum _browserType = BrowserTypeEnum.Files_And_Folders;

        public enum BrowserTypeEnum
        {
            Files_And_Folders = 1,
            Folders_Only = 2
        }

        public SharepointDocumentBrowser(GarbeNix.TaskFactory.ConnectionManagers.Sharepoint.SharePointConnection connection,
                                            BrowserTypeEnum browserType, string documentList)
        {
            InitializeComponent();

            // Skin setup failures are swallowed so the dialog still opens without styling.
            try
            {
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black";
                DevExpress.Skins.SkinManager.EnableFormSkins();
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
            }
            catch (Exception)
            {
            }

            // If GetList or the first listing throws, only a message is shown and the form stays
            // open with whatever was loaded.
            try
            {
                _connection = connection;
                _basePath = _connection.ServerURL;
                _currentPath = _connection.ServerURL;
                _browserType = browserType;

                if (_browserType == BrowserTypeEnum.Files_And_Folders)
                {
                    this.GroupControl1.Text = "Choose Document Below";
                }
                else
                {
                    this.GroupControl1.Text = "Choose Directory Below";
                }

                _documentsList = documentList;
                _currentList = _connection.GetList(_documentsList);

                LoadImageBox(_documentsList, String.Empty);
            }
            catch (Exception ex)
            {
                MessageBox.Show("Could not load documents browser. Error was " + ex.Message);
            }
        }


        private void SharepointDocumentBrowser_Load(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Clears and refills the list box. When directory is "..", the subFolder argument is
        /// ignored: the stack top (or empty at the root) is listed inside the library, so callers
        /// must pop before passing "..". Example: with stack [A, A/B], popping leaves A on top and
        /// "A" is listed.
        /// </summary>
        private void LoadImageBox(string directory, string subFolder)
        {
            BrowserImageList.Items.Clear();

            if (directory == _ELLIPSIS)
            {
                if (_subFolders.Count == 0)
                {
                    subFolder = String.Empty;
                }
                else
                {
                    subFolder = _subFolders.Peek();
                }

                directory = _documentsList;
            }

            DocumentLibraryNodeCollection files = _connection.GetListOfFilesAndFolders(directory, subFolder);

            // always add the option to go back down the chain even if we are all the way down
            BrowserImageList.Items.Add(_ELLIPSIS, 1);
            
            // Both enum values satisfy this test, so folders are always listed; files are added
            // only in Files_And_Folders mode. Image index 1 is the folder icon and 0 the file
            // icon.
            if (_browserType == BrowserTypeEnum.Files_And_Folders || _browserType == BrowserTypeEnum.Folders_Only)
            {
                foreach (DocumentLibraryNode dln in GetDirectories(files))
                {
                    BrowserImageList.Items.Add(dln, 1);
                }
            }

            if (_browserType == BrowserTypeEnum.Files_And_Folders)
            {
                foreach (DocumentLibraryNode dln in GetFiles(files))
                {
                    BrowserImageList.Items.Add(dln, 0);
                }
            }
        }

        /// <summary>
        /// Keeps nodes whose ContentType is exactly "Folder" and sorts them with
        /// DocumentLibraryNode acting as the comparer.
        /// </summary>
        private List<DocumentLibraryNode> GetDirectories(DocumentLibraryNodeCollection files)
        {
            List<DocumentLibraryNode> dlnList = new List<DocumentLibraryNode>();
            
            foreach (DocumentLibraryNode dln in files)
            {
                if (dln.ContentType == "Folder")
                {
                    dlnList.Add(dln);
                }
            }

            dlnList.Sort(new DocumentLibraryNode());

            return dlnList;
        }

        private List<DocumentLibraryNode> GetFiles(DocumentLibraryNodeCollection files)
        {
            List<DocumentLibraryNode> dlnList = new List<DocumentLibraryNode>();

            foreach (DocumentLibraryNode dln in files)
            {
                // Any ContentType other than "Folder" counts as a file here.
                if (dln.ContentType != "Folder")
                {
                    dlnList.Add(dln);
                }
            }

            dlnList.Sort(new DocumentLibraryNode());

            return dlnList;
        }


        private void BrowserImageList_DoubleClick(object sender, System.EventArgs e)
        {
            try
            {
                // The ".." entry is a plain string, not a DocumentLibraryNode, so it is tested
                // through ToString before the cast below. At the root (empty stack) the
                // double-click does nothing.
                if (BrowserImageList.SelectedValue.ToString() == _ELLIPSIS)
                {
                    if (_subFolders.Count > 0)
                    {
                        _subFolders.Pop();
                    }
                    else
                    {
                        return;
                    }

                    LoadImageBox(_ELLIPSIS, String.Empty);
                    return;
                }

                DocumentLibraryNode dln = (DocumentLibraryNode)BrowserImageList.SelectedValue;
                if (dln.ContentType == "Folder")
                {
                    // Pushing before reloading keeps the stack top equal to the shown folder,
                    // which the ".." branch relies on.
                    _subFolders.Push(dln.Path);
                    _currentSubFolder = dln.Path;
                    LoadImageBox(_documentsList, dln.Path);
                }
                else
                {
                    // Every occurrence of RootFolder plus "/" is removed from the URL text; for
                    // example RootFolder "Lib/Docs" and URL "Lib/Docs/x/y.txt" give "x/y.txt".
                    // Setting DialogResult closes the modal dialog.
                    _path = (dln.Url.ToString().Replace(_currentList.Attributes["RootFolder"].Value.ToString() + "/", ""));
                    this.DialogResult = DialogResult.OK;
                }
            }
            catch (Exception x)
            {
                MessageBox.Show(x.Message);
            }
        }

        private void OKButton_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The "as" cast yields null for the ".." string entry, so it is rejected by the
                // null check below.
                DocumentLibraryNode dln = BrowserImageList.SelectedValue as DocumentLibraryNode;

                if (dln == null || dln.Name == _ELLIPSIS)
                {
                    MessageBox.Show("You must make a selection or press 'Cancel'");
                    return;
                }

                if (_browserType == BrowserTypeEnum.Folders_Only &&
                    dln.ContentType != "Folder")
                {
                    MessageBox.Show("You must select a directory.");
                    return;
                }

                // In Files_And_Folders mode only ContentType "Document" passes, so folders cannot
                // be returned through OK in that mode.
                if (_browserType == BrowserTypeEnum.Files_And_Folders &&
                    dln.ContentType != "Document")
                {
                    MessageBox.Show("You must select a document.");
                    return;
                }

                _path = (dln.Url.ToString().Replace(_currentList.Attributes["RootFolder"].Value.ToString() + "/", ""));

                this.DialogResult = DialogResult.OK;
            }
            catch (Exception x)
            {
                MessageBox.Show(x.Message);
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SharepointDocumentBrowser));
            this.GroupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.BrowserImageList = new DevExpress.XtraEditors.ImageListBoxControl();
            this.ImageList1 = new System.Windows.Forms.ImageList(this.components);
            this.OKButton = new DevExpress.XtraEditors.SimpleButton();
            this.CancelCloseButton = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl1)).BeginInit();
            this.GroupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.BrowserImageList)).BeginInit();
            this.SuspendLayout();
            // 
            // GroupControl1
            // 
            this.GroupControl1.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.GroupControl1.Controls.Add(this.BrowserImageList);
            this.GroupControl1.Location = new System.Drawing.Point(12, 12);
            this.GroupControl1.Name = "GroupControl1";
            this.GroupControl1.Size = new System.Drawing.Size(587, 361);
            this.GroupControl1.TabIndex = 4;
            this.GroupControl1.Text = "Choose Directory or File";
            // 
            // BrowserImageList
            // 
            this.BrowserImageList.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.BrowserImageList.ImageList = this.ImageList1;
            this.BrowserImageList.Location = new System.Drawing.Point(5, 23);
            this.BrowserImageList.Name = "BrowserImageList";
            this.BrowserImageList.Size = new System.Drawing.Size(577, 333);
            this.BrowserImageList.TabIndex = 0;
            this.BrowserImageList.DoubleClick += new System.EventHandler(this.BrowserImageList_DoubleClick);
            // 
            // ImageList1
            // 
            this.ImageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ImageList1.ImageStream")));
            this.ImageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.ImageList1.Images.SetKeyName(0, "File_icon.gif");
            this.ImageList1.Images.SetKeyName(1, "folder_icon.png");
            // 
            // OKButton
            // 
            this.OKButton.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.OKButton.Location = new System.Drawing.Point(443, 390);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new System.Drawing.Size(75, 23);
            this.OKButton.TabIndex = 6;
            this.OKButton.Text = "OK";
            this.OKButton.Click += new System.EventHandler(this.OKButton_Click);
            // 
            // CancelCloseButton
            // 
            this.CancelCloseButton.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.CancelCloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelCloseButton.Location = new System.Drawing.Point(524, 390);
            this.CancelCloseButton.Name = "CancelCloseButton";
            this.CancelCloseButton.Size = new System.Drawing.Size(75, 23);
            this.CancelCloseButton.TabIndex = 5;
            this.CancelCloseButton.Text = "&Cancel";
            // 
            // SharepointDocumentBrowser
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(611, 425);
            this.Controls.Add(this.OKButton);
            this.Controls.Add(this.CancelCloseButton);
            this.Controls.Add(this.GroupControl1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "SharepointDocumentBrowser";
            this.Text = "Sharepoint Documents Browser";
            this.Load += new System.EventHandler(this.SharepointDocumentBrowser_Load);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl1)).EndInit();
            this.GroupControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.BrowserImageList)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion
        internal DevExpress.XtraEditors.GroupControl GroupControl1;
        /// <summary>
        /// Items are either the ".." string or DocumentLibraryNode objects; both handlers read
        /// SelectedValue and must cope with either.
        /// </summary>
        internal DevExpress.XtraEditors.ImageListBoxControl BrowserImageList;
        internal DevExpress.XtraEditors.SimpleButton OKButton;
        internal DevExpress.XtraEditors.SimpleButton CancelCloseButton;
        internal System.Windows.Forms.ImageList ImageList1;
    }
}
