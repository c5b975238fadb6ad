// Stand-in for the Alsing SyntaxBox editor (Alsing.Windows.Forms.SyntaxBoxControl and Alsing.SourceCode:
// SyntaxDocument, SyntaxDefinition, SyntaxDefinitionLoader). The control is a stock RichTextBox in a
// fixed-width font; the document holds the text and tells of changes. No highlighting is done.
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Alsing.SourceCode;

namespace Alsing.SourceCode
{
    /// <summary>A language definition read from a .syn XML file.</summary>
    public class SyntaxDefinition
    {
        public string Name { get; set; } = string.Empty;
        public string[] FileTypes { get; set; } = new string[0];
        public string Xml { get; set; } = string.Empty;
    }

    public class SyntaxDefinitionLoader
    {
        /// <summary>Reads the name and file types of a .syn definition.</summary>
        public SyntaxDefinition LoadXML(string xml)
        {
            var doc = new XmlDocument();
            doc.LoadXml(xml);
            var root = doc.DocumentElement;
            var def = new SyntaxDefinition { Xml = xml, Name = root?.GetAttribute("Name") ?? string.Empty };
            var types = doc.SelectNodes("//FileType");
            if (types != null)
            {
                def.FileTypes = new string[types.Count];
                for (int i = 0; i < types.Count; i++) def.FileTypes[i] = ((XmlElement)types[i]).GetAttribute("Extension");
            }
            return def;
        }

        public SyntaxDefinition Load(string fileName) => LoadXML(File.ReadAllText(fileName));
    }

    public class Parser
    {
        public SyntaxDefinition SyntaxDefinition { get; private set; }
        public string Language { get; set; } = string.Empty;
        public void Init(SyntaxDefinition syntaxDefinition) { SyntaxDefinition = syntaxDefinition; if (syntaxDefinition != null) Language = syntaxDefinition.Name; }
        public void Init(string syntaxFile) => Init(new SyntaxDefinitionLoader().Load(syntaxFile));
    }

    /// <summary>The text edited by one or more SyntaxBoxControls.</summary>
    public class SyntaxDocument : Component
    {
        private string _text = string.Empty;
        private string _syntaxFile = string.Empty;

        public SyntaxDocument() { }
        public SyntaxDocument(IContainer container) : this() { container?.Add(this); }

        public event EventHandler Change;
        public event EventHandler ModifiedChanged;

        public Parser Parser { get; } = new Parser();
        public int MaxUndoBufferSize { get; set; } = 1000;
        public int UndoStep { get; set; }
        public bool ReadOnly { get; set; }
        private bool _modified;
        public bool Modified { get => _modified; set { if (_modified != value) { _modified = value; ModifiedChanged?.Invoke(this, EventArgs.Empty); } } }

        public string Text
        {
            get => _text;
            set => SetText(value, true);
        }

        internal void SetText(string value, bool fromCode)
        {
            value = value ?? string.Empty;
            if (_text == value) return;
            _text = value;
            if (!fromCode) Modified = true;
            Change?.Invoke(this, EventArgs.Empty);
        }

        public string[] Lines
        {
            get => _text.Replace("\r\n", "\n").Split('\n');
            set => Text = value == null ? string.Empty : string.Join(Environment.NewLine, value);
        }

        public int Count => Lines.Length;
        public void Clear() => Text = string.Empty;

        /// <summary>A path to a .syn file; the parser loads it when it exists.</summary>
        public string SyntaxFile
        {
            get => _syntaxFile;
            set
            {
                _syntaxFile = value ?? string.Empty;
                if (File.Exists(_syntaxFile)) Parser.Init(_syntaxFile);
            }
        }
    }
}

namespace Alsing.Windows.Forms
{
    public enum ActiveView { TopLeft, TopRight, BottomLeft, BottomRight }
    public enum BorderStyle { None, FixedSingle, Fixed3D, NoBorder, Sunken, Raised, Dotted, Dashed }
    public enum IndentStyle { None, LastRow, Scope, Smart }
    public enum TextDrawType { StarBorder, MinusBorder, Ellipsis }

    /// <summary>The selection of a SyntaxBoxControl.</summary>
    public class Selection
    {
        private readonly RichTextBox _box;
        internal Selection(RichTextBox box) { _box = box; }
        public string Text { get => _box.SelectedText; set => _box.SelectedText = value ?? string.Empty; }
        public int SelStart { get => _box.SelectionStart; set => _box.SelectionStart = value; }
        public int SelLength { get => _box.SelectionLength; set => _box.SelectionLength = value; }
        public bool IsValid => _box.SelectionLength > 0;
        public void ClearSelection() => _box.SelectionLength = 0;
        public void SelectAll() => _box.SelectAll();
        public void DeleteSelection() => _box.SelectedText = string.Empty;
    }

