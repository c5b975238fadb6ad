/*
 * Text box element with a browse button beside it; a button click runs the ShowEditor callback
 * rather than opening anything itself. The constructor relies on BrowseButton already existing,
 * because CreateChildElements creates it. It then moves the text box and the button into a dock
 * panel and wires the click. Text property notifications are kept from the base, and the button
 * switches sides when RightToLeft changes.
 */
#define CODE_ANALYSIS

namespace App.PropertyEditors
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Windows.Forms;

    using GarbeNix.Common.Helper;

    using Telerik.WinControls;
    using Telerik.WinControls.Layouts;
    using Telerik.WinControls.UI;

    internal sealed class BrowseEditorElement : RadTextBoxElement
    {
        private BrowseEditorButton browseButton;

        private Action _showEditor;

        /// <summary>
        /// The text box is taken out of Children and re-added inside the DockLayoutPanel after the
        /// button, so LastChildFill lets it take the width the docked button leaves.
        /// </summary>
        [SuppressMessage(
            "Microsoft.Reliability",
            "CA2000:Dispose objects before losing scope",
            Justification = "Owned by child controls collection.")]
        public BrowseEditorElement()
        {
            var textBoxElement = this.TextBoxItem;
            textBoxElement.Alignment = ContentAlignment.MiddleLeft;
            textBoxElement.Margin = new Padding(1, 0, 1, 0);
            textBoxElement.ReadOnly = true;

            Children.Remove(textBoxElement);

            // The Dock value is set before the button joins the panel, so the first layout already
            // puts it on the correct side.
            this.SetDialogButtonLocation();

            var panel = new DockLayoutPanel
            {
                LastChildFill = true
            };
            panel.Children.Add(this.BrowseButton);
            panel.Children.Add(textBoxElement);

            Children.Add(panel);

            this.WireEvents();
        }

        [Description("Gets the RadButtonElement that opens the dialog.")]
        public BrowseEditorButton BrowseButton
        {
            get
            {
                return this.browseButton;
            }

            private set
            {
                this.browseButton = value;
            }
        }

        /// <summary>
        /// Set by the owning editor before any click; each click passes it to the Raise helper.
        /// </summary>
        public Action ShowEditor
        {
            get
            {
                return this._showEditor;
            }

            set
            {
                this._showEditor = value;
            }
        }

        /// <summary>
        /// Makes the theme treat this element as a RadBrowseEditorElement, so it gets that
        /// element's styling.
        /// </summary>
        protected override Type ThemeEffectiveType
        {
            get
            {
                return typeof(RadBrowseEditorElement);
            }
        }

        [SuppressMessage(
            "Microsoft.Reliability",
            "CA2000:Dispose objects before losing scope",
            Justification = "Owned in other scope.")]
        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.BrowseButton = new BrowseEditorButton();
        }

        /// <summary>
        /// The click handler is removed here, pairing the subscription made in the constructor.
        /// </summary>
        protected override void DisposeManagedResources()
        {
            base.DisposeManagedResources();
            this.UnwireEvents();
        }

        /// <summary>
        /// The element handles mouse input itself and also passes it on to its parent.
        /// </summary>
        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.ShouldHandleMouseInput = true;
            this.NotifyParentOnMouseInput = true;
        }

        /// <summary>
        /// For the Text property the base is skipped; for others it runs. The method then returns
        /// unless the property is RightToLeft, or the args or property are null. A RightToLeft
        /// change reaches the base and then moves the button.
        /// </summary>
        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            if (e != null && e.Property != TextProperty)
            {
                base.OnPropertyChanged(e);
            }

            if (e != null && e.Property != null && e.Property.Name != "RightToLeft")
            {
                return;
            }

            this.SetDialogButtonLocation();
        }

        /// <summary>
        /// Swallows Text changing notifications, matching OnPropertyChanged, which keeps Text
        /// changes from the base.
        /// </summary>
        protected override void OnPropertyChanging(RadPropertyChangingEventArgs args)
        {
            if (args != null && args.Property == TextProperty)
            {
                return;
            }

            base.OnPropertyChanging(args);
        }

        private void ButtonElementClick(object sender, EventArgs e)
        {
            this.OnBrowseButtonClick();
        }

        private void OnBrowseButtonClick()
        {
            this.ShowEditor.Raise();
        }

        /// <summary>
        /// RightToLeft true docks the button left; otherwise it docks right.
        /// </summary>
        private void SetDialogButtonLocation()
        {
            this.BrowseButton.SetValue(
                DockLayoutPanel.DockProperty,
                this.RightToLeft ? Dock.Left : Dock.Right);
        }

        private void UnwireEvents()
        {
            this.BrowseButton.Click -= this.ButtonElementClick;
        }

        private void WireEvents()
        {
            this.BrowseButton.Click += this.ButtonElementClick;
        }
    }
}
