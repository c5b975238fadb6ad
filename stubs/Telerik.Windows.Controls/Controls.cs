// Stand-ins for Telerik UI for WPF basic controls, each derived from the nearest stock WPF control:
// RadButton (Button), RadRadioButton (RadioButton), RadBusyIndicator (ContentControl), RadWatermarkTextBox (TextBox),
// ItemsControlSelector/RadListBox/RadListBoxItem (ListBox/ListBoxItem), RadFluidContentControl (ContentControl), LocalizationManager.
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.DragDrop.Behaviors;

namespace Telerik.Windows.Controls
{
    public class RadButton : Button
    {
    }

    public class RadRadioButton : RadioButton
    {
    }

    public class RadBusyIndicator : ContentControl
    {
        public static readonly DependencyProperty IsBusyProperty =
            DependencyProperty.Register("IsBusy", typeof(bool), typeof(RadBusyIndicator), new PropertyMetadata(false));

        public static readonly DependencyProperty BusyContentProperty =
            DependencyProperty.Register("BusyContent", typeof(object), typeof(RadBusyIndicator), new PropertyMetadata(null));

        public bool IsBusy
        {
            get { return (bool)GetValue(IsBusyProperty); }
            set { SetValue(IsBusyProperty, value); }
        }

        public object BusyContent
        {
            get { return GetValue(BusyContentProperty); }
            set { SetValue(BusyContentProperty, value); }
        }
    }

    public class RadWatermarkTextBox : TextBox
    {
        public static readonly DependencyProperty WatermarkContentProperty =
            DependencyProperty.Register("WatermarkContent", typeof(object), typeof(RadWatermarkTextBox), new PropertyMetadata(null));

        public object WatermarkContent
        {
            get { return GetValue(WatermarkContentProperty); }
            set { SetValue(WatermarkContentProperty, value); }
        }
    }

    public class RadListBox : Telerik.Windows.Controls.Primitives.ItemsControlSelector
    {
        public static readonly DependencyProperty DragDropBehaviorProperty =
            DependencyProperty.Register("DragDropBehavior", typeof(ListBoxDragDropBehavior), typeof(RadListBox), new PropertyMetadata(null));

        public ListBoxDragDropBehavior DragDropBehavior
        {
            get { return (ListBoxDragDropBehavior)GetValue(DragDropBehaviorProperty); }
            set { SetValue(DragDropBehaviorProperty, value); }
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new RadListBoxItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is RadListBoxItem;
        }
    }

    public class RadListBoxItem : ListBoxItem
    {
    }

    public enum FluidContentControlState
    {
        Small,
        Normal,
        Large
    }

    /// <summary>Shows SmallContent, Content or LargeContent according to State.</summary>
    public class RadFluidContentControl : ContentControl
    {
        public static readonly DependencyProperty StateProperty = DependencyProperty.Register(
            "State", typeof(FluidContentControlState), typeof(RadFluidContentControl), new PropertyMetadata(FluidContentControlState.Normal));

        public static readonly DependencyProperty SmallContentProperty =
            DependencyProperty.Register("SmallContent", typeof(object), typeof(RadFluidContentControl), new PropertyMetadata(null));

        public static readonly DependencyProperty LargeContentProperty =
            DependencyProperty.Register("LargeContent", typeof(object), typeof(RadFluidContentControl), new PropertyMetadata(null));

        public FluidContentControlState State
        {
            get { return (FluidContentControlState)GetValue(StateProperty); }
            set { SetValue(StateProperty, value); }
        }

        public object SmallContent
        {
            get { return GetValue(SmallContentProperty); }
            set { SetValue(SmallContentProperty, value); }
        }

        public object LargeContent
        {
            get { return GetValue(LargeContentProperty); }
            set { SetValue(LargeContentProperty, value); }
        }
    }

    /// <summary>Gives the texts the controls show; a subclass may replace any of them.</summary>
    public class LocalizationManager
    {
        private static LocalizationManager _manager = new LocalizationManager();

        public static LocalizationManager Manager
        {
            get { return _manager; }
            set { _manager = value ?? new LocalizationManager(); }
        }

        public virtual string GetStringOverride(string key)
        {
            return null;
        }

        public static string GetString(string key)
        {
            return Manager.GetStringOverride(key) ?? key;
        }
    }
}

namespace Telerik.Windows.Controls.Primitives
{
    using System.Collections;

    /// <summary>A list box with a helper that selects given items.</summary>
    public class ItemsControlSelector : ListBox
    {
        private SelectionHelper _selectionHelper;

        public SelectionHelper SelectionHelper { get { return _selectionHelper ?? (_selectionHelper = new SelectionHelper(this)); } }
    }

    public class SelectionHelper
    {
        private readonly ListBox _owner;

        public SelectionHelper(ListBox owner)
        {
            _owner = owner;
        }

        /// <summary>Adds the given items to the selection (the first one only where a single item may be selected).</summary>
        public void SelectItems(IEnumerable items)
        {
            if (items == null) return;
            foreach (var item in items)
            {
                if (_owner.SelectionMode == SelectionMode.Single)
                {
                    _owner.SelectedItem = item;
                    return;
                }
                if (!_owner.SelectedItems.Contains(item)) _owner.SelectedItems.Add(item);
            }
        }
    }
}

namespace Telerik.Windows.Controls.MaskedInput
{
    /// <summary>Where a masked input box puts the caret when it gets focus.</summary>
    public enum SelectionOnFocus
    {
        Unchanged,
        SelectAll,
        CaretToBeginning,
        CaretToEnd
    }
}
