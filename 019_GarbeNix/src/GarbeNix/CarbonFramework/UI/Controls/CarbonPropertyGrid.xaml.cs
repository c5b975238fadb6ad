/*
 * A Windows Forms user control that edits one option group in a validating property grid and
 * commits it on request. SetEditableParameters wraps the group in a validating store and copies
 * the group's description onto the matching grid group. TryCommit first tries to end any open
 * edit. It reports failure through the callback if editing is still open, and otherwise saves and
 * reports success. The grid field is only created by InitializeComponent, so the constructor must
 * run it before any other member is used.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.UI.PropertyGrid;

namespace GarbeNix.CarbonFramework.UI.Controls
{
    public partial class CarbonPropertyGrid : UserControl, ICarbonProviderEditor
    {
        private ValidatingRadPropertyGrid _propertyGrid;

        public CarbonPropertyGrid()
        {
            InitializeComponent();
        }
        
        #region ICarbonProviderEditor Implementation

        public void SetEditableParameters(IOptionGroup editableParameters)
        {
            // With no group the grid is cleared and disabled, so nothing can be edited until a
            // group is set again.
            if (editableParameters == null)
            {
                _propertyGrid.SelectedObject = null;
                _propertyGrid.Enabled = false;
            }
            else
            {
                _propertyGrid.SelectedObject = new object();
                // Reading Handle creates the control's window handle if it does not exist yet.
                var store = new ValidatingPropertyStore(new[] {editableParameters}, Handle);
                _propertyGrid.SelectedObject = store;
                // Grid groups are looked up by the option group's Title. If no group has that
                // title, the description is not set.
                var group = _propertyGrid.Groups[editableParameters.Title];
                if (group != null)
                {
                    group.Description = editableParameters.Description;
                }
                _propertyGrid.Enabled = true;
            }
        }

        public void TryCommit(Action<bool> onComplete)
        {
            if (_propertyGrid.IsEditing)
            {
                _propertyGrid.EndEdit();
            }

            // if _proeprtyGrid.EndEdit fails to commit the data will cancel out 
            // the delegate, so kill off the transaction.
            if (_propertyGrid.IsEditing)
            {
                onComplete.Raise(false);
                return;
            }

            // Values are saved only after the grid has left edit mode.
            _propertyGrid.SaveValues();
            onComplete.Raise(true);
        }
        #endregion

        private void InitializeComponent()
        {
            _propertyGrid = new ValidatingRadPropertyGrid();
            ((ISupportInitialize)(_propertyGrid)).BeginInit();
            SuspendLayout();
            // 
            // _leftHandPropertyGrid
            // 
            _propertyGrid.Dock = DockStyle.Fill;
            _propertyGrid.Font = new System.Drawing.Font("Segoe UI", 14F);
            _propertyGrid.Location = new System.Drawing.Point(0, 0);
            _propertyGrid.Name = "_leftHandPropertyGrid";
            _propertyGrid.PropertySort = PropertySort.CategorizedAlphabetical;
            _propertyGrid.Size = new System.Drawing.Size(814, 485);
            _propertyGrid.SortOrder = SortOrder.Ascending;
            _propertyGrid.TabIndex = 2;
            // 
            // CarbonPropertyGrid
            // 

            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = System.Drawing.Color.White;
            ClientSize = new System.Drawing.Size(814, 485);
            Controls.Add(_propertyGrid);
            Name = "CarbonPropertyGrid";
            ((ISupportInitialize)(_propertyGrid)).EndInit();
            ResumeLayout(false);

        }
    }
}
