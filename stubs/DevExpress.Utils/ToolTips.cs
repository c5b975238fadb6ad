// Stand-in for the DevExpress.Utils tool tip types (DevExpress.Utils assembly): ToolTipController,
// DefaultToolTipController and SuperToolTip, shown through a stock System.Windows.Forms.ToolTip.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public abstract class BaseToolTipItem
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public string Text { get; set; } = string.Empty;
        public Image Image { get; set; }
        public bool AllowHtmlText { get; set; }
    }

    public class ToolTipItem : BaseToolTipItem
    {
        public int LeftIndent { get; set; }
    }

    public class ToolTipTitleItem : ToolTipItem { }

    public class ToolTipSeparatorItem : BaseToolTipItem { }

    public class ToolTipItemCollection : List<BaseToolTipItem>
    {
        public void Add(string text) => Add(new ToolTipItem { Text = text });
        public void AddSeparator() => Add(new ToolTipSeparatorItem());
        public void AddTitle(string text) => Add(new ToolTipTitleItem { Text = text });
    }

    /// <summary>A tool tip made of a title and text items.</summary>
    public class SuperToolTip
    {
        public ToolTipItemCollection Items { get; } = new ToolTipItemCollection();
        public bool AllowHtmlText { get; set; }
        public int MaxWidth { get; set; }
        public bool IsEmpty => Items.Count == 0;

        /// <summary>The title line (first title item).</summary>
        public string Title => Items.OfType<ToolTipTitleItem>().Select(i => i.Text).FirstOrDefault() ?? string.Empty;

        /// <summary>The body: the text of every item that is not the title.</summary>
        public string Body => string.Join(Environment.NewLine, Items.Where(i => !(i is ToolTipTitleItem) && !(i is ToolTipSeparatorItem)).Select(i => i.Text));

        public override string ToString() => string.IsNullOrEmpty(Title) ? Body : Title + Environment.NewLine + Body;
    }

    /// <summary>Shows tool tips for the controls it is given, through a stock ToolTip.</summary>
    public class ToolTipController : Component
    {
        private readonly ToolTip _toolTip = new ToolTip();
        private static ToolTipController _default;

        public ToolTipController() { }
        public ToolTipController(IContainer container) : this() { container?.Add(this); }

        public static ToolTipController DefaultController => _default ?? (_default = new ToolTipController());

        public bool Active { get => _toolTip.Active; set => _toolTip.Active = value; }
        public int InitialDelay { get => _toolTip.InitialDelay; set => _toolTip.InitialDelay = value; }
        public int AutoPopDelay { get => _toolTip.AutoPopDelay; set => _toolTip.AutoPopDelay = value; }
        public int ReshowDelay { get => _toolTip.ReshowDelay; set => _toolTip.ReshowDelay = value; }
        public bool ShowBeak { get => _toolTip.IsBalloon; set => _toolTip.IsBalloon = value; }
        public bool Rounded { get; set; }
        public bool AllowHtmlText { get; set; }
        public ToolTipIconType IconType { get; set; }
        public ToolTipLocation ToolTipLocation { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceTitle { get; } = new AppearanceObject();

        public void SetToolTip(Control control, string text) { if (control != null) _toolTip.SetToolTip(control, text ?? string.Empty); }
        public string GetToolTip(Control control) => control == null ? string.Empty : _toolTip.GetToolTip(control);
        public void SetTitle(Control control, string title) { _toolTip.ToolTipTitle = title ?? string.Empty; }
        public void SetToolTipIconType(Control control, ToolTipIconType type) { _toolTip.ToolTipIcon = ToIcon(type); }
        public void SetSuperTip(Control control, SuperToolTip superTip)
        {
            if (control == null) return;
            _toolTip.SetToolTip(control, superTip?.ToString() ?? string.Empty);
        }
        public void SetAllowHtmlText(Control control, DefaultBoolean allow) { }

        public void ShowHint(string text, Point screenPoint) { }
        public void HideHint() { }

        internal static ToolTipIcon ToIcon(ToolTipIconType type)
        {
            switch (type)
            {
                case ToolTipIconType.Error: case ToolTipIconType.Hand: return ToolTipIcon.Error;
                case ToolTipIconType.Warning: case ToolTipIconType.Exclamation: return ToolTipIcon.Warning;
                case ToolTipIconType.Information: case ToolTipIconType.Asterisk: case ToolTipIconType.Question: return ToolTipIcon.Info;
                default: return ToolTipIcon.None;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _toolTip.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>A component dropped on a form that gives every control of it a tool tip (the default controller).</summary>
    [ProvideProperty("ToolTip", typeof(Control))]
    public class DefaultToolTipController : Component, IExtenderProvider
    {
        private readonly ToolTipController _controller = new ToolTipController();

        public DefaultToolTipController() { }
        public DefaultToolTipController(IContainer container) : this() { container?.Add(this); }

        public ToolTipController DefaultController => _controller;

        public bool CanExtend(object extendee) => extendee is Control;
        public string GetToolTip(Control control) => _controller.GetToolTip(control);
        public void SetToolTip(Control control, string text) => _controller.SetToolTip(control, text);
        public void SetTitle(Control control, string title) => _controller.SetTitle(control, title);
        public void SetSuperTip(Control control, SuperToolTip superTip) => _controller.SetSuperTip(control, superTip);
        public void SetToolTipIconType(Control control, ToolTipIconType type) => _controller.SetToolTipIconType(control, type);
        public void SetAllowHtmlText(Control control, DefaultBoolean allow) => _controller.SetAllowHtmlText(control, allow);

        protected override void Dispose(bool disposing)
        {
            if (disposing) _controller.Dispose();
            base.Dispose(disposing);
        }
    }
}
