/*
 * Backs a dialog in which the user picks exception types, optionally including derived types, from
 * a type tree, a recent-selection list or a text search. The constructor copies the configured
 * types into CheckedTypes, and Initialize must run next to build the tree, check the configured
 * entries and load the recent list. CheckedTypes is the selection shared by all three views;
 * switching Source re-applies it to the view being shown. Ok adds each checked type to the recent
 * store, saves the store and sets DialogResult to true. OkCommand is only enabled while the
 * selection or the derived-types flag differs from its starting value.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Media;
using GalaSoft.MvvmLight.Command;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Wrappers;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using TypeHelper = GarbeNix.LegiTest.Core.Helper.TypeHelper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
	[ComVisible(false)]
	public class ExceptionSelectorDialogViewModel : MessengerViewModel
	{
		#region Constants and Fields
		private const string SourcePropertyName = "Source";
		private const string SelectedItemPropertyName = "SelectedItem";
		private const string OkValidPropertyName = "OkValid";
		private const string RecentExceptionTypesFileName = "RecentExceptionTypes.xml";
		private const string SearchTextPropertyName = "SearchText";


		/// <summary>
		/// Starting selection; kept unchanged as the baseline for OkValid and for pre-checking
		/// recent items.
		/// </summary>
		private readonly IList<Type> _selectedTypes;
		private readonly ICollection<TreeItem> _selectedItems;
		private readonly bool _includeDerivedTypesInitial;
		private bool _includeDerivedTypes;
		private TreeItem _selectedItem;
		private bool? _dialogResult;
		/// <summary>
		/// Exception-assignable types found per assembly; filled by LoadTreeItems and read by
		/// FindDerivedTypes and UpdateSearchItems.
		/// </summary>
		private readonly Dictionary<Assembly, IList<Type>> _assemblyTypes;
		private ExceptionSelectorSource _source;
		private readonly RecentExceptionStore _recentExceptionList;
		private string _searchText;
		/// <summary>
		/// Last source other than Search, restored when the search text is cleared.
		/// </summary>
		private ExceptionSelectorSource _lastKnownSource;
		#endregion

		#region Properties
		public ObservableCollection<TreeItem> RootItems { get; }

		public ObservableCollection<TypeItem> RecentItems { get; }
        public ObservableCollection<TypeItem> SearchItems { get; }
		public string Title { get; private set; }

		public string Prompt { get; private set; }

		public string SearchText
		{
			get => _searchText;

			set
			{
				if (_searchText == value)
				{
					return;
				}
				_searchText = value;
				RaisePropertyChanged(SearchTextPropertyName);
			    // Typing switches to the Search view; clearing the text goes back, e.g. from
			    // ExceptionTree, typing "Arg" gives Search and deleting it gives ExceptionTree
			    // again.
			    Source = SearchText.Length < 1 ? _lastKnownSource : ExceptionSelectorSource.Search;
                UpdateSearchItems();
            }
		}

		public bool IncludeDerivedTypes
		{
			get => _includeDerivedTypes;

			set
			{
				if (value == _includeDerivedTypes)
				{
					return;
				}
				_includeDerivedTypes = value;
				RaisePropertyChanged("IncludeDerivedTypes");
				// OkValid compares this flag with its starting value, so the command state must be
				// re-evaluated.
				OkCommand.RaiseCanExecuteChanged();
			}
		}

		public ExceptionSelectorSource Source
		{
			get => _source;

			set
			{
				if (_source == value)
				{
					return;
				}
				_source = value;
				RaisePropertyChanged(SourcePropertyName);
				// Re-applies CheckedTypes to the view now shown, so checks made in another view
				// appear. The Search case returns first so _lastKnownSource never becomes Search.
				SynchronizeCheckedItems();
				if (Source == ExceptionSelectorSource.Search)
				{
					return;
				}
				_lastKnownSource = Source;
			}
		}


		public TreeItem SelectedItem
		{
			get => _selectedItem;

			set
			{
				if (_selectedItem == value)
				{
					return;
				}
				_selectedItem = value;
				RaisePropertyChanged(SelectedItemPropertyName);
			}
		}

		/// <summary>
		/// The live selection, shared by the tree, recent and search views.
		/// </summary>
		public IList<Type> CheckedTypes { get; }
		#endregion

		#region Commands
		public RelayCommand<ExceptionSelectorSource> ChangeSourceCommand { get; private set; }

		public RelayCommand OkCommand { get; }

		public RelayCommand CancelCommand { get; private set; }

		[Localizable(false)]
		public bool? DialogResult
		{
			get => _dialogResult;
            private set
			{
				if (_dialogResult == value)
				{
					return;
				}
				_dialogResult = value;
				RaisePropertyChanged("DialogResult");
			}
		}
		#endregion

		#region Constructors and Destructors
		public ExceptionSelectorDialogViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ITestElementErrorConfiguration errorConfiguration, string title, string prompt) : base(token, dispatcher, dialogProvider)
		{
			if (errorConfiguration == null)
			{
				throw new ArgumentNullException("errorConfiguration");
			}
			if (string.IsNullOrWhiteSpace(title))
			{
				throw new ArgumentNullException("title");
			}
			if (string.IsNullOrWhiteSpace(prompt))
			{
				throw new ArgumentNullException("prompt");
			}
			_selectedItems = new List<TreeItem>();
            _assemblyTypes = new Dictionary<Assembly, IList<Type>>();
            // ToList builds a new list, so later edits here leave the configuration's collection
            // alone; a null collection counts as empty.
            _selectedTypes = errorConfiguration.ExpectedExceptionTypes == null ? new List<Type>() : errorConfiguration.ExpectedExceptionTypes.ToList();
			_includeDerivedTypes = _includeDerivedTypesInitial = errorConfiguration.IncludeDerivedTypes;
			var filePath = Path.Combine(CoreStorageProvider.Path, RecentExceptionTypesFileName);
			_recentExceptionList = new RecentExceptionStore(filePath);

			Title = title;
			Prompt = string.IsNullOrEmpty(prompt) ? null : prompt;
			RootItems = new ObservableCollection<TreeItem>();
			RecentItems = new ObservableCollection<TypeItem>();
		    SearchItems = new ObservableCollection<TypeItem>();

			CheckedTypes = new List<Type>(_selectedTypes);

			ChangeSourceCommand = new RelayCommand<ExceptionSelectorSource>(x => Source = x);
			// OkValid serves as CanExecute, so Ok stays disabled until something differs from the
			// start.
			OkCommand = new RelayCommand(Ok, OkValid);
			CancelCommand = new RelayCommand(Cancel);
		}
		#endregion

		#region Public Methods

		/// <summary>
		/// The tree must exist before the configured types can be checked in it. The change
		/// handlers are attached after loading, so the initial fill raises nothing, and one
		/// explicit raise follows.
		/// </summary>
		public void Initialize()
		{
			LoadTreeItems();
			CheckInitialTreeItems();
			LoadRecentItems();
			RootItems.CollectionChanged += delegate { OkCommand.RaiseCanExecuteChanged(); };
			RecentItems.CollectionChanged += delegate { OkCommand.RaiseCanExecuteChanged(); };
			OkCommand.RaiseCanExecuteChanged();
		}

		public void LoadTreeItems()
		{
			// Keeps loaded assemblies whose names start with one of the prefixes, ignoring case,
			// then adds the assemblies of ElementManager.TestExceptions not already listed.
			var assemblies = AppDomain.CurrentDomain.GetAssemblies()
				.Where(x => TypeHelper.LegiTestExceptionAssemblyNamePrefixes.Any(y => x.GetName().Name.StartsWith(y, StringComparison.OrdinalIgnoreCase))).ToList();
			assemblies.AddRange(ElementManager.TestExceptions.Select(x => x.Assembly).Except(assemblies).ToList());
			var exceptionType = typeof(Exception);
			var derivedTypes = new List<TreeItem>();
			if (assemblies.Any())
			{
				assemblies.Each(assembly =>
				{
					IList<Type> types;
					try
					{
						types = assembly.GetTypes().Where(x => exceptionType.IsAssignableFrom(x)).ToList();
					}
					catch (ReflectionTypeLoadException exception)
					{
						// On partial load failure, Types holds null for each type that failed, so
						// only the loaded ones are kept.
						types = exception.Types.Where(x => x != null && exceptionType.IsAssignableFrom(x)).ToList();
					}
					// Assemblies without exception types are not registered and so appear neither
					// in the tree nor in search.
					if (!types.Any())
					{
						return;
					}
					_assemblyTypes.AddIfNotExists(assembly, types);
					// Only types whose BaseType is exactly Exception start a branch, and deeper
					// levels are searched within the same assembly.
					FindDerivedTypes(assembly, exceptionType).Each(derivedTypes.Add);
				});
			}
		    // System.Exception is the single root and starts expanded.
		    var exceptionTreeItem = BuildTreeItem(exceptionType.Assembly, exceptionType, derivedTypes, true);
			RootItems.Add(exceptionTreeItem);
		}

		/// <summary>
		/// Adds or removes a single type; repeated calls do nothing and raise no notification, so
		/// CheckedTypes holds no duplicates.
		/// </summary>
		public void UpdateCheckedTypes(Type type, bool isChecked)
		{
			if (type == null)
			{
				throw new ArgumentNullException("type");
			}
			if (isChecked)
			{
				if (CheckedTypes.Contains(type))
				{
					return;
				}
				CheckedTypes.Add(type);
			}
			else
			{
				if (!CheckedTypes.Contains(type))
				{
					return;
				}
				CheckedTypes.Remove(type);
			}
			OkCommand.RaiseCanExecuteChanged();
		}

		/// <summary>
		/// Rebuilds the selection from the checked entries of the current view; in Search mode
		/// CheckedTypes is left as it is.
		/// </summary>
		public void UpdateCheckedTypes()
	    {
            var checkedTypes = new List<Type>();
		    switch (Source)
		    {
                case ExceptionSelectorSource.ExceptionTree:
		            // Checked but disabled nodes and nodes without a Type item are ignored.
		            checkedTypes.AddRange(RootItems.SelectMany(x => x.Flatten(i => i.Children)).Where(x => x.IsChecked && x.IsEnabled).Select(x => x.Item as Type).Where(x => x != null));
		            break;
                case ExceptionSelectorSource.RecentSelection:
		            checkedTypes.AddRange(RecentItems.Where(x => x.IsChecked).Select(x => x.Item));
                    break;
                case ExceptionSelectorSource.Search:
		            return;
		    }
		    // Replaces the whole selection, so a type checked only in another view is dropped,
		    // e.g. recent {A} and tree {B} in tree mode yields {B}.
		    CheckedTypes.Clear();
            checkedTypes.Each(CheckedTypes.Add);
			OkCommand.RaiseCanExecuteChanged();
		}

		private void SynchronizeCheckedItems()
		{
		    switch (Source)
		    {
                case ExceptionSelectorSource.ExceptionTree:
		            RootItems.SelectMany(x => x.Flatten(i => i.Children)).Each(
		                treeItem =>
		                {
		                    if (!(treeItem.Item is Type type))
		                    {
		                        return;
		                    }
		                    treeItem.IsChecked = CheckedTypes.Contains(type);

		                });
		            break;
                case ExceptionSelectorSource.RecentSelection:
		            RecentItems.Each(x => x.IsChecked = CheckedTypes.Contains(x.Item));
		            break;
                case ExceptionSelectorSource.Search:
                    return;
            }
		}

		public void Cancel()
		{
			DialogResult = false;
		}

		public void Ok()
		{
			// The store is saved before DialogResult is set, so the recent list is written before
			// the result is reported.
			CheckedTypes.Each(_recentExceptionList.AddToList);
			_recentExceptionList.Save();
			DialogResult = true;
		}

		
		#endregion

		#region Methods
		/// <summary>
		/// Checks the configured types in the tree. When derived types are included, the direct
		/// children of every checked node are disabled and later ignored by UpdateCheckedTypes.
		/// </summary>
		private void CheckInitialTreeItems()
		{
		    CheckTreeItemsOfTypes(RootItems, _selectedTypes);
			RootItems.SelectMany(x => x.Flatten(i => i.Children)).Where(x => x.IsChecked).Each(x =>
			{
				_selectedItems.Add(x);
				if (!IncludeDerivedTypes)
				{
					return;
				}
				x.Children.Each(y => y.SetIsEnabled(false));
			});
			CommitSelected();
		}

		private static void CheckTreeItemsOfTypes(IList<TreeItem> items, ICollection<Type> types)
		{
			if (items == null)
			{
				throw new ArgumentNullException("items");
			}
			if (types == null)
			{
				throw new ArgumentNullException("types");
			}
			foreach (var item in items)
			{
				// Children are visited first; a parent is checked only when its own type is
				// listed.
				CheckTreeItemsOfTypes(item.Children, types);
				var type = item.Item as Type;
				if (type == null || !types.Contains(type))
				{
					continue;
				}
				item.IsChecked = true;
				// Checked entries are expanded.
				item.ExpandItem();
			}
		}

		private void LoadRecentItems()
		{
			_recentExceptionList.Load();
			// Null entries are skipped; an item starts checked when it was in the configured
			// selection, and the list is ordered by Text.
			_recentExceptionList.Where(x => x != null).Select(x =>
			{
				return new TypeItem(x) { IsChecked = _selectedTypes.Contains(x) };
			}).OrderBy(x => x.Text).Each(RecentItems.Add);
		}

		private bool OkValid()
		{
			// True when the flag changed or either set has a type the other lacks; e.g. start {A},
			// now {A,B} gives true, while {A} with the same flag gives false. Order is ignored.
			return _includeDerivedTypesInitial != _includeDerivedTypes || CheckedTypes.Any(x => !_selectedTypes.Contains(x)) ||
				   _selectedTypes.Any(x => !CheckedTypes.Contains(x));
		}

		/// <summary>
		/// Rebuilds _selectedItems from every checked tree node.
		/// </summary>
		private void CommitSelected()
		{
			_selectedItems.Clear();
			RootItems.SelectMany(x => x.Flatten(i => i.Children)).Where(x => x.IsChecked).Each(_selectedItems.Add);
			RaisePropertyChanged(OkValidPropertyName);
		}

		/// <summary>
		/// Lazy recursion over one assembly; nothing is yielded for an assembly that was not
		/// registered.
		/// </summary>
		private IEnumerable<TreeItem> FindDerivedTypes(Assembly assembly, Type type)
		{
			if (_assemblyTypes.ContainsKey(assembly))
			{
				// Matching on the exact BaseType places each type once, under its direct base.
				var childTypes = _assemblyTypes[assembly].Where(x => x.BaseType == type);
				foreach (var childType in childTypes)
				{
					yield return BuildTreeItem(assembly, childType, FindDerivedTypes(assembly, childType), false);
				}
			}
		}

		private void UpdateSearchItems()
		{
		    SearchItems.Clear();
            // New items are built on every call, with check state taken from CheckedTypes so
            // results match the current selection.
            _assemblyTypes.Values.SelectMany(x => x).Select(x => new TypeItem(x)).Where(x => x.Matches(SearchText)).Each(x =>
                {
                    if (CheckedTypes.Contains(x.Item))
                    {
                        x.IsChecked = true;
                    }
                    SearchItems.Add(x);
                });
		}

		private static TreeItem BuildTreeItem(Assembly assembly, Type type, IEnumerable<TreeItem> children, bool isExpanded)
		{
			// Strips "." plus the type name from the full name, e.g. "Foo.Bar.MyException" gives
			// "Foo.Bar".
			var shortNameSpace = type.FullName.Replace("." + type.Name, string.Empty);
			var name = assembly.GetName();
			// Ordering the children enumerates the lazy FindDerivedTypes sequence, so the subtree
			// is built here, sorted by ItemText.
			var parentTreeItem = new TreeItem(type.Name, type, children.OrderBy(x => x.ItemText),  Geometry.Empty)
			{
				ItemSubtext = string.Format(CultureInfo.CurrentCulture, Strings.ExceptionSelectorDialogViewModel_BuildTreeItem_ItemSubTextFormat, shortNameSpace, name.Name, name.Version),
				IsExpanded = isExpanded
			};
			return parentTreeItem;
		}

		#endregion
	}
}
