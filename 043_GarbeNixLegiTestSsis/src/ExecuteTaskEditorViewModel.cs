namespace GarbeNix.LegiTest.Ssis
{
  using System;
  using System.Collections.Generic;
  using System.Collections.ObjectModel;
  using System.ComponentModel.Composition;
  using System.Linq;
  using System.Threading.Tasks;
  using GalaSoft.MvvmLight.Command;
  using GarbeNix.Common.Helper;
  using GarbeNix.LegiTest.Contracts.Core;
  using GarbeNix.LegiTest.Core;
  using GarbeNix.LegiTest.Core.Properties;
  using GarbeNix.UI.Dialog;
  using GarbeNix.UI.Helper;
  using Strings = GarbeNix.LegiTest.Core.Properties.Strings;

  /// <summary>Defines the actions needed to change the selected properties for an action accessing an SSIS container</summary>
  public class ExecuteTaskEditorViewModel : MessengerViewModel
  {
    /// <summary>The edited action</summary>
    private ExecuteTaskAction _element;

    /// <summary>Initializes a new instance of the <see cref="ExecuteTaskEditorViewModel"/> class.</summary>
    /// <param name="token">The token.</param>
    /// <param name="dispatcher">The dispatcher.</param>
    /// <param name="dialogProvider">The dialog provider.</param>
    public ExecuteTaskEditorViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider)
      : base(token, dispatcher, dialogProvider)
    {
      this.RootItems = new ObservableCollection<SsisItem>();
      this.SelectablePackages = new ObservableCollection<ITestResource>();

      // The command can only run once an action has been set through SetElement.
      this.RefreshCommand = new RelayCommand(this.Refresh, () => this._element != null);
    }

    /// <summary>Gets the refresh command.</summary>
    /// <value>The refresh command.</value>
    public RelayCommand RefreshCommand { get; private set; }

    /// <summary>Refreshes this instance.</summary>
    private void Refresh()
    {
      // IsBusy is set on the calling thread before the background task starts, so the busy state
      // shows at once; RefreshMetaData clears it when it finishes.
      this.IsBusy = true;
      Task.Factory.StartNew(this.RefreshMetaData);
    }

    /// <summary>Refreshes the meta data.</summary>
    private void RefreshMetaData()
    {
      try
      {
        if (this._element == null)
        {
          return;
        }

        // The slow metadata reload stays on this worker thread; only what the view binds is
        // dispatched.
        this._element.RefreshMetadata();

        // All collection and selection changes run through Dispatch because the bound
        // ObservableCollections and properties must change on the dispatcher thread, not the
        // worker thread that runs this method.
        this.Dispatch(() =>
        {
          // The current package key and tree path are captured before the lists are cleared, so
          // the same selection can be restored afterwards; with nothing selected, the empty string
          // is used for the match.
          var selectedPackageKey = this.SelectedPackage != null ? this.SelectedPackage.ResourceKey : string.Empty;
          var selectedTreeItemPath = this.SelectedTreeItem != null ? this.SelectedTreeItem.Path : string.Empty;

          this.SelectablePackages.Clear();

          this._element.GetAvailableTestResources()
            .Where(x => x.TypeName == typeof(PackageHolder).FullName)
            .Each(this.SelectablePackages.Add);

          // Setting SelectedPackage clears RootItems and raises CommitRequired; if the previous
          // package is gone, the selection becomes null.
          this.SelectedPackage = this.SelectablePackages.FirstOrDefault(x => x.ResourceKey == selectedPackageKey);

          var structure = this._element.Structure;
          if (structure != null)
          {
            this.RootItems.Clear();
            this.RootItems.Add(structure);

            // Paths are matched case-insensitively, in the same way as in SetElement.
            var selectedItem = structure.Flatten(x => x.Children).FirstOrDefault(x => string.Equals(x.Path, selectedTreeItemPath, StringComparison.OrdinalIgnoreCase));
            if (selectedItem != null)
            {
              // Every ancestor of the selected item is expanded, up to the root, so the item is
              // visible in the tree.
              for (var item = selectedItem; item != null; item = item.Parent)
              {
                item.ShouldBeExpanded = true;
              }
            }
            else
            {
              this.DialogProvider.ShowInfo(
                Strings.ExecuteTaskEditorViewModel_RefreshMetaData_Missing_Task,
                Strings.ExecuteTaskEditorViewModel_RefreshMetaData_The_selected_task_is_no_longer_present_in_this_package_);
            }

            // If the task is not found, this clears the selection, but TaskReference on the action
            // keeps its old value, because the setter only writes through non-null items.
            this.SelectedTreeItem = selectedItem;
          }

          // This is invoked without a null check, so a handler must be attached before a refresh
          // runs, or it throws here.
          this.RefreshedHandler.Invoke(this, new ExecuteTaskEditorRefreshedEventArgs(this.SelectedTreeItem));
        });
      }
      catch (Exception ex)
      {
        // The error dialog is dispatched because this catch block runs on the worker thread.
        this.Dispatch(() => this.DialogProvider.ShowException(ex, "Refresh Metadata", false, this.GetType().Assembly));
      }
      finally
      {
        // This runs whether the refresh succeeded or failed, so the timestamp and busy state are
        // always updated.
        this.RaisePropertyChanged("LastRefreshed");
        this.Dispatch(() => { this.IsBusy = false; });
      }
    }

    /// <summary>Gets or sets the refreshed handler.</summary>
    /// <value>The refreshed handler.</value>
    public EventHandler<ExecuteTaskEditorRefreshedEventArgs> RefreshedHandler;

    /// <summary>List of selectable packages</summary>
    public ObservableCollection<ITestResource> SelectablePackages { get; private set; }

    /// <summary>List of trees presented</summary>
    public ObservableCollection<SsisItem> RootItems { get; private set; }

    /// <summary>property name</summary>
    private const string ResourceKeyPropertyName = "ResourceKey";

    /// <summary>the target resource key</summary>
    private string _resourceKey;

    /// <summary>
    /// ResourceKey to use when doing a test configuration run
    /// </summary>
    public string ResourceKey
    {
      get
      {
        return this._resourceKey;
      }

      set
      {
        if (this._resourceKey == value)
        {
          return;
        }

        this._resourceKey = value;
        if (this._element != null)
        {
          // The value is only written through once an action is attached; while SetElement is
          // loading, _element is still null, so the loaded values are not written back.
          this._element.TargetResourceKey = this._resourceKey;
        }

        /* notify data changed */
        this.CommitRequired.Raise(this);

        // Update bindings, no broadcast
        this.RaisePropertyChanged(ResourceKeyPropertyName);
      }
    }

    /// <summary>property name</summary>
    private const string SelectedPackagePropertyName = "SelectedPackage";

    /// <summary>the selected object</summary>
    private ITestResource _selectedPackage;

    /// <summary>
    /// key to the selected package
    /// </summary>
    public ITestResource SelectedPackage
    {
      get
      {
        return this._selectedPackage;
      }

      set
      {
        // A reference comparison is used, so assigning the same resource again does nothing.
        if (this._selectedPackage == value)
        {
          return;
        }

        this._selectedPackage = value;

        /* raise property change */
        this.RaisePropertyChanged(SelectedPackagePropertyName);

        /* update service object */
        this.RootItems.Clear();
        if (this._element != null)
        {
          if (this._selectedPackage != null)
          {
            // A null package leaves PackageHolderKey unchanged, but the tree is still reloaded
            // from the action's Structure.
            this._element.PackageHolderKey = this._selectedPackage.ResourceKey;
          }

          var tsi = this._element.Structure;
          if (tsi != null)
          {
            this.RootItems.Add(tsi);
          }
        }

        // notify data changed
        this.CommitRequired.Raise(this);
      }
    }

    /// <summary>property name</summary>
    private const string FailOnTaskFailurePropertyName = "FailOnTaskFailure";

    /// <summary>fail if ExecuteTask returns failure</summary>
    private bool _failOnTaskFailure;

    /// <summary>
    /// determines if the test fails if the ExecuteTask returns failure
    /// </summary>
    public bool FailOnTaskFailure
    {
      get
      {
        return this._failOnTaskFailure;
      }

      set
      {
        if (this._failOnTaskFailure == value)
        {
          return;
        }

        this._failOnTaskFailure = value;
        if (this._element != null)
        {
          this._element.FailOnTaskFailure = this._failOnTaskFailure;
        }

        /* notify data changed */
        this.CommitRequired.Raise(this);

        // Update bindings, no broadcast
        this.RaisePropertyChanged(FailOnTaskFailurePropertyName);
      }
    }

    /// <summary>property name</summary>
    private const string SelectedTreeItemPropertyName = "SelectedTreeItem";

    /// <summary>The selected object</summary>
    private SsisItem _selectedTreeItem;

    /// <summary>
    /// key to the selected package item
    /// </summary>
    public SsisItem SelectedTreeItem
    {
      get
      {
        return this._selectedTreeItem;
      }

      set
      {
        if (this._selectedTreeItem == value)
        {
          return;
        }

        this._selectedTreeItem = value;

        /* update service object */
        if ((this._element != null) && (this._selectedTreeItem != null) &&
            ((this._selectedTreeItem.ItemType == SsisItemType.Container) ||
             (this._selectedTreeItem.ItemType == SsisItemType.Task)))
        {
          this._element.TaskReference = this._selectedTreeItem.Path;
        }

        /* notify data changed */
        this.CommitRequired.Raise(this);

        // Update bindings, no broadcast
        this.RaisePropertyChanged(SelectedTreeItemPropertyName);
      }
    }

    /// <summary>
    /// Gets the last refreshed.
    /// </summary>
    /// <value>The last refreshed.</value>
    public string LastRefreshed
    {
      get
      {
        if (this._element == null || !this._element.LastRefreshed.HasValue)
        {
          return "N/A";
        }

        // The stored time is converted to local time and formatted with the short "g" pattern, for
        // example 3/5/2014 2:07 PM.
        return this._element.LastRefreshed.Value.ToLocalTime().ToString("g");
      }
    }

    /// <summary>true if busy</summary>
    private bool _isBusy;

    /// <summary>
    /// Determines if action is performing a metadata query
    /// </summary>
    public bool IsBusy
    {
      get
      {
        return this._isBusy;
      }

      set
      {
        if (this._isBusy == value)
        {
          return;
        }

        this._isBusy = value;
        this.RaisePropertyChanged("IsBusy");
      }
    }

    /// <summary>Sets the element.</summary>
    /// <param name="element">The element.</param>
    public void SetElement(ExecuteTaskAction element)
    {
      // _element is cleared first so the property setters below only update the view and do not
      // write back into the action being loaded.
      this.SelectablePackages.Clear();
      this._element = null;
      if (element != null)
      {
        // Resources are only listed for an action that belongs to a test or a group; otherwise the
        // lists stay empty.
        if (element.OwningTest != null || element.OwningGroup != null)
        {
          element.GetAvailableTestResources()
            .Where(x => x.TypeName == typeof(PackageHolder).FullName)
            .Each(this.SelectablePackages.Add);

          this.SelectedPackage = this.SelectablePackages.FirstOrDefault(x => x.ResourceKey == element.PackageHolderKey);
          this.ResourceKey = element.TargetResourceKey;
          this.FailOnTaskFailure = element.FailOnTaskFailure;
          var structure = element.Structure;
          if (structure != null)
          {
            this.RootItems.Clear();
            this.RootItems.Add(structure);

            // Expand all containing branches
            var taskItem = structure.Flatten(x => x.Children).FirstOrDefault(x => string.Equals(x.Path, element.TaskReference, StringComparison.OrdinalIgnoreCase));
            // If TaskReference matches no item, taskItem is null and nothing is expanded or
            // selected.
            for (var item = taskItem; item != null; item = item.Parent)
            {
              item.ShouldBeExpanded = true;
            }

            this.SelectedTreeItem = taskItem;
          }
        }
      }

      // The action is attached only after all properties are loaded, which keeps the load from
      // raising writes into it.
      this._element = element;
      this.RaisePropertyChanged("LastRefreshed");
    }

    /// <summary>The commit required</summary>
    public event EventHandler<EventArgs> CommitRequired;
  }
}
