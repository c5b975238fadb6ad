namespace GarbeNix.UI.Wizard
{
    using System.ComponentModel;
    using System.Windows.Forms;

    // http://msdn.microsoft.com/en-us/library/system.componentmodel.typeconverterattribute.aspx
    // http://www.codeproject.com/KB/dotnet/PropertyGridExpandableObjects.aspx
    /// <summary>
    /// Manipulate whether a user can use controls or not.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class ButtonProperties
    {
        /// <summary>
        /// The button is owned by the wizard; this class only writes its Text, Enabled and Visible,
        /// so the button must be non-null before any member is used.
        /// </summary>
        private readonly Button _button;
        private bool _enabled;
        private bool _visible;
        /// <summary>
        /// The internal flags start true so that, until the wizard itself intervenes, the public
        /// Enabled and Visible settings alone decide the button state.
        /// </summary>
        private bool _internallyEnabled = true;
        private bool _internallyVisible = true;
        /// <summary>
        /// Initializes a new instance of the <see cref="ButtonProperties"/> class.
        /// </summary>
        /// <param name="visible">Whether the control is visible.</param>
        /// <param name="enabled">Whether the control is enabled.</param>
        /// <param name="button">The button that is being manipulated.</param>
        internal ButtonProperties(bool visible, bool enabled, Button button)
        {
            // The constructor only stores the flags and does not touch the button, so its state is
            // applied at the first Enabled, Visible or internal setter call.
            _visible = visible;
            _enabled = enabled;
            _button = button;
        }

        /// <summary>
        /// Gets or sets the text shown next to the control.
        /// </summary>
        /// <value>The caption.</value>
        public string Caption
        {
            get
            {
                return _button.Text;
            }

            set
            {
                _button.Text = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if enabled; otherwise, <c>false</c>.
        /// </value>
        public bool Enabled
        {
            get
            {
                return _enabled;
            }

            set
            {
                // Store first, then recompute: the button is enabled only when both this flag and
                // InternallyEnabled are true.
                _enabled = value;
                ReviewEnabled();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is visible.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if visible; otherwise, <c>false</c>.
        /// </value>
        public bool Visible
        {
            get
            {
                return _visible;
            }

            set
            {
                // Store first, then recompute: the button is shown only when both this flag and
                // InternallyVisible are true.
                _visible = value;
                ReviewVisible();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if enabled; otherwise, <c>false</c>.
        /// </value>
        /// <remarks>
        /// This ignores the <see cref="Enabled"/> property.
        /// </remarks>
        internal bool InternallyEnabled
        {
            get
            {
                return _internallyEnabled;
            }

            set
            {
                // The wizard uses this to block the button without losing the user's Enabled
                // setting; clearing it back restores whatever Enabled holds.
                _internallyEnabled = value;
                ReviewEnabled();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is visible.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if visible; otherwise, <c>false</c>.
        /// </value>
        /// <remarks>
        /// This ignore the <see cref="Visible"/> property.
        /// </remarks>
        internal bool InternallyVisible
        {
            get
            {
                return _internallyVisible;
            }

            set
            {
                // Hiding here leaves the user's Visible setting intact, so showing again restores
                // the earlier choice.
                _internallyVisible = value;
                ReviewVisible();
            }
        }

        /// <summary>
        /// Based upon enabled and internallyEnabled, decides whether to enable the button based on both properties.
        /// </summary>
        private void ReviewEnabled()
        {
            // A logical AND of both layers, so either side can veto; e.g. Enabled true and
            // InternallyEnabled false leaves the button disabled.
            _button.Enabled = _enabled && _internallyEnabled;
        }

        /// <summary>
        /// Based upon visible and internallyVisible, decides whether to make the button invsible based on both properties.
        /// </summary>
        private void ReviewVisible()
        {
            // Same veto rule as for enabling; Button.Visible reading back true also depends on the
            // parent being shown, so the stored _visible flag is what the getter returns.
            _button.Visible = _visible && _internallyVisible;
        }
    }
}
