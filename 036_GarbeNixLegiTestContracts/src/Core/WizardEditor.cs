using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Properties;
using GarbeNix.UI.Helper;

namespace GarbeNix.LegiTest.Contracts.Core
{
	/// <summary>
	/// Base for a multi-page wizard. At most one page in Pages is active at a time, and
	/// IsFirstPage, IsLastPage and HasMultiplePages follow the position of that page.
	/// </summary>
	public abstract class WizardEditor : UserControl, INotifyPropertyChanged
	{
		private readonly ObservableCollection<IWizardPage> _pages;
		private IWizardPage _activePage;
		private bool _isFirstPage;
		private bool _isLastPage;
		private bool _hasMultiplePages;
		private readonly IDispatcher _dispatcher;

		// ReSharper disable CSharpWarnings::CS1591
		public double DesiredMinimumWidth { get; protected set; } = Double.NaN;
		public double DesiredMinimumHeight { get; protected set; } = Double.NaN;
		// ReSharper restore CSharpWarnings::CS1591

		private string _finishTitle = Strings.WizardEditor_HasMultiplePages_Ok;

		/// <summary>
		/// Designer use only.
		/// </summary>
		protected internal WizardEditor(IDispatcher dispatcher)
		{
			// A null dispatcher falls back to a wrapper around this control's own WPF Dispatcher,
			// so callers may pass null.
			_dispatcher = dispatcher ?? new DispatcherWrapper(Dispatcher);
			_pages = new ObservableCollection<IWizardPage>();
			Pages.CollectionChanged += PagesOnCollectionChanged;
			
			// With no pages the wizard counts as both first and last, so forward navigation
			// finishes at once.
			_isFirstPage = _isLastPage = true;
			_hasMultiplePages = false;
		}

		private void PagesOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
		{
			// Removed pages are unhooked so they stop driving activation after they leave the
			// collection.
			var oldItems = e.OldItems;
			if (oldItems != null)
			{
				oldItems.OfType<INotifyPropertyChanged>()
						.Each(x => x.PropertyChanged -= PagePropertyChanged);
			}

			if (e.NewItems != null)
			{
				e.NewItems.OfType<INotifyPropertyChanged>()
						.Each(x => x.PropertyChanged += PagePropertyChanged);
				// An identity modifier keeps the current page, or activates the first page if none
				// is active, and refreshes the first and last flags.
				HighlightPage(i => i);
			}

			// On removal down to zero pages HighlightPage is not called, so the flags are reset
			// here.
			if ((Pages.Count < 1))
			{
				IsFirstPage = IsLastPage = true;
			}

			HasMultiplePages = Pages.Count > 1;
		}

		/// <summary>
		/// Moves the active page by the modifier and clamps the result to the valid range. With 3
		/// pages and page 2 active, i + 1 gives 3, which is clamped to 2, so the page stays put and
		/// IsLastPage is true.
		/// </summary>
		private void HighlightPage(Func<int, int> modifier)
		{
			if (Pages.Count < 1)
			{
				IsFirstPage = IsLastPage = true;
				return;
			}

			var index = Pages.IndexOf(page => page.IsActive);

			if (index >= 0)
			{
				var newIndex = modifier(index);
				newIndex = Math.Min(Pages.Count - 1, newIndex);
				newIndex = Math.Max(0, newIndex);
				// Activation goes through the page's IsActive property, and PagePropertyChanged
				// then deactivates the others and sets ActivePage.
				if (index != newIndex)
				{
					Pages[newIndex].IsActive = true;
				}

				IsLastPage = (newIndex + 1) >= Pages.Count;
				IsFirstPage = newIndex <= 0;
			}
			else
			{
				// No page is active yet, so the first page is chosen.
				Pages[0].IsActive = true;
				IsFirstPage = true;
				IsLastPage = Pages.Count == 1;
			}

			HasMultiplePages = Pages.Count > 1;
		}

		/// <summary>
		/// Only a page turning active matters here; pages turning inactive are ignored, which keeps
		/// the single-active rule without recursion.
		/// </summary>
		private void PagePropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			var page = sender as IWizardPage;
			// If something has activated an inactive page, deactivate all other pages
			if (e.PropertyName == "IsActive" && page != null && page.IsActive)
			{
				ActivePage = page;
				// ReSharper disable LoopCanBeConvertedToQuery
				Pages.Where(x => x != page)
					.Each(x => x.IsActive = false);
				// ReSharper restore LoopCanBeConvertedToQuery
			}
		}

		/// <summary>
		/// Gets the collection of wizard pages active in this editor.
		/// </summary>
		// ReSharper disable once InheritdocConsiderUsage
		public ObservableCollection<IWizardPage> Pages
		{
			get { return _pages; }
		}

		/// <summary>
		/// Gets or sets the page which is currently active.
		/// </summary>
		public IWizardPage ActivePage
		{
			get { return _activePage; }
			set
			{
				if (_activePage == value)
				{
					return;
				}

				_activePage = value;
				// PageActivated runs before the change notification, so subclasses see the new
				// page first.
				PageActivated(_activePage);
				RaisePropertyChanged("ActivePage");
			}
		}

		/// <summary>
		/// Method required by containing wizard to advance to the next page.
		/// </summary>
		public void MoveToNextPage(Action<bool> onComplete)
		{
			// The move runs only if the validator calls onComplete, and then it is posted to the
			// dispatcher. On the last page onComplete(true) means finish and no page changes.
			CheckForwardNavigation(() => DispatcherWrapper.BeginInvoke(() =>
			{
				if(IsLastPage)
				{
					onComplete(true);
					return;
				}
				HighlightPage(i => i + 1);
				onComplete(false);
			}));
		}

