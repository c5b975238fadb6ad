// Stand-in for DevExpress.XtraTab (DevExpress.XtraEditors assembly): XtraTabControl on the stock TabControl,
// XtraTabPage on TabPage; a page with PageVisible false is taken out of the tab strip and put back in order.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;

namespace DevExpress.XtraTab
{
    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }
    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    public class TabPageChangingEventArgs : TabPageChangedEventArgs
    {
        public TabPageChangingEventArgs(XtraTabPage prevPage, XtraTabPage page) : base(prevPage, page) { }
        public bool Cancel { get; set; }
    }
    public delegate void TabPageChangingEventHandler(object sender, TabPageChangingEventArgs e);

    public class XtraTabPageCollection
    {
        private readonly XtraTabControl _owner;
        internal readonly List<XtraTabPage> All = new List<XtraTabPage>();
        internal XtraTabPageCollection(XtraTabControl owner) { _owner = owner; }

        public int Count => All.Count;
        public XtraTabPage this[int index] => All[index];
        public void Add(XtraTabPage page) { All.Add(page); page.Owner = _owner; _owner.SyncPages(); }
        public XtraTabPage Add(string text) { var p = new XtraTabPage { Text = text }; Add(p); return p; }
        public void AddRange(XtraTabPage[] pages) { foreach (var p in pages) { All.Add(p); p.Owner = _owner; } _owner.SyncPages(); }
        public void Insert(int index, XtraTabPage page) { All.Insert(index, page); page.Owner = _owner; _owner.SyncPages(); }
        public void Remove(XtraTabPage page) { All.Remove(page); page.Owner = null; _owner.SyncPages(); }
        public void RemoveAt(int index) => Remove(All[index]);
        public void Clear() { foreach (var p in All) p.Owner = null; All.Clear(); _owner.SyncPages(); }
        public bool Contains(XtraTabPage page) => All.Contains(page);
        public int IndexOf(XtraTabPage page) => All.IndexOf(page);
        public IEnumerator<XtraTabPage> GetEnumerator() => All.GetEnumerator();
    }

    public class XtraTabControl : TabControl, ISupportInitialize
    {
        private bool _syncing;
        private XtraTabPage _previous;

        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); }

        public new XtraTabPageCollection TabPages { get; }
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public PageAppearance AppearancePage { get; } = new PageAppearance();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public DefaultBoolean ShowTabHeader { get; set; } = DefaultBoolean.Default;

        public event TabPageChangingEventHandler SelectedPageChanging;
        public event TabPageChangedEventHandler SelectedPageChanged;

        private XtraTabPage _pendingSelection;

        /// <summary>The selected page; a page set before it is added is selected once it is added.</summary>
        public XtraTabPage SelectedTabPage
        {
            get => base.SelectedTab as XtraTabPage;
            set
            {
                if (value != null && base.TabPages.Contains(value)) { _pendingSelection = null; base.SelectedTab = value; }
                else _pendingSelection = value;
            }
        }

        public int SelectedTabPageIndex
        {
            get => SelectedTabPage == null ? -1 : TabPages.IndexOf(SelectedTabPage);
            set { if (value >= 0 && value < TabPages.Count) SelectedTabPage = TabPages[value]; }
        }

        /// <summary>Puts the visible pages, in collection order, into the stock tab strip.</summary>
        internal void SyncPages()
        {
            var wanted = TabPages.All.Where(p => p.PageVisible).Cast<TabPage>().ToList();
            if (wanted.SequenceEqual(base.TabPages.Cast<TabPage>())) return;
            var selected = base.SelectedTab;
            _syncing = true;
            try
            {
                SuspendLayout();
                base.TabPages.Clear();
                base.TabPages.AddRange(wanted.ToArray());
                if (_pendingSelection != null && wanted.Contains(_pendingSelection)) { base.SelectedTab = _pendingSelection; _pendingSelection = null; }
                else if (selected != null && wanted.Contains(selected)) base.SelectedTab = selected;
                ResumeLayout();
            }
            finally { _syncing = false; }
            if (!ReferenceEquals(base.SelectedTab, selected)) RaiseChanged();
        }

        protected override void OnSelecting(TabControlCancelEventArgs e)
        {
            base.OnSelecting(e);
            if (_syncing) return;
            var args = new TabPageChangingEventArgs(SelectedTabPage, e.TabPage as XtraTabPage);
            SelectedPageChanging?.Invoke(this, args);
            if (args.Cancel || (e.TabPage is XtraTabPage p && !p.PageEnabled)) e.Cancel = true;
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (!_syncing) RaiseChanged();
        }

        private void RaiseChanged()
        {
            var current = SelectedTabPage;
            if (ReferenceEquals(current, _previous)) return;
            var prev = _previous;
            _previous = current;
            SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(prev, current));
        }

        public void BeginInit() { }
        public void EndInit() { _previous = SelectedTabPage; }
    }

    public class XtraTabPage : TabPage
    {
        private bool _visible = true;
        public XtraTabPage() { UseVisualStyleBackColor = true; }
        internal XtraTabControl Owner { get; set; }
        public PageAppearance Appearance { get; } = new PageAppearance();
        public bool PageEnabled { get; set; } = true;

        /// <summary>False takes the page's tab off the strip.</summary>
        public bool PageVisible
        {
            get => _visible;
            set { _visible = value; Owner?.SyncPages(); }
        }

        public XtraTabControl TabControl => Owner;
        public string Tooltip { get; set; }
    }
}
