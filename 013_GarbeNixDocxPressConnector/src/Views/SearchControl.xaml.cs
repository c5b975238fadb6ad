using System;
using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.DocxPressConnector.Helper;
using GarbeNix.DocxPressConnector.Messages;
using GarbeNix.DocxPressConnector.TransferObjects;
using GarbeNix.DocxPressConnector.ViewModels;
using GarbeNix.UI.Helper;

namespace GarbeNix.DocxPressConnector.Views
{
    /// <summary>
    /// The search view. SelectedItem mirrors the view model's selection so a host can bind to it;
    /// a hierarchical search requested on the view's token runs in this view.
    /// </summary>
    public partial class SearchControl
    {
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(
            "SelectedItem", typeof(CarbonObjectSearchResultModel), typeof(SearchControl));

        public SearchControl(Guid token, ConnectorConfiguration configuration)
        {
            InitializeComponent();
            DataContext = ViewModel = new SearchControlViewModel(token, new DispatcherWrapper(Dispatcher), new ConnectorDialogProvider(this), configuration);
            ViewModel.PropertyChanged += (sender, e) =>
            {
                if (e.PropertyName == SearchControlViewModel.SelectedItemPropertyName)
                    SelectedItem = ViewModel.SelectedItem;
            };
            Messenger.Default.Register<HierarchicalSearchRequested>(this, token, x => ViewModel.RunHierarchicalSearch(x.SearchTerms));
        }

        public CarbonObjectSearchResultModel SelectedItem
        {
            get { return (CarbonObjectSearchResultModel)GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        public SearchControlViewModel ViewModel { get; private set; }
    }
}
