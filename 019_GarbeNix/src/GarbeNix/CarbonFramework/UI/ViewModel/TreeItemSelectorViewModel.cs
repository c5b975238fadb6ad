/*
 * Drives a tree picker with a single root node. The root is either given directly or built by a
 * browse function that runs on a background task when the view loads. Each root is wrapped in a
 * FilterPageObjectNodeModel that receives the shared _filterSet dictionary. Selecting a node
 * copies its Path into SelectedItemPath, and OK and Cancel only set DialogResult. IsLoading stays
 * true from the start of the background browse until its continuation runs on the captured
 * synchronization context.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

using GarbeNix.Common.Helper;
using GarbeNix.CarbonFramework.UI.WrapperModels;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
  internal class TreeItemSelectorViewModel : MessengerViewModel
  {
    private const string IsLoadingPropertyName = "IsLoading";
    private const string SelectedItemPathPropertyName = "SelectedItemPath";

    /// <summary>
    /// One dictionary instance, passed to every root node built here so those nodes share it.
    /// </summary>
    private readonly IDictionary<PathFilterEntry, VisitablePathFilterEntry> _filterSet
      = new Dictionary<PathFilterEntry, VisitablePathFilterEntry>();

    /// <summary>
    /// Stays null when the object-based constructor is used, which makes ViewLoaded do nothing.
    /// </summary>
    private readonly Func<CarbonBrowseObject> _browser;
    private bool? _dialogResult;
    private bool _isLoading;
    private FilterPageObjectNodeModel _selectedItem;
    private string _selectedItemPath;

    public TreeItemSelectorViewModel(Guid token,
                                     IDispatcher dispatcher,
                                     IExtendedDialogProvider dialogProvider,
                                     ICarbonObject @object)
      : base(token, dispatcher, dialogProvider)
    {
      if (@object == null)
        throw new ArgumentNullException("object");

      OkCommand = new RelayCommand(() => DialogResult = true);
      CancelCommand = new RelayCommand(() => DialogResult = false);

      SourceTree = new ObservableCollection<FilterPageObjectNodeModel>
                   {
                     new FilterPageObjectNodeModel(@object, _filterSet)
                   };
      // The root is selected at once, so SelectedItemPath starts as the root's path.
      SelectedItem = SourceTree.FirstOrDefault();
    }

    public TreeItemSelectorViewModel(Guid token,
                                     IDispatcher dispatcher,
                                     IExtendedDialogProvider dialogProvider,
                                     Func<CarbonBrowseObject> browser)
      : base(token, dispatcher, dialogProvider)
    {
      if (browser == null)
        throw new ArgumentNullException("browser");

      _browser = browser;

      OkCommand = new RelayCommand(() => DialogResult = true);
      CancelCommand = new RelayCommand(() => DialogResult = false);

      // The tree starts empty and is filled by RegisterLoadingFinished after ViewLoaded.
      SourceTree = new ObservableCollection<FilterPageObjectNodeModel>();
    }

    public RelayCommand CancelCommand { get; private set; }

    [Localizable(false)]
    public bool? DialogResult
    {
      get
      {
        return _dialogResult;
      }
      private set
      {
        if (_dialogResult == value)
          return;

        _dialogResult = value;
        RaisePropertyChanged("DialogResult");
      }
    }

    public bool IsLoading
    {
      get
      {
        return _isLoading;
      }
      set
      {
        if (_isLoading == value)
          return;

        _isLoading = value;
        RaisePropertyChanged(IsLoadingPropertyName);
      }
    }

    public RelayCommand OkCommand { get; private set; }

    public FilterPageObjectNodeModel SelectedItem
    {
      get
      {
        return _selectedItem;
      }
      set
      {
        _selectedItem = value;
        // With no node selected the path becomes "/."; only SelectedItemPath raises a change
        // notification, not SelectedItem.
        SelectedItemPath = _selectedItem != null ? _selectedItem.Path : "/.";
      }
    }

    public string SelectedItemPath
    {
      get
      {
        return _selectedItemPath;
      }
      set
      {
        if (_selectedItemPath == value)
          return;

        _selectedItemPath = value;
        RaisePropertyChanged(SelectedItemPathPropertyName);
      }
    }

    public ObservableCollection<FilterPageObjectNodeModel> SourceTree { get; private set; }

    public override void Cleanup()
    {
      base.Cleanup();

      // Every node is cleaned up before the collection is emptied.
      SourceTree.Each(x => x.Cleanup());
      SourceTree.Clear();
    }

    internal void ViewLoaded()
    {
      if (_browser != null)
      {
        IsLoading = true;

        // The continuation is scheduled on the synchronization context current here, so ViewLoaded
        // must be called on a thread that has one, because
        // TaskScheduler.FromCurrentSynchronizationContext throws otherwise.
        Task.Factory.StartNew(() => _browser())
            .ContinueWith(RegisterLoadingFinished, TaskScheduler.FromCurrentSynchronizationContext());
      }
    }

    private void RegisterLoadingFinished(Task<CarbonBrowseObject> obj)
    {
      try
      {
        // Status is checked before Result is read. A faulted or cancelled task, or a null result,
        // leaves the tree empty and the selection unchanged.
        if (obj.Status == TaskStatus.RanToCompletion
            && obj.Result != null)
        {
          SourceTree.Add(new FilterPageObjectNodeModel(obj.Result, _filterSet));
          SelectedItem = SourceTree.FirstOrDefault();
        }
      }
      catch (AggregateException)
      {
      }
      finally
      {
        // IsLoading is cleared whatever the outcome of the browse.
        IsLoading = false;
      }
    }
  }
}