		/// <summary>
		/// Method required by containing wizard to reverse to the previous page.
		/// </summary>
		public void MoveToPreviousPage()
		{
			// Already on the first page, or with no active page (index -1), so backward validation
			// is skipped.
			if (Pages.IndexOf(page => page.IsActive) <= 0)
			{
				return;
			}

			CheckBackwardNavigation(() => DispatcherWrapper.BeginInvoke(() => HighlightPage(i => i - 1)));
			
		}

		/// <summary>
		/// Logic for page changes moving forward by one. Required because functionality changes per task.
		/// </summary>
		protected abstract void CheckForwardNavigation(Action onComplete);

		/// <summary>
		/// Logic for page changes moving backward by one. Required because functionality changes per task.
		/// </summary>
		protected abstract void CheckBackwardNavigation(Action onComplete);

		/// <summary>
		/// Provide functionality for page activation.
		/// </summary>
		protected abstract void PageActivated(IWizardPage activePage);

		/// <summary>
		/// Whether this wizard is active in some prolonged operation.
		/// </summary>
		public abstract bool IsBusy { get; }

		// ReSharper disable ArrangeAccessorOwnerBody
		/// <summary>
		/// Whether this wizard is on its first page.
		/// </summary>
		public bool IsFirstPage
		{
			get { return _isFirstPage; }
			set
			{
				if (_isFirstPage == value)
					return;
				_isFirstPage = value;
				RaisePropertyChanged("IsFirstPage");
			}
		}

		/// <summary>
		/// Whether this wizard is on its last page.
		/// </summary>
		public bool IsLastPage
		{
			get { return _isLastPage; }
			set
			{
				if (_isLastPage == value)
					return;
				_isLastPage = value;
				RaisePropertyChanged("IsLastPage");
			}
		}

		public bool HasMultiplePages
		{
			get { return _hasMultiplePages; }
			set
			{
				if (_hasMultiplePages == value)
				{
					return;
				}
				_hasMultiplePages = value;
				// A wizard with one page shows the Ok caption; with more pages it shows Finish.
				FinishTitle = _hasMultiplePages ? Strings.WizardEditor__finishTitle_Finish : Strings.WizardEditor_HasMultiplePages_Ok;
				RaisePropertyChanged("HasMultiplePages");
			}
		}

		/// <summary>
		/// Gets or sets the title text to display on the finish button.
		/// </summary>
		public string FinishTitle
		{
			get { return _finishTitle; }
			set
			{
				if (_finishTitle == value)
				{
					return;
				}
				_finishTitle = value;
				RaisePropertyChanged("FinishTitle");
			}
		}

		protected IDispatcher DispatcherWrapper => _dispatcher;
		// ReSharper restore ArrangeAccessorOwnerBody


		// ReSharper disable once InheritdocConsiderUsage
		public event PropertyChangedEventHandler PropertyChanged;

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is event raising method")]
		protected virtual void RaisePropertyChanged(string propertyName)
		{
			PropertyChanged.Raise(this, propertyName);
		}
	}

	/// <summary>
	/// Typed wizard whose pages each carry a step of type T. Navigation checks are delegated to the
	/// view model for the current step.
	/// </summary>
	public abstract class WizardEditor<T> : WizardEditor
	{
		private WizardEditorViewModel<T> _viewModel;
		private T _step;

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
		protected WizardEditor(Func<IEnumerable<IWizardPage<T>>> loadPages)
			:this(loadPages, null)
		{
			
		}
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
		protected internal WizardEditor(Func<IEnumerable<IWizardPage<T>>> loadPages, IDispatcher dispatcher)
			:base(dispatcher)
		{
			if (loadPages == null)
			{
				throw new ArgumentNullException("loadPages");
			}

			// Pages are added in the order the loader yields them; the first one added becomes
			// active.
			loadPages().Each(Pages.Add);
		}

		/// <summary>
		/// Gets or sets a view model used to validate navigation forward or backward at each step.
		/// </summary>
		public WizardEditorViewModel<T> ViewModel
		{
			get { return _viewModel; }
			protected set
			{
				_viewModel = value;
				if (_viewModel != null)
				{
					// A view model set after a page was activated still receives the current step.
					_viewModel.WizardStep = _step;
				}
			}
		}

		/// <summary>
		/// Specifically derived to avoid overriding in derived classes.
		/// </summary>
		protected sealed override void PageActivated(IWizardPage activePage)
		{
			var page = activePage as IWizardPage<T>;
			if (page != null)
			{
				_step = page.Step; 
				if (ViewModel != null)
				{
					ViewModel.WizardStep = page.Step;
				}
			}
		}

		/// <summary>
		/// Specifically derived to avoid overriding in derived classes. Implement custom logic using <see cref="WizardEditorViewModel{T}"/>
		/// </summary>
		protected sealed override void CheckForwardNavigation(Action onComplete)
		{
			// With no view model, onComplete is never called, so the wizard cannot move in either
			// direction.
			if (ViewModel != null)
			{
				ViewModel.CheckForwardNavigation(onComplete);
			}
		}

		/// <summary>
		/// Specifically derived to avoid overriding in derived classes. Implement custom logic using <see cref="WizardEditorViewModel{T}"/>
		/// </summary>
		protected sealed override void CheckBackwardNavigation(Action onComplete)
		{
			if (ViewModel != null)
			{
				ViewModel.CheckBackwardNavigation(onComplete);
			}
		}

		public override bool IsBusy
		{
			get { return ViewModel != null && ViewModel.IsBusy; }
		}
	}
}
