using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading.Tasks;
using ComparisonDocumentation;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.Messages;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.CarbonFramework.UI.ViewModel
{
	/// <summary>
	/// Drives the filter window: the type selection page, a wait page while the browse tree loads
	/// without the excluded types, then the filter selection page, whose OK gives the result.
	/// </summary>
	public class ProviderFilterWindowViewModel : MessengerViewModel
	{
		private readonly IEnumerable<TypeDescriptor> _availableTypeNames;
		private readonly Func<IList<string>, ICarbonObjectRoot> _browseRootLoader;
		private readonly Func<ISet<string>, DynamicCarbonObjectNode> _dynamicBrowseRootLoader;
		private readonly IFilterProvider _existingFilterProvider;
		private object _currentPage;
		private bool? _dialogResult;

		public ProviderFilterWindowViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, IEnumerable<TypeDescriptor> availableTypeNames,
			Func<IList<string>, ICarbonObjectRoot> browseRootLoader, IFilterProvider existingFilterProvider, string providerName)
			: this(token, dispatcher, dialogProvider, availableTypeNames, existingFilterProvider, providerName)
		{
			if (browseRootLoader == null)
			{
				throw new ArgumentNullException("browseRootLoader");
			}

			_browseRootLoader = browseRootLoader;
		}

		public ProviderFilterWindowViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, IEnumerable<TypeDescriptor> availableTypeNames,
			Func<ISet<string>, DynamicCarbonObjectNode> browseRootLoader, IFilterProvider existingFilterProvider, string providerName)
			: this(token, dispatcher, dialogProvider, availableTypeNames, existingFilterProvider, providerName)
		{
			if (browseRootLoader == null)
			{
				throw new ArgumentNullException("browseRootLoader");
			}

			_dynamicBrowseRootLoader = browseRootLoader;
		}

		private ProviderFilterWindowViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, IEnumerable<TypeDescriptor> availableTypeNames,
			IFilterProvider existingFilterProvider, string providerName)
			: base(token, dispatcher, dialogProvider)
		{
			if (availableTypeNames == null)
			{
				throw new ArgumentNullException("availableTypeNames");
			}

			_availableTypeNames = availableTypeNames;
			_existingFilterProvider = existingFilterProvider;
			Title = string.Format(CultureInfo.CurrentCulture, Strings.ProviderFilterWindowViewModel_Configure_filtering_for___0__, providerName);
		}

		public object CurrentPage
		{
			get { return _currentPage; }
			private set { Set("CurrentPage", ref _currentPage, value); }
		}

		/// <summary>
		/// Set once the window is to close: true after OK, false after Cancel.
		/// </summary>
		public bool? DialogResult
		{
			get { return _dialogResult; }
			private set { Set("DialogResult", ref _dialogResult, value); }
		}

		/// <summary>
		/// The filter built on the filter selection page; null until OK.
		/// </summary>
		public IFilterProvider FilterProvider { get; private set; }

		public string Title { get; private set; }

		public void ViewLoaded()
		{
			ReceiveMessage<TypeExclusionList>(LoadBrowseTree);
			ReceiveMessage<ShowTypeSelectionMessage>(x => ShowTypeSelection());
			ReceiveMessage<FilterPageCancelledMessage>(x => Close(false));
			ReceiveMessage<FilterProviderHolder>(x =>
			{
				FilterProvider = x.FilterProvider;
				Close(true);
			});

			ShowTypeSelection();
		}

		private void Close(bool result)
		{
			Cleanup();
			DialogResult = result;
		}

		private void LoadBrowseTree(TypeExclusionList message)
		{
			var excludedTypeNames = message.TypesToExclude;
			CurrentPage = new WaitPage();

			// The tree is read away from the UI thread; the page is built back on it.
			Task.Factory.StartNew(() => _browseRootLoader != null
					? (object)_browseRootLoader(excludedTypeNames)
					: _dynamicBrowseRootLoader(new HashSet<string>(excludedTypeNames)))
				.ContinueWith(task => BeginDispatch(() =>
				{
					if (task.IsFaulted)
					{
						DialogProvider.ShowException(task.Exception.GetBaseException(), Strings.ProviderFilterWindowViewModel_Could_not_load_tree_for_browsing, false, typeof(ProviderFilterWindowViewModel).Assembly);
						ShowTypeSelection();
						return;
					}

					var node = task.Result as DynamicCarbonObjectNode;
					CurrentPage = node != null
						? new FilterSelectionPage(Token, DialogProvider, node, excludedTypeNames, _existingFilterProvider)
						: new FilterSelectionPage(Token, DialogProvider, (ICarbonObject)task.Result, excludedTypeNames, _existingFilterProvider);
				}));
		}

		private void ShowTypeSelection()
		{
			CurrentPage = new TypeSelectionPage(Token, DialogProvider, _availableTypeNames, _existingFilterProvider);
		}
	}
}
