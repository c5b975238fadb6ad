// The SSIS tree and task controls and the progress context that ExecuteTaskEditor.xaml names; no part declares
// them, so they are compiled here (in the namespaces the XAML uses) and the XAML's namespaces point at this assembly.
using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Telerik.Windows.Controls;

namespace GarbeNix.UI.Sql.Controls.SsisControls.TreeViewControls
{
   /// <summary>
   /// Tree of SSIS items; ItemFilter holds the filter text the items are shown for.
   /// </summary>
   public class SsisTreeView : RadTreeView
   {
      public static readonly DependencyProperty ItemFilterProperty =
         DependencyProperty.Register("ItemFilter", typeof(string), typeof(SsisTreeView), new PropertyMetadata(null));

      public string ItemFilter
      {
         get { return (string)GetValue(ItemFilterProperty); }
         set { SetValue(ItemFilterProperty, value); }
      }

      protected override DependencyObject GetContainerForItemOverride()
      {
         return new SsisTreeViewItem();
      }
   }

   /// <summary>
   /// Item of <see cref="SsisTreeView"/>: expands its children when loaded if asked, and shows an icon template.
   /// </summary>
   public class SsisTreeViewItem : RadTreeViewItem
   {
      public static readonly DependencyProperty ExpandChildrenOnLoadProperty =
         DependencyProperty.Register("ExpandChildrenOnLoad", typeof(bool), typeof(SsisTreeViewItem), new PropertyMetadata(false));

      public static readonly DependencyProperty ItemIconTemplateProperty =
         DependencyProperty.Register("ItemIconTemplate", typeof(DataTemplate), typeof(SsisTreeViewItem), new PropertyMetadata(null));

      public SsisTreeViewItem()
      {
         Loaded += (s, e) => { if (ExpandChildrenOnLoad) IsExpanded = true; };
      }

      public bool ExpandChildrenOnLoad
      {
         get { return (bool)GetValue(ExpandChildrenOnLoadProperty); }
         set { SetValue(ExpandChildrenOnLoadProperty, value); }
      }

      public DataTemplate ItemIconTemplate
      {
         get { return (DataTemplate)GetValue(ItemIconTemplateProperty); }
         set { SetValue(ItemIconTemplateProperty, value); }
      }
   }
}

namespace GarbeNix.LegiTest.Contracts.Core.Controls.SsisControls
{
   /// <summary>
   /// Shows the executable tasks and property access items of the selected SSIS structure item.
   /// </summary>
   public class SsisTasksControl : ContentControl
   {
      public static readonly DependencyProperty AvailableExecuteTasksProperty = Register("AvailableExecuteTasks", typeof(object));
      public static readonly DependencyProperty PropertyAccessItemsProperty = Register("PropertyAccessItems", typeof(IEnumerable));
      public static readonly DependencyProperty StructureItemProperty = Register("StructureItem", typeof(object));
      public static readonly DependencyProperty CanEditProperty = Register("CanEdit", typeof(bool));
      public static readonly DependencyProperty LastRefreshedProperty = Register("LastRefreshed", typeof(string));
      public static readonly DependencyProperty RefreshCommandProperty = Register("RefreshCommand", typeof(ICommand));

      private static DependencyProperty Register(string name, Type type)
      {
         return DependencyProperty.Register(name, type, typeof(SsisTasksControl),
            new FrameworkPropertyMetadata(type.IsValueType ? Activator.CreateInstance(type) : null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
               (d, e) => { if (e.Property.Name == "StructureItem") ((SsisTasksControl)d).Content = e.NewValue; }));
      }

      public object AvailableExecuteTasks { get { return GetValue(AvailableExecuteTasksProperty); } set { SetValue(AvailableExecuteTasksProperty, value); } }
      public IEnumerable PropertyAccessItems { get { return (IEnumerable)GetValue(PropertyAccessItemsProperty); } set { SetValue(PropertyAccessItemsProperty, value); } }
      public object StructureItem { get { return GetValue(StructureItemProperty); } set { SetValue(StructureItemProperty, value); } }
      public bool CanEdit { get { return (bool)GetValue(CanEditProperty); } set { SetValue(CanEditProperty, value); } }
      public string LastRefreshed { get { return (string)GetValue(LastRefreshedProperty); } set { SetValue(LastRefreshedProperty, value); } }
      public ICommand RefreshCommand { get { return (ICommand)GetValue(RefreshCommandProperty); } set { SetValue(RefreshCommandProperty, value); } }
   }
}

namespace GarbeNix.CarbonFramework.Common.LegiTest
{
   /// <summary>
   /// Progress of a running read, shown in the tree while it loads; Cancel raises <see cref="Cancelled"/>.
   /// </summary>
   public class ProgressDataContext : ViewModelBase
   {
      private int _progress;

      public ProgressDataContext()
      {
         CancelCommand = new RelayCommand(() => Cancelled?.Invoke(this, EventArgs.Empty));
      }

      public event EventHandler Cancelled;

      public int Progress
      {
         get { return _progress; }
         set { Set(ref _progress, value); }
      }

      public RelayCommand CancelCommand { get; private set; }
   }
}
