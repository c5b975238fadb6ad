using System.Windows.Forms;

namespace GarbeNix.UI.Sql.Dialog
{
    /// <summary>
    /// Shows an object in a property grid with OK and Cancel buttons; the object is edited in place.
    /// </summary>
    public class PropertyGridOkCancelDialog : Form
    {
        private readonly PropertyGrid _propertyGrid;

        public PropertyGridOkCancelDialog()
        {
            var okButton = new Button { Text = "OK", DialogResult = DialogResult.OK, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
            var cancelButton = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
            _propertyGrid = new PropertyGrid { Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right };

            ClientSize = new System.Drawing.Size(420, 460);
            _propertyGrid.SetBounds(8, 8, 404, 410);
            okButton.SetBounds(256, 426, 75, 25);
            cancelButton.SetBounds(337, 426, 75, 25);
            Controls.AddRange(new Control[] { _propertyGrid, okButton, cancelButton });
            AcceptButton = okButton;
            CancelButton = cancelButton;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
        }

        /// <summary>
        /// The object shown and edited by the grid.
        /// </summary>
        public object ObjectToManipulate
        {
            get { return _propertyGrid.SelectedObject; }
            set { _propertyGrid.SelectedObject = value; }
        }
    }
}
