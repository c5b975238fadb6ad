/*
 * Keeps six dependency properties of this control in step with an UnsourcedPathBuilderViewModel in
 * both directions. A change made from outside, such as a binding, reaches a static change
 * callback, which writes the new value into the view model through ApplyViewModelUpdateAction. A
 * change made inside the view model reaches ViewModelOnPropertyChanged, which copies the value
 * back onto the matching dependency property. The shared _suppressCallbacks flag stops each
 * direction from echoing into the other. The constructor must create the view model before any
 * callback can run, and ViewLoaded is deferred until the control's first Loaded event.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Threading;
using GarbeNix.CarbonFramework.UI.Controls;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.CarbonFramework.UI.ViewModel;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql;
using Keyboard = System.Windows.Input.Keyboard;
using ListBox = System.Windows.Controls.ListBox;
using UserControl = System.Windows.Controls.UserControl;

namespace GarbeNix.CarbonFramework.UI.Views
{
	/// <summary>
	///     Interaction logic for UnsourcedPathBuilderView.xaml
	/// </summary>
	public partial class UnsourcedPathBuilderView
	{
		#region Fields and Service State

		/// <summary>
		/// Shared body of all six change callbacks. While the view model is updated,
		/// _suppressCallbacks is set, so PropertyChanged events raised during the assignment are
		/// ignored. Without the flag, the value would be written straight back to the dependency
		/// property it came from.
		/// </summary>
		private static void ApplyViewModelUpdateAction(DependencyObject d, Action<UnsourcedPathBuilderViewModel> viewModelAction)
		{
			var c = d as UnsourcedPathBuilderView;
			// The callbacks are static and receive their owner as a DependencyObject, so anything
			// that is not this control is ignored.
			if (c == null)
				return;

			c._suppressCallbacks = true;
			viewModelAction.Raise(c.ViewModel);
			c._suppressCallbacks = false;
		}

		private static void OnAbsolutePathModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			// The cast is sound because the property is registered as bool with a default of
			// false, so NewValue is never null here.
			ApplyViewModelUpdateAction(d, x => x.AbsolutePathMode = (bool) e.NewValue);
		}

		private static void OnAppliesToChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			ApplyViewModelUpdateAction(d, x => x.AppliesTo = (Guid) e.NewValue);
		}

		private static void OnEmptyPromptChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			ApplyViewModelUpdateAction(d, x => x.EmptyPrompt = (string) e.NewValue);
		}

		private static void OnPathChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			ApplyViewModelUpdateAction(d, x => x.Path = (string) e.NewValue);
		}

		private static void OnSelectedObjectTypesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			// Only the collection reference is handed over, so the control and the view model
			// share one ObservableCollection instance. Adding or removing items does not raise
			// this callback; only replacing the whole collection does.
			ApplyViewModelUpdateAction(d, x => x.SelectedObjectTypes = (ObservableCollection<string>) e.NewValue);
		}

		private static void OnTypeSelectionModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			ApplyViewModelUpdateAction(d, x => x.TypeSelectionMode = (SelectionMode) e.NewValue);
		}

		/// <summary>
		/// True only while ApplyViewModelUpdateAction is pushing a dependency-property value into
		/// the view model.
		/// </summary>
		private bool _suppressCallbacks;

		#endregion

		#region Constructors

		/// <summary>
		///     Parameterless constructor to support unit testing and visual studio design environment.
		/// </summary>
		public UnsourcedPathBuilderView()
		{
			InitializeComponent();
			// The DataContext is set on RootGrid rather than on the control itself. The control's
			// own DataContext therefore stays inherited from its host, so bindings that a parent
			// places on these dependency properties resolve against the parent's data.
			RootGrid.DataContext = ViewModel = new UnsourcedPathBuilderViewModel(Guid.NewGuid(), new DispatcherWrapper(Dispatcher), ExtendedDialogProviderFactory.ForWpfObject(this), EditorControl);
			// The handler is subscribed before the next line, so the first view-model changes are
			// already mirrored.
			ViewModel.PropertyChanged += ViewModelOnPropertyChanged;
			// Seeds the dependency property with the view model's own collection.
			// OnSelectedObjectTypesChanged then assigns that same instance back to the view model
			// while callbacks are suppressed. The other properties keep their registered defaults
			// until something sets them.
			SelectedObjectTypes = ViewModel.SelectedObjectTypes;
			Loaded += OnLoaded;
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Gets or sets if sources should be applied to the path.
		/// </summary>
		public bool AbsolutePathMode
		{
			get { return (bool) GetValue(AbsolutePathModeProperty); }
			set { SetValue(AbsolutePathModeProperty, value); }
		}

		/// <summary>
		/// Registers if sources should be applied to the dependency property.
		/// </summary>
		public static readonly DependencyProperty AbsolutePathModeProperty =
			DependencyProperty.Register(
				"AbsolutePathMode",
				typeof (bool),
				typeof (UnsourcedPathBuilderView),
				new PropertyMetadata(false, OnAbsolutePathModeChanged)
				);

		/// <summary>
		/// Sets the applies to.
		/// </summary>
		public Guid AppliesTo
		{
			get { return (Guid) GetValue(AppliesToProperty); }
			set { SetValue(AppliesToProperty, value); }
		}

		/// <summary>
		/// Registers the applies to dependency property.
		/// </summary>
		public static readonly DependencyProperty AppliesToProperty =
			DependencyProperty.Register(
				"AppliesTo",
				typeof (Guid),
				typeof (UnsourcedPathBuilderView),
				new PropertyMetadata(Guid.Empty, OnAppliesToChanged)
				);

		/// <summary>
		/// Sets the empty prompt.
		/// </summary>
		public string EmptyPrompt
		{
			get { return (string) GetValue(EmptyPromptProperty); }
			set { SetValue(EmptyPromptProperty, value); }
		}

		/// <summary>
		/// Registers the empty prompt dependency property.
		/// </summary>
		public static readonly DependencyProperty EmptyPromptProperty =
			DependencyProperty.Register(
				"EmptyPrompt",
				typeof (string),
				typeof (UnsourcedPathBuilderView),
				new PropertyMetadata(null, OnEmptyPromptChanged)
				);

		/// <summary>
		/// Sets the path.
		/// </summary>
		public string Path
		{
			get { return (string) GetValue(PathProperty); }
			set { SetValue(PathProperty, value); }
		}

		/// <summary>
		/// Registers the path dependency property.
		/// </summary>
		public static readonly DependencyProperty PathProperty =
			DependencyProperty.Register(
				"Path",
				typeof (string),
				typeof (UnsourcedPathBuilderView),
				new PropertyMetadata(null, OnPathChanged)
				);

		/// <summary>
		/// Gets or sets the list of object types to filter
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Is a dependency property.")]
		public ObservableCollection<string> SelectedObjectTypes
		{
			get { return (ObservableCollection<string>) GetValue(SelectedObjectTypesProperty); }
			set { SetValue(SelectedObjectTypesProperty, value); }
		}

		/// <summary>
		/// Registers the selected object types dependency property.
		/// </summary>
		public static readonly DependencyProperty SelectedObjectTypesProperty =
			DependencyProperty.Register(
				"SelectedObjectTypes",
				typeof (ObservableCollection<string>),
				typeof (UnsourcedPathBuilderView),
				new PropertyMetadata(null, OnSelectedObjectTypesChanged)
				);

		/// <summary>
		/// Sets the type selection mode of the tree items.
		/// </summary>
		public SelectionMode TypeSelectionMode
		{
			get { return (SelectionMode) GetValue(TypeSelectionModeProperty); }
			set { SetValue(TypeSelectionModeProperty, value); }
		}

		/// <summary>
		/// Registers the type selection mode.
		/// </summary>
		public static readonly DependencyProperty TypeSelectionModeProperty =
			DependencyProperty.Register(
				"TypeSelectionMode",
				typeof (SelectionMode),
				typeof (UnsourcedPathBuilderView),
				new PropertyMetadata(SelectionMode.Extended, OnTypeSelectionModeChanged)
				);

		/// <summary>
		/// Assigned once in the constructor; every callback and handler in this class relies on it
		/// being non-null.
		/// </summary>
		public UnsourcedPathBuilderViewModel ViewModel { get; private set; }

		#endregion

		#region View Event Handlers

		private void OnLoaded(object sender, RoutedEventArgs routedEventArgs)
		{
			// Unsubscribing first ensures ViewLoaded runs only once, even if the control is
			// removed and re-added to the visual tree, which raises Loaded again.
			Loaded -= OnLoaded;
			ViewModel.ViewLoaded();
		}

		#endregion

		#region Model Event Handlers

		private void ViewModelOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
		{
			// The change came from a dependency property through ApplyViewModelUpdateAction, so
			// copying it back is unnecessary.
			if (_suppressCallbacks)
				return;
			// Property names are matched as literal strings, and any name not listed is ignored,
			// including EmptyPrompt, which flows only into the view model. For example, when the
			// view model sets Path to "a", the Path property becomes "a". OnPathChanged then
			// writes "a" back to ViewModel.Path under suppression, so any event that this raises
			// stops at the check above.
			switch (propertyChangedEventArgs.PropertyName)
			{
				case "Path":
					Path = ViewModel.Path;
					break;
				case "AbsolutePathMode":
					AbsolutePathMode = ViewModel.AbsolutePathMode;
					break;
				case "TypeSelectionMode":
					TypeSelectionMode = ViewModel.TypeSelectionMode;
					break;
				case "AppliesTo":
					AppliesTo = ViewModel.AppliesTo;
					break;
				case "SelectedObjectTypes":
					SelectedObjectTypes = ViewModel.SelectedObjectTypes;
					break;
			}
		}

		#endregion
	}
}