    public class SyntaxBoxControl : RichTextBox
    {
        private SyntaxDocument _document;
        private bool _syncing;
        private string _fontName = "Courier New";

        public SyntaxBoxControl()
        {
            AcceptsTab = true;
            WordWrap = false;
            DetectUrls = false;
            ScrollBars = RichTextBoxScrollBars.Both;
            Font = new Font(_fontName, 10f);
            Selection = new Selection(this);
            Document = new SyntaxDocument();
            SelectionChanged += (s, e) => SelectionChange?.Invoke(this, e);
        }

        public event EventHandler SelectionChange;

        public Selection Selection { get; }

        /// <summary>The document this control edits; the control shows its text and writes edits back.</summary>
        public SyntaxDocument Document
        {
            get => _document;
            set
            {
                if (_document != null) _document.Change -= OnDocumentChange;
                _document = value ?? new SyntaxDocument();
                _document.Change += OnDocumentChange;
                ShowDocumentText();
            }
        }

        private void OnDocumentChange(object sender, EventArgs e) { if (!_syncing) ShowDocumentText(); }

        private void ShowDocumentText()
        {
            if (base.Text == _document.Text) return;
            _syncing = true;
            try { base.Text = _document.Text; } finally { _syncing = false; }
        }

        protected override void OnTextChanged(EventArgs e)
        {
            if (!_syncing && _document != null)
            {
                _syncing = true;
                try { _document.SetText(base.Text, false); } finally { _syncing = false; }
            }
            base.OnTextChanged(e);
        }

        public override string Text { get => base.Text; set => base.Text = value; }

        public string FontName
        {
            get => _fontName;
            set { _fontName = value; try { Font = new Font(value, FontSize); } catch (ArgumentException) { } }
        }

        public float FontSize { get => Font.Size; set => Font = new Font(_fontName, value); }

        public new BorderStyle BorderStyle
        {
            get => base.BorderStyle == System.Windows.Forms.BorderStyle.None ? BorderStyle.None : base.BorderStyle == System.Windows.Forms.BorderStyle.Fixed3D ? BorderStyle.Fixed3D : BorderStyle.FixedSingle;
            set => base.BorderStyle = value == BorderStyle.None || value == BorderStyle.NoBorder ? System.Windows.Forms.BorderStyle.None : value == BorderStyle.Fixed3D || value == BorderStyle.Sunken ? System.Windows.Forms.BorderStyle.Fixed3D : System.Windows.Forms.BorderStyle.FixedSingle;
        }

        public bool CanCopy => SelectionLength > 0;
        public new bool CanPaste => Clipboard.ContainsText();
        public void Delete() { if (SelectionLength > 0) SelectedText = string.Empty; else if (SelectionStart < TextLength) { SelectionLength = 1; SelectedText = string.Empty; } }
        public void GotoLine(int rowIndex)
        {
            int index = GetFirstCharIndexFromLine(Math.Max(0, rowIndex));
            if (index >= 0) { SelectionStart = index; SelectionLength = 0; ScrollToCaret(); }
        }

        public ActiveView ActiveView { get; set; } = ActiveView.BottomRight;
        public bool AllowBreakPoints { get; set; }
        public bool ShowLineNumbers { get; set; } = true;
        public bool ShowGutterMargin { get; set; } = true;
        public int GutterMarginWidth { get; set; } = 19;
        public bool ShowScopeIndicator { get; set; }
        public bool ShowTabGuides { get; set; }
        public bool ShowWhitespace { get; set; }
        public bool SmoothScroll { get; set; }
        public bool SplitView { get; set; }
        public int SplitviewH { get; set; }
        public int SplitviewV { get; set; }
        public bool CopyAsRTF { get; set; }
        public bool LockCursorUpdate { get; set; }
        public Color TabGuideColor { get; set; } = Color.Gainsboro;
        public Color WhitespaceColor { get; set; } = SystemColors.ControlDark;
        public Color BracketBackColor { get; set; } = Color.LightSteelBlue;
        public Color BracketBorderColor { get; set; } = Color.DarkBlue;
        public Color BracketForeColor { get; set; } = Color.Black;
        public Color SelectionBackColor2 { get; set; } = SystemColors.Highlight;
        public bool HighLightActiveLine { get; set; }
        public Color HighLightedLineColor { get; set; } = Color.LightYellow;
        public IndentStyle Indent { get; set; } = IndentStyle.LastRow;
        public int TabSize { get; set; } = 4;
        public Point? AutoListPosition { get; set; }
        public string AutoListSelectedText { get; set; } = string.Empty;
        public bool AutoListVisible { get; set; }
        public int InfoTipCount { get; set; } = 1;
        public Point? InfoTipPosition { get; set; }
        public int InfoTipSelectedIndex { get; set; }
        public bool InfoTipVisible { get; set; }
    }
}
