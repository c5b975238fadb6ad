/*
 * Code-behind for a user control. When its grid initializes, it reads the FindSourcesViewModel
 * bound as the grid's DataContext and exposes that view model's InstanceId as ViewModelInstanceId.
 */
namespace GarbeNix.LegiTest.Core.Refactoring
{
    #region Using Directives

    using System;
    using System.Windows.Controls;

    using JetBrains.Annotations;

    #endregion

    /// <summary>
    ///     Interaction logic for FindSourcesControl.xaml
    /// </summary>
    public partial class FindSourcesControl : UserControl
    {
        #region Constructors and Destructors

        public FindSourcesControl()
        {
            this.InitializeComponent();
        }

        #endregion

        #region Public Properties

        public Guid ViewModelInstanceId { get; private set; }

        #endregion

        #region Methods

        private void OnGridInitialized([CanBeNull] object sender, [NotNull] EventArgs e)
        {
            // If the sender is not a Grid, or its DataContext is not a FindSourcesViewModel,
            // ViewModelInstanceId stays at its default Guid.Empty.
            var viewModel = (sender as Grid)?.DataContext as FindSourcesViewModel;
            if (viewModel == null)
            {
                return;
            }

            this.ViewModelInstanceId = viewModel.InstanceId;
        }

        #endregion
    }
}
