using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

namespace GarbeNix.UI.Dialog
{
    /// <summary>
    /// A dialog box form that returns a specified value when it completes.
    /// </summary>
    /// <typeparam name="TResultType">The type of value to return as a result.</typeparam>
    public abstract class DialogueForm<TResultType> : Form
    {
        /// <summary>
        /// OnActivated fires every time the form regains focus; this flag limits OnFirstActivate to
        /// the first time.
        /// </summary>
        private bool _activateDone;

        protected DialogueForm()
        {
            KeyPreview = true;
        }

        /// <summary>
        /// The value that the dialog returns.
        /// </summary>
        public TResultType Result { get; private set; }

        /// <summary>
        /// Call this method within the dialog box to cancel the dialog. Use instead of Close().
        /// </summary>
        protected void Cancel()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Call this method within the dialog box when it results in success, and provide the value to produce.
        /// </summary>
        /// <param name="result"></param>
        protected void Complete(TResultType result)
        {
            DialogResult = DialogResult.OK;
            // Result is set only here; after Cancel it keeps the default value of TResultType.
            Result = result;
            Close();
        }

        protected override void OnActivated(EventArgs e)
        {
            // Later activations return before base.OnActivated, so Activated event handlers only
            // run once.
            if (_activateDone)
            {
                return;
            }

            _activateDone = true;
            OnFirstActivate();
            base.OnActivated(e);
        }

        /// <summary>
        /// Carries out initialisation activities that occur when the dialog is first shown. ViewModel changes can happen here.
        /// </summary>
        protected virtual void OnFirstActivate()
        {
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0",
            Justification = "KeyEventArgs is never null according to R#.")]
        protected override void OnKeyDown(KeyEventArgs e)
        {
            // make sure Esc causes cancel
            if (e.KeyCode == Keys.Escape)
            {
                // Suppressed so no key character reaches the focused control; KeyPreview in the
                // constructor lets the form see Esc before its child controls do.
                e.SuppressKeyPress = true;
                Cancel();
                // Returning skips base.OnKeyDown, so KeyDown handlers never see Escape.
                return;
            }

            base.OnKeyDown(e);
        }
    }
}
