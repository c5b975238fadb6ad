using System;
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Panels;

namespace GarbeNix.UI.PagedContainers
{
    /// <summary>
    /// A page of a <see cref="TabControlCore{T}"/>: it holds the page's controls, its title, images
    /// and file state, and tells the tab control when a drawn property changes or when it asks to
    /// be closed.
    /// </summary>
    public class TabPage : VisualStylesBorderPanel, ITabPage
    {
        private Image _bigImage;
        private string _fileName;
        private Image _hotImage;
        private Image _image;
        private bool _modified;
        private bool _selected;
        private string _title = string.Empty;
        private bool _visualStylesBorder;

        public TabPage()
        {
            Dock = DockStyle.Fill;
            Padding = new Padding(0);
        }

        /// <summary>
        /// The page properties whose change the tab control reacts to.
        /// </summary>
        public enum Property
        {
            Title,
            Image,
            Selected,
            BigImage
        }

        public event EventHandler<EventArgs> CloseRequested;

        public event Action<TabPage, Property> PropertyChanged;

        public Image BigImage
        {
            get { return _bigImage; }
            set
            {
                _bigImage = value;
                OnPropertyChanged(Property.BigImage);
            }
        }

        /// <summary>
        /// The title as the tab shows it: an asterisk marks unsaved changes.
        /// </summary>
        public string DisplayTitle
        {
            get { return Modified ? Title + "*" : Title; }
        }

        public bool FileBased { get; set; }

        public string FileName
        {
            get { return _fileName; }
            set
            {
                _fileName = value;
                if (FileBased && !string.IsNullOrEmpty(value))
                {
                    Title = System.IO.Path.GetFileName(value);
                }
            }
        }

        /// <summary>
        /// The image as set, shown while the tab is hovered or selected.
        /// </summary>
        public Image HotImage
        {
            get { return _hotImage; }
        }

        /// <summary>
        /// Set with the full-colour image; reads back the paler image shown on idle tabs.
        /// </summary>
        public Image Image
        {
            get { return _image; }
            set
            {
                _hotImage = value;
                _image = value == null ? null : value.GenerateNormalFromHot();
                OnPropertyChanged(Property.Image);
            }
        }

        public Image LastScreenImage { get; private set; }

        public bool Modified
        {
            get { return _modified; }
            protected set
            {
                if (_modified == value)
                {
                    return;
                }

                _modified = value;
                OnPropertyChanged(Property.Title);
            }
        }

        public bool Savable { get; set; }

        public Image ScreenImage { get; private set; }

        public bool Selected
        {
            get { return _selected; }
            set
            {
                if (_selected == value)
                {
                    return;
                }

                _selected = value;
                OnPropertyChanged(Property.Selected);
                if (value)
                {
                    OnSelected();
                }
            }
        }

        /// <summary>
        /// The control that gets the focus when the page is shown; the page itself when null.
        /// </summary>
        public Control StartFocus { get; set; }

        public string Subtitle { get; set; }

        public string Title
        {
            get { return _title; }
            set
            {
                _title = value ?? string.Empty;
                OnPropertyChanged(Property.Title);
            }
        }

        /// <summary>
        /// Draws the themed one-pixel border round the page when set.
        /// </summary>
        public bool VisualStylesBorder
        {
            get { return _visualStylesBorder; }
            set
            {
                _visualStylesBorder = value;
                Padding = value ? new Padding(1) : new Padding(0);
                Invalidate();
            }
        }

        /// <summary>
        /// Asks the owning tab control to close this page.
        /// </summary>
        public void RequestClose()
        {
            var handler = CloseRequested;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Captures the page as it looks now, keeping the previous capture as LastScreenImage.
        /// </summary>
        public void UpdateScreenImage()
        {
            if (Width <= 0 || Height <= 0 || !Visible)
            {
                return;
            }

            var bitmap = new Bitmap(Width, Height);
            try
            {
                DrawToBitmap(bitmap, new Rectangle(0, 0, Width, Height));
            }
            catch (ArgumentException)
            {
                bitmap.Dispose();
                return;
            }

            if (LastScreenImage != null)
            {
                LastScreenImage.Dispose();
            }

            LastScreenImage = ScreenImage;
            ScreenImage = bitmap;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                HandleDestroyInternal();
                if (ScreenImage != null)
                {
                    ScreenImage.Dispose();
                    ScreenImage = null;
                }

                if (LastScreenImage != null)
                {
                    LastScreenImage.Dispose();
                    LastScreenImage = null;
                }
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Copies the page's content; pages that support copying override it.
        /// </summary>
        protected virtual void HandleCopyInternal()
        {
        }

        /// <summary>
        /// Releases what the page owns when it is disposed.
        /// </summary>
        protected virtual void HandleDestroyInternal()
        {
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (_visualStylesBorder)
            {
                base.OnPaint(e);
            }
        }

        /// <summary>
        /// Called when the page becomes the selected page.
        /// </summary>
        protected virtual void OnSelected()
        {
        }

        private void OnPropertyChanged(Property property)
        {
            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, property);
            }
        }
    }
}
