/*
 * Drives the filter selection page by building a tree of FilterPageObjectNodeModel roots over
 * either a carbon object or a dynamic node, and sharing one dictionary of existing path filter
 * entries with those models. On OK it builds a new FilterProvider from the tree's filter states.
 * It then adds back any existing path entries the tree never visited, adds the excluded type names
 * as type filters, and sends the result as a message. Back and Cancel only send navigation
 * messages.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using ComparisonDocumentation;
using GalaSoft.MvvmLight.Command;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.Messages;
using GarbeNix.CarbonFramework.UI.WrapperModels;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	public class FilterSelectionPageViewModel : MessengerViewModel
	{
		private readonly IList<string> _excludedTypeNames;
		/// <summary>
		/// Maps each existing path filter entry to a visitable wrapper; the root model receives
		/// this dictionary, and CreateResultingFilter copies over the entries still not marked as
		/// visited.
		/// </summary>
		private readonly IDictionary<PathFilterEntry, VisitablePathFilterEntry> _filterSet;

		public FilterSelectionPageViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, ICarbonObject @object, IList<string> excludedTypeNames, IFilterProvider existingFilterProvider)
			: this(token, dispatcher, dialogProvider, excludedTypeNames, existingFilterProvider)
		{
			if(@object == null)
			{
				throw new ArgumentNullException("object");
			}

			SourceTree = new ObservableCollection<FilterPageObjectNodeModel>(new[] { new FilterPageObjectNodeModel(@object, _filterSet) });
		}

		public FilterSelectionPageViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, DynamicCarbonObjectNode node, IList<string> excludedTypeNames, IFilterProvider existingFilterProvider)
			: this(token, dispatcher, dialogProvider, excludedTypeNames, existingFilterProvider)
		{
			if(node == null)
			{
				throw new ArgumentNullException("node");
			}

			// This overload also passes the excluded type names, as a set, to the root model.
			SourceTree = new ObservableCollection<FilterPageObjectNodeModel> {new FilterPageObjectNodeModel(node, new HashSet<string>(excludedTypeNames), _filterSet)};
		}

		private FilterSelectionPageViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, IList<string> excludedTypeNames, IFilterProvider existingFilterProvider)
			: base(token, dispatcher, dialogProvider)
		{
            if (excludedTypeNames == null)
            {
                throw new ArgumentNullException("excludedTypeNames");
            }

			_excludedTypeNames = excludedTypeNames;

			// The filter set is built here in the chained constructor, before the public
			// constructors create SourceTree, because they hand it to the root model.
			_filterSet = CreateFilterSet(existingFilterProvider);

			OkCommand = new RelayCommand(CreateResultingFilter);
			CancelCommand = new RelayCommand(Cancel);
			BackCommand = new RelayCommand(Back);
			ClearChildSettingsCommand = new RelayCommand<FilterPageObjectNodeModel>(ClearChildSettings);
		}

		public RelayCommand BackCommand { get; private set; }

		public RelayCommand CancelCommand { get; private set; }

		public RelayCommand<FilterPageObjectNodeModel> ClearChildSettingsCommand { get; private set; }

		public RelayCommand OkCommand { get; private set; }

		public ObservableCollection<FilterPageObjectNodeModel> SourceTree { get; private set; }

		public override void Cleanup()
		{
			base.Cleanup();

			SourceTree.Each(x => x.Cleanup());
			SourceTree.Clear();
		}

		private static void ClearChildSettings(FilterPageObjectNodeModel obj)
		{
			if (obj != null)
			{
				obj.ClearChildSettings();
			}
		}

		private static IDictionary<PathFilterEntry, VisitablePathFilterEntry> CreateFilterSet(IFilterProvider filterProvider)
		{
			var filterSet = new Dictionary<PathFilterEntry, VisitablePathFilterEntry>();

			if(filterProvider != null)
			{
				// Entries are keyed by themselves, so a duplicate entry in the provider overwrites
				// the earlier wrapper instead of throwing.
				filterProvider.PathFilterEntries.Each(x => filterSet[x] = new VisitablePathFilterEntry(x));
			}

			return filterSet;
		}

		/// <summary>
		/// Walks the model tree depth first and adds an object filter for each node marked Excluded
		/// or Included, keyed by its parent object's path (null for a root) and its own name; nodes
		/// in any other state add nothing themselves, but their children are still visited.
		/// </summary>
		private static void SeedFilterProvider(IEnumerable<FilterPageObjectNodeModel> source, IFilterProvider provider)
		{
			foreach (var objectNodeModel in source)
			{
				var carbonObject = objectNodeModel.CarbonObject;

				switch (objectNodeModel.FilterState)
				{
					case FilterState.Excluded:

						provider.AddObjectFilter(carbonObject.ObjectParent != null ? ObjectPathResolver.GetObjectPath(carbonObject.ObjectParent) : null, carbonObject.ObjectName, ExclusionState.Excluded, false);
						break;

					case FilterState.Included:

						provider.AddObjectFilter(carbonObject.ObjectParent != null ? ObjectPathResolver.GetObjectPath(carbonObject.ObjectParent) : null, carbonObject.ObjectName, ExclusionState.Included, false);

						// An included node is reachable only if each ancestor is included or
						// explicit, so ancestors up to the nearest included one are added as
						// IncludedForChild (kept for the path, their other children left out).
						for (var parent = objectNodeModel.Parent; (parent != null) && (parent.FilterState != FilterState.Included); parent = parent.Parent)
						{
							carbonObject = parent.CarbonObject;

							provider.AddObjectFilter(carbonObject.ObjectParent != null ? ObjectPathResolver.GetObjectPath(carbonObject.ObjectParent) : null, carbonObject.ObjectName, ExclusionState.IncludedForChild, false);
						}

						break;
				}

				SeedFilterProvider(objectNodeModel.Children, provider);
			}
		}

		private void Back()
		{
			SendMessage(new ShowTypeSelectionMessage());
		}

		private void Cancel()
		{
			SendMessage(new FilterPageCancelledMessage());
		}

		private void CreateResultingFilter()
		{
			// The result is a fresh provider, not the one passed to the constructor, so everything
			// it should keep has to be added again here.
			var provider = new FilterProvider(Guid.Empty);

			SeedFilterProvider(SourceTree, provider);

			// Existing path entries the tree never visited are carried over with their own
			// exclusion state, so filters the page did not touch are kept.
			foreach(var filterEntry in _filterSet.Values.Where(x => !x.HasBeenVisited))
			{
				provider.AddObjectFilter(filterEntry.ObjectParentPath, filterEntry.ObjectName, filterEntry.ExclusionState, false);
			}

            // Excluded types are added as type filters of this session.
            _excludedTypeNames.Each(x => provider.AddObjectFilter(x, false));

			SendMessage(new FilterProviderHolder(provider));
		}
	}
}
