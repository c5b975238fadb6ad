// Stand-in for DevExpress.XtraEditors.Registrator, .ViewInfo and .Drawing (DevExpress.XtraEditors assembly):
// the table that maps an editor name to its editor class and its settings (repository item) class.
using System;
using System.Collections.ObjectModel;
using System.Linq;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors.ViewInfo
{
    public class BaseEditViewInfo
    {
        public BaseEditViewInfo() { }
        public BaseEditViewInfo(RepositoryItem item) { Item = item; }
        public RepositoryItem Item { get; }
        public object EditValue { get; set; }
        public string DisplayText { get; set; }
        public System.Drawing.Rectangle Bounds { get; set; }
        /// <summary>Shows ErrorIcon with ErrorIconText as its tool tip.</summary>
        public bool ShowErrorIcon { get; set; }
        public string ErrorIconText { get; set; } = string.Empty;
        public System.Drawing.Image ErrorIcon { get; set; }
        public bool FillBackground { get; set; }
        /// <summary>Lays the editor out for drawing; the stock cell draws itself, so only the bounds are kept.</summary>
        public virtual void CalcViewInfo(System.Drawing.Graphics g) { }
        public virtual void CalcViewInfo(System.Drawing.Graphics g, System.Windows.Forms.MouseButtons buttons, System.Drawing.Point mousePosition, System.Drawing.Rectangle bounds) { Bounds = bounds; }
    }
    public class ButtonEditViewInfo : BaseEditViewInfo { public ButtonEditViewInfo() { } public ButtonEditViewInfo(RepositoryItem item) : base(item) { } }
    public class ComboBoxViewInfo : ButtonEditViewInfo { public ComboBoxViewInfo() { } public ComboBoxViewInfo(RepositoryItem item) : base(item) { } }
}

namespace DevExpress.XtraEditors.Drawing
{
    public class BaseEditPainter { }
    public class TextEditPainter : BaseEditPainter { }
    public class ButtonEditPainter : TextEditPainter { }
}

namespace DevExpress.XtraEditors.Registrator
{
    public class EditorClassInfo
    {
        public EditorClassInfo(string name, Type editorType, Type propertiesType, Type viewInfoType, Drawing.BaseEditPainter painter, bool designTimeVisible)
        {
            Name = name; EditorType = editorType; PropertiesType = propertiesType; ViewInfoType = viewInfoType; Painter = painter; DesignTimeVisible = designTimeVisible;
        }
        public string Name { get; }
        public Type EditorType { get; }
        public Type PropertiesType { get; }
        public Type ViewInfoType { get; }
        public Drawing.BaseEditPainter Painter { get; }
        public bool DesignTimeVisible { get; }
        public RepositoryItem CreateRepositoryItem() => (RepositoryItem)Activator.CreateInstance(PropertiesType);
    }

    public class EditorClassInfoCollection : Collection<EditorClassInfo>
    {
        /// <summary>The entry of that editor name (a later registration of a name replaces the earlier one).</summary>
        public EditorClassInfo this[string name] => this.LastOrDefault(i => i.Name == name);
        public bool Contains(string name) => this[name] != null;
    }

    public class EditorRegistrationInfo
    {
        private static readonly EditorRegistrationInfo _default = new EditorRegistrationInfo();
        public static EditorRegistrationInfo Default => _default;
        public EditorClassInfoCollection Editors { get; } = new EditorClassInfoCollection();

        private EditorRegistrationInfo()
        {
            void Reg(string name, Type edit, Type props) => Editors.Add(new EditorClassInfo(name, edit, props, typeof(ViewInfo.BaseEditViewInfo), new Drawing.BaseEditPainter(), true));
            Reg("TextEdit", typeof(TextEdit), typeof(RepositoryItemTextEdit));
            Reg("MemoEdit", typeof(MemoEdit), typeof(RepositoryItemMemoEdit));
            Reg("ButtonEdit", typeof(ButtonEdit), typeof(RepositoryItemButtonEdit));
            Reg("HyperLinkEdit", typeof(HyperLinkEdit), typeof(RepositoryItemHyperLinkEdit));
            Reg("PopupBaseEdit", typeof(PopupBaseEdit), typeof(RepositoryItemPopupBase));
            Reg("ComboBoxEdit", typeof(ComboBoxEdit), typeof(RepositoryItemComboBox));
            Reg("ImageComboBoxEdit", typeof(ImageComboBoxEdit), typeof(RepositoryItemImageComboBox));
            Reg("LookUpEditBase", typeof(LookUpEdit), typeof(RepositoryItemLookUpEditBase));
            Reg("LookUpEdit", typeof(LookUpEdit), typeof(RepositoryItemLookUpEdit));
            Reg("PopupContainerEdit", typeof(PopupContainerEdit), typeof(RepositoryItemPopupContainerEdit));
            Reg("SpinEdit", typeof(SpinEdit), typeof(RepositoryItemSpinEdit));
            Reg("CalcEdit", typeof(CalcEdit), typeof(RepositoryItemCalcEdit));
            Reg("DateEdit", typeof(DateEdit), typeof(RepositoryItemDateEdit));
            Reg("TimeEdit", typeof(TimeEdit), typeof(RepositoryItemTimeEdit));
            Reg("CheckEdit", typeof(CheckEdit), typeof(RepositoryItemCheckEdit));
            Reg("RadioGroup", typeof(RadioGroup), typeof(RepositoryItemRadioGroup));
        }
    }

    /// <summary>Names the shared method that registers a custom repository item.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class UserRepositoryItemAttribute : Attribute
    {
        public UserRepositoryItemAttribute(string registerMethodName) { RegisterMethodName = registerMethodName; }
        public string RegisterMethodName { get; }
    }
}
