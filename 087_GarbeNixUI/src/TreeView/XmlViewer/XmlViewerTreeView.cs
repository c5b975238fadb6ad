using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.TreeView.Managed;
using GarbeNix.UI.Properties;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.UI.TreeView.XmlViewer
{
    /// <summary>
    ///     Xml viewer tree view class.
    /// </summary>
    public class XmlViewerTreeView : ManagedTreeView
    {
        #region Constants

        /// <summary>
        ///     Width of half the segments on the bottom.
        /// </summary>
        private const int SegmentBottomHalfWidth = 3;

        /// <summary>
        ///     Width of the segments at the bottom.
        /// </summary>
        private const int SegmentBottomWidth = 7;

        /// <summary>
        ///     Width of half of all the segments.
        /// </summary>
        private const int SegmentHalfWidth = 7;

        /// <summary>
        ///     Width of all the segments.
        /// </summary>
        private const int SegmentWidth = 14;

        #endregion Constants

        #region Readonly & Static Fields

        /// <summary>
        ///     Foreground colour.
        /// </summary>
        private readonly Color _foreColour = ColorTranslator.FromHtml("#0082A4");

        #endregion Readonly & Static Fields

        #region Fields

        /// <summary>
        ///     Timer we use to animate up the wait gadget.
        /// </summary>
        private System.Windows.Forms.Timer _animateTimer;

        /// <summary>
        ///     Context menu we use for the tree.
        /// </summary>
        private ContextMenuStrip _contextMenu;

        /// <summary>
        ///     Copy XML item.
        /// </summary>
        private ToolStripMenuItem _copyXmlToolStripItem;

        /// <summary>
        ///     Current angle of wait gadget.
        /// </summary>
        private int _curAngle;

        /// <summary>
        ///     Filename we're loading from.
        /// </summary>
        private string _fileName;

        /// <summary>
        ///     Whether we're loading or not.
        /// </summary>
        private bool _loading;

        /// <summary>
        ///     Middle X position.
        /// </summary>
        private int _middleX;

        /// <summary>
        ///     Middle Y position.
        /// </summary>
        private int _middleY;

        /// <summary>
        ///     Paint brush to draw wait gadget with.
        /// </summary>
        private Brush _paintBrush1;

        /// <summary>
        ///     Paint brush to draw wait gadget with.
        /// </summary>
        private Brush _paintBrush2;

        /// <summary>
        ///     Paint brush to draw wait gadget with.
        /// </summary>
        private Brush _paintBrush3;

        /// <summary>
        ///     Paint brush to draw wait gadget with.
        /// </summary>
        private Brush _paintBrush4;

        /// <summary>
        ///     Save XML item.
        /// </summary>
        private ToolStripMenuItem _saveXmlToolStripItem;

        /// <summary>
        ///     Size of entire square.
        /// </summary>
        private int _squareSize;

        /// <summary>
        ///     Raw XML we're loading from.
        /// </summary>
        private string _xml;

        /// <summary>
        ///     Components for the tree.
        /// </summary>
        private IContainer _components;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Constructor for <cref>XmlViewerTreeView</cref>
        /// </summary>

        public XmlViewerTreeView()
        {
            InitializeComponent();

            //	Update font here - doing it in Designer.cs seems to break the Designer!
            Font = new Font("Lucida Console", 8F);
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        ///     Font we are using.
        /// </summary>
        public sealed override Font Font
        {
            // The override is sealed so that setting Font in the constructor runs no override from
            // a derived class.
            get { return base.Font; }
            set { base.Font = value; }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        ///     Loads the specified XML file, asynchronously.
        /// </summary>
        /// <param name="fileName">
        ///     FileName.
        /// </param>
        public void LoadXmlFile(string fileName)
        {
            _fileName = fileName;
            SetLoading();
            // Thread the reading of the file. Because we need to do this in multiple stages
            // (paint wait gadget, read file, replace tree), it makes thread sharing hard.
            var t = new Thread(LoadThread);
            t.Start();
        }

        /// <summary>
        ///     Loads the XML into the viewer, asynchronously.
        /// </summary>
        /// <param name="xml">
        ///     XML to load.
        /// </param>
        public void LoadXmlString(string xml)
        {
            _xml = xml;
            SetLoading();

            // Thread the reading of the file. Because we need to do this in multiple stages
            // (paint wait gadget, read file, replace tree), it makes thread sharing hard.
            var t = new Thread(LoadStringThread);
            t.Start();
        }

        /// <summary>
        /// Thread to handle loading a string.
        /// </summary>
        internal void LoadStringThread()
        {
            // Runs on a worker thread. The nodes are built into a local list and only reach the
            // control through XmlLoaded on the UI thread.
            List<ManagedTreeNode> mtnList = new List<ManagedTreeNode>();

            try
            {
                using (TextReader tr = new StringReader(_xml))
                {
                    ReadCore(tr, mtnList);
                }
            }
            catch (XmlException)
            {
                // Nodes read before the error are still shown.
            }

            // The tree, timer and brushes belong to the UI thread, so the swap is marshalled
            // there.
            MethodInvoker mi = new MethodInvoker(delegate { XmlLoaded(mtnList); });
            ControlHelper.InvokeSafe(this, mi);
            Invalidate();
        }

        /// <summary>
        /// Thread to handle loading a file.
        /// </summary>
        internal void LoadThread()
        {
            List<ManagedTreeNode> mtnList = new List<ManagedTreeNode>();
            string xml = null;
            try
            {
                using (TextReader tr = new StreamReader(_fileName))
                {
                    xml = tr.ReadToEnd();
                }
                using (TextReader tr = new StringReader(xml))
                {
                    ReadCore(tr, mtnList);
                }
            }
            catch (IOException)
            {
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (XmlException)
            {
            }

            MethodInvoker mi = new MethodInvoker(delegate { _xml = xml; XmlLoaded(mtnList); });
            ControlHelper.InvokeSafe(this, mi);
            Invalidate();
        }

        /// <summary>
        ///     Paints the wait gadget.
        /// </summary>
        /// <param name="pe">
        ///     Paint events.
        /// </param>
        internal void RenderWait(PaintEventArgs pe)
        {
            // Built with pe.Graphics so the off-screen bitmap uses the screen's resolution, then
            // copied in one DrawImage call.
            var b = new Bitmap(ClientSize.Width, ClientSize.Height, pe.Graphics);

            try
            {
                using (Graphics g = Graphics.FromImage(b))
                {
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                    g.Clear(Color.White);
                    // The trailing segments are drawn first at +45, +30 and +15, so the leading
                    // segment at _curAngle is painted over them. The angle falls each tick, so the
                    // trail stays behind the head.
                    DrawWaitSegment(_curAngle + 45, _paintBrush4, g);
                    DrawWaitSegment(_curAngle + 30, _paintBrush3, g);
                    DrawWaitSegment(_curAngle + 15, _paintBrush2, g);
                    DrawWaitSegment(_curAngle, _paintBrush1, g);
                    pe.Graphics.DrawImage(b, new Rectangle(0, 0, b.Width, b.Height), 0, 0, b.Width, b.Height, GraphicsUnit.Pixel);
                }
            }
            finally
            {
                if (b != null)
                {
                    b.Dispose();
                }
            }
        }

        /// <summary>
        ///     Dispose.
        /// </summary>
        /// <param name="disposing">
        ///     Whether you're disposing or not.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            // The brushes are released only on an explicit dispose, together with the components
            // container.
            if (_components != null && disposing)
            {
                _components.Dispose();

                if (_paintBrush1 != null)
                {
                    _paintBrush1.Dispose();
                    _paintBrush1 = null;
                }

                if (_paintBrush2 != null)
                {
                    _paintBrush2.Dispose();
                    _paintBrush2 = null;
                }

                if (_paintBrush3 != null)
                {
                    _paintBrush3.Dispose();
                    _paintBrush3 = null;
                }

                if (_paintBrush4 != null)
                {
                    _paintBrush4.Dispose();
                    _paintBrush4 = null;
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        ///     Event handler for <c>MouseUp</c>.
        /// </summary>
        /// <param name="e">
        ///     Event arguments.
        /// </param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Never null according to R#.")]
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // Cursor.Position is in screen coordinates, matching what Show expects here.
                _contextMenu.Show(Cursor.Position);
            }
            base.OnMouseUp(e);
        }

        /// <summary>
        ///     Event handler for the <c>ManagedTreeView.NodeCollapsed</c> event.
        /// </summary>
        /// <param name="e">
        ///     Event arguments.
        /// </param>
        protected override void OnNodeCollapsed(ManagedTreeNodeEventArgs e)
        {
            if (e == null)
            {
                return;
            }
            ManagedTreeNode nodeAssociate = e.Node.PairedNode;
            // This may potentially be null if the paired node has been removed from the tree
            // out of order by some weird interleaving.
            if (nodeAssociate != null)
            {
                // Removal is tried on the parent and on the root collection, so the closing tag
                // goes whether the element is nested or at root.
                if (nodeAssociate.Parent != null)
                {
                    nodeAssociate.Parent.Remove(nodeAssociate);
                }
                Nodes.Remove(nodeAssociate);
            }
        }

        /// <summary>
        ///     Event handler for the <c>ManagedTreeView.NodeExpanded</c> event.
        /// </summary>
        /// <param name="e">
        ///     Event arguments.
        /// </param>
        [SuppressMessage("Microsoft.Globalization", "CA1303:Do not pass literals as localized parameters", MessageId = "GarbeNix.UI.TreeView.XmlViewer.XmlEmptyElementTreeNode.#ctor(System.String)", Justification = "XML token boundaries are not localizable")]
        protected override void OnNodeExpanded(ManagedTreeNodeEventArgs e)
        {
            if (e == null)
            {
                return;
            }
            XmlElementTreeNode xetn = e.Node as XmlElementTreeNode;
            if (xetn != null)
            {
                ManagedTreeNode owner = xetn.Parent;
                XmlEmptyElementTreeNode xetn2 = new XmlEmptyElementTreeNode("</" + xetn.ElementName + ">");
                // Inserts a closing-tag node right after the element in the same collection and
                // stores it as PairedNode, so the closing tag shows only while the element is
                // expanded. Root elements have no Parent and use AssociatedCollection instead.
                xetn.PairedNode = owner != null ? owner.Insert(xetn.Index + 1, xetn2) : xetn.AssociatedCollection.Insert(xetn.Index + 1, xetn2);
            }
        }

        /// <summary>
        ///     Event handler for <c>OnPaint</c>.
        /// </summary>
        /// <param name="e">
        ///     The event arguments.
        /// </param>
        protected override void OnPaint(PaintEventArgs e)
        {
            // While loading, the tree is not painted at all; only the wait gadget is drawn.
            if (_loading)
            {
                RenderWait(e);
            }
            else
            {
                base.OnPaint(e);
            }
        }

        /// <summary>
        ///     Event handler for <c>Resize</c>.
        /// </summary>
        /// <param name="e">
        ///     The event arguments.
        /// </param>
        protected override void OnResize(EventArgs e)
        {
            // Layout runs before the base handler, so the wait gadget's centre and size follow the
            // new control size.
            DoLayout();
            base.OnResize(e);
        }

        /// <summary>
        /// Read core.
        /// </summary>
        /// <param name="tr"> The TextReader.</param>
        /// <param name="mtnList">The c.</param>
        private static void ReadCore(TextReader tr, ICollection<ManagedTreeNode> mtnList)
        {
            ManagedTreeNode currentNode = null;
            StringBuilder sb = new StringBuilder();

            XmlReaderSettings xrSettings = new XmlReaderSettings
            {
                IgnoreComments = true,
                IgnoreProcessingInstructions = true,
                IgnoreWhitespace = true,
                ConformanceLevel = ConformanceLevel.Fragment,
                ValidationFlags = System.Xml.Schema.XmlSchemaValidationFlags.None,
                ValidationType = ValidationType.None
            };

            using (XmlReader xr = XmlReader.Create(tr, xrSettings))
            {
                while (xr.Read())
                {
                    // One builder is reused for every reader node, so it is cleared first.
                    sb.Length = 0;
                    switch (xr.NodeType)
                    {
                        case XmlNodeType.Element:
                            {
                                // Read before moving to the attributes, because once the reader
                                // sits on an attribute IsEmptyElement and Name describe that
                                // attribute, not the element.
                                bool xrIsEmptyElement = xr.IsEmptyElement;
                                sb.Append("<");
                                string xrName = xr.Name;
                                sb.Append(xrName);
                                if (xr.HasAttributes)
                                {
                                    if (xr.MoveToFirstAttribute())
                                    {
                                        do
                                        {
                                            sb.Append(" ");
                                            sb.Append(xr.Name);
                                            sb.Append("=\"");
                                            sb.Append(xr.Value);
                                            sb.Append("\"");
                                        }
                                        while (xr.MoveToNextAttribute());
                                    }
                                }
                                // Empty elements become leaves with a self-closing tag. Elements
                                // with content get a plain opening tag and become currentNode, so
                                // following nodes nest under them.
                                sb.Append(xrIsEmptyElement ? " />" : ">");

                                if (xrIsEmptyElement)
                                {
                                    if (currentNode == null)
                                    {
                                        mtnList.Add(new XmlEmptyElementTreeNode(sb.ToString()));
                                    }
                                    else
                                    {
                                        currentNode.AddQ(new XmlEmptyElementTreeNode(sb.ToString()));
                                    }
                                }
                                else
                                {
                                    if (currentNode == null)
                                    {
                                        currentNode = new XmlElementTreeNode(sb.ToString(), xrName);
                                        mtnList.Add(currentNode);
                                    }
                                    else
                                    {
                                        // AddQr's result becomes the new currentNode, so children
                                        // read next are added beneath it.
                                        currentNode = currentNode.AddQr(new XmlElementTreeNode(sb.ToString(), xrName));
                                    }
                                    currentNode.CreateItems();
                                }
                                break;
                            }

                        case XmlNodeType.Text:
                            {
                                // Text outside any element has no node to hang on and is dropped.
                                if (currentNode != null)
                                {
                                    currentNode.AddQ(new XmlValueTreeNode(xr.Value));
                                }
                                break;
                            }

                        case XmlNodeType.EndElement:
                            {
                                if (currentNode != null)
                                {
                                    // Climbs one level per closing tag. When a top-level element
                                    // closes this reaches null, so the next element goes into
                                    // mtnList as another root, which ConformanceLevel.Fragment
                                    // allows.
                                    currentNode = currentNode.Parent;
                                }
                                break;
                            }

                        default:
                            {
                                break;
                            }
                    }
                }
            }
        }

        /// <summary>
        ///     Event handler for animate timer tick.
        /// </summary>
        /// <param name="sender">
        ///     Sender object.
        /// </param>
        /// <param name="e">
        ///     Event arguments.
        /// </param>
        private void AnimateTimerTick(object sender, EventArgs e)
        {
            // Each tick turns 15 degrees back. At 50 ms per tick a full turn takes 24 ticks, about
            // 1.2 seconds.
            _curAngle -= 15;
            if (_curAngle >= 360)
            {
                _curAngle = 0;
            }
            // Keeps the angle in 0..359. For example 0 becomes -15 and then 345.
            if (_curAngle < 0)
            {
                _curAngle += 360;
            }
            Invalidate();
        }

        /// <summary>
        ///     Event handler to copy the XML into the clipboard.
        /// </summary>
        /// <param name="sender">
        ///     Sender.
        /// </param>
        /// <param name="e">
        ///     Event arguments.
        /// </param>
        private void CopyXmlToolStripItemClick(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(_xml))
            {
                return;
            }
            try
            {
                Clipboard.SetText(_xml);
            }
            catch (ExternalException ee) // COM object refuses to set it right now.
            {
                ErrorDialog.Show(Strings.XmlViewerTreeView_Error_copying_XML, string.Format(CultureInfo.CurrentCulture,
                                                                                            Strings.XmlViewerTreeView_ErrorCopying,
                                                                                            ee.Message),
                                 Application.ProductName, this);
            }
        }

        /// <summary>
        ///     Performs layout on the control.
        /// </summary>
        private void DoLayout()
        {
            _middleX = Width / 2;
            _middleY = Height / 2;
            // The smaller side sets the square, so the wait gadget fits in both directions. For a
            // 300 by 200 control it is 200.
            _squareSize = Width > Height ? Height : Width;
        }

        /// <summary>
        ///     Draws a wait segment.
        /// </summary>
        /// <param name="angle">
        ///     Angle to draw at.
        /// </param>
        /// <param name="brush">
        ///     Brush to paint with.
        /// </param>
        /// <param name="g">
        ///     Graphics to draw to.
        /// </param>
        private void DrawWaitSegment(int angle, Brush brush, Graphics g)
        {
            // Degrees to radians. Sine drives X and cosine drives Y, and Y grows downward, so
            // angle 0 points straight down from the centre and larger angles turn the point
            // anticlockwise on screen.
            double rAngle = angle / (180 / Math.PI);
            int newXRight = (int)(Math.Sin(rAngle) * (_squareSize * 2 / 5f)) + _middleX;
            int newYRight = (int)(Math.Cos(rAngle) * (_squareSize * 2 / 5f)) + _middleY;
            // Inner end sits at 7/24 of the square and outer end at 2/5. For a 240-pixel square
            // that is 70 and 96 pixels from the centre.
            int newXRightBottom = (int)(Math.Sin(rAngle) * (_squareSize * 7 / 24f)) + _middleX;
            int newYRightBottom = (int)(Math.Cos(rAngle) * (_squareSize * 7 / 24f)) + _middleY;

            using (System.Drawing.Drawing2D.GraphicsPath gp = new System.Drawing.Drawing2D.GraphicsPath())
            {
                // Two half-circle arcs facing opposite ways, 14 pixels wide outside and 7 inside,
                // are joined by CloseFigure into one tapered bar pointing out from the centre.
                gp.AddArc(newXRight - SegmentHalfWidth, newYRight - SegmentHalfWidth, SegmentWidth, SegmentWidth, 360 - angle, 180);
                gp.AddArc(newXRightBottom - SegmentBottomHalfWidth, newYRightBottom - SegmentBottomHalfWidth, SegmentBottomWidth, SegmentBottomWidth, 360 - angle + 180, 180);
                gp.CloseFigure();
                g.FillPath(brush, gp);
            }
        }

        /// <summary>
        ///     Initializes the <c>XmlViewerTreeView</c> control.
        /// </summary>
        private void InitializeComponent()
        {
            this._components = new Container();
            this._contextMenu = new ContextMenuStrip(this._components);
            this._saveXmlToolStripItem = new ToolStripMenuItem();
            this._copyXmlToolStripItem = new ToolStripMenuItem();
            this._contextMenu.SuspendLayout();
            SuspendLayout();

            // contextMenu
            this._contextMenu.Items.AddRange(new ToolStripItem[] { this._copyXmlToolStripItem, this._saveXmlToolStripItem });
            this._contextMenu.Size = new Size(135, 48);
            
            // saveXmlMenuItem
            this._saveXmlToolStripItem.Size = new Size(134, 22);
            this._saveXmlToolStripItem.Text = Strings.XmlViewerTreeView_SaveXML;
            this._saveXmlToolStripItem.Click += new EventHandler(this.SaveXmlToolStripItemClick);

            // copyXmlMenuItem
            this._copyXmlToolStripItem.Size = new Size(134, 22);
            this._copyXmlToolStripItem.Text = Strings.XmlViewerTreeView_CopyXML;
            this._copyXmlToolStripItem.Click += new EventHandler(this.CopyXmlToolStripItemClick);

            this.Controls.SetChildIndex(this.VScrollBar, 0);
            this.Controls.SetChildIndex(this.HScrollBar, 0);

            this._contextMenu.ResumeLayout(false);
            ResumeLayout(false);
        }

        /// <summary>
        ///     Event handler to save the XML into a file.
        /// </summary>
        /// <param name="sender">
        ///     Sender.
        /// </param>
        /// <param name="e">
        ///     Event arguments.
        /// </param>
        private void SaveXmlToolStripItemClick(object sender, EventArgs e)
        {
            string fileName;
            // The file is written only when GetSaveFileName returns true.
            if (FileHandler.GetSaveFileName(out fileName, Strings.XmlViewerTreeView_XMLFilesExtension, Strings.XmlViewerTreeView_XMLFilesFilter,
                                            Strings.XmlViewerTreeView_SaveXMLNoAccelerator, null, null, this))
            {
                try
                {
                    // Passing false replaces any existing file. Encoding.UTF8 writes a byte-order
                    // mark before the text.
                    using (TextWriter tw = new StreamWriter(fileName, false, Encoding.UTF8))
                    {
                        tw.Write(_xml);
                    }
                }
                catch (IOException ee)
                {
                    ErrorDialog.Show(Strings.XmlViewerTreeView_Error_saving_XML, string.Format(CultureInfo.CurrentCulture,
                                                                                                Strings.XmlViewerTreeView_ErrorSaving,
                                                                                                ee.Message),
                                     Application.ProductName, this);
                }
                catch (UnauthorizedAccessException ee)
                {
                    ErrorDialog.Show(Strings.XmlViewerTreeView_Error_saving_XML, string.Format(CultureInfo.CurrentCulture,
                                                                                                Strings.XmlViewerTreeView_ErrorSaving,
                                                                                                ee.Message),
                                     Application.ProductName, this);
                }
            }
        }

        /// <summary>
        ///     Sets the state to loading.
        /// </summary>
        [SuppressMessage("Microsoft.Mobility", "CA1601:DoNotUseTimersThatPreventPowerStateChanges", Justification = "Only active while waiting")]
        private void SetLoading()
        {
            // A new timer is made for each load. XmlLoaded stops and disposes it again.
            _animateTimer = new System.Windows.Forms.Timer();
            _animateTimer.Tick += new EventHandler(this.AnimateTimerTick);
            _animateTimer.Enabled = true;
            _animateTimer.Interval = 50;
            _loading = true;
            // The whole control repaints every 50 ms while loading, so double buffering keeps it
            // from flickering.
            DoubleBuffered = true;
            // Brushes are rebuilt from the current BackColor on every load.
            WorkOutColours();
        }

        /// <summary>
        ///     Works out colours to paint with.
        /// </summary>
        private void WorkOutColours()
        {
            _paintBrush1 = new SolidBrush(_foreColour);
            // The trailing segments pass increasing values to MergeTo, 150, 190 and then 230,
            // going from the leading segment outward.
            _paintBrush2 = new SolidBrush(ColorHelper.MergeTo(_foreColour, BackColor, 150));
            _paintBrush3 = new SolidBrush(ColorHelper.MergeTo(_foreColour, BackColor, 190));
            _paintBrush4 = new SolidBrush(ColorHelper.MergeTo(_foreColour, BackColor, 230));
        }

        /// <summary>
        /// Called when XML loaded.
        /// </summary>        
        /// <param name="mtnList">The mtn list.</param>
        private void XmlLoaded(IEnumerable<ManagedTreeNode> mtnList)
        {
            // The timer is detached and stopped before _loading is cleared, so no later tick
            // repaints the wait gadget over the tree.
            if (_animateTimer != null)
            {
                _animateTimer.Tick -= new EventHandler(this.AnimateTimerTick);
                _animateTimer.Enabled = false;
                _animateTimer.Dispose();
                _animateTimer = null;
            }
            _loading = false;
            // Dispose of resources.
            _paintBrush1.Dispose();
            _paintBrush2.Dispose();
            _paintBrush3.Dispose();
            _paintBrush4.Dispose();

            _loading = false;
            // The whole tree is replaced, so nodes from any earlier load are dropped.
            Nodes.Clear();
            Nodes.AddRange(mtnList);
            Invalidate();
        }

        #endregion Methods
    }
}
