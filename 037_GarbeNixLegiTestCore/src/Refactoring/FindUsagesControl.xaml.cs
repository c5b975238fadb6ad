/*
 * Shows find-usages results and keeps the instance id of its view model once the grid is
 * initialized.
 */
using System;
using System.Windows.Controls;
using System.Windows;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    /// <summary>
    /// Interaction logic for FindUsagesControl.xaml
    /// </summary>
    public partial class FindUsagesControl : UserControl
    {
        public FindUsagesControl()
        {
            InitializeComponent();
        }

        public Guid ViewModelInstanceId { get; private set; }

        /// <summary>
        /// Only a grid whose DataContext is a FindUsagesViewModel sets the id; otherwise it keeps
        /// its previous value.
        /// </summary>
        private void OnGridInitialized(object sender, EventArgs e)
        {
            var grid = sender as Grid;
            var vm = grid?.DataContext as FindUsagesViewModel;
            if(vm == null)
            {
                return;
            }
            ViewModelInstanceId = vm.InstanceId;
        }
    }
}
