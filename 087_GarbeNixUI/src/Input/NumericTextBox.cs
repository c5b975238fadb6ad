namespace GarbeNix.UI.Input
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Windows.Forms;

    /// <summary>Numeric text box. Only accepts number input and has a max value.</summary>
    public class NumericTextBox : TextBox
    {
        /// <summary>Backing field for <see cref="MaxValue"/>.</summary>
        private int _maxValue = 255;

        /// <summary>Backing field for <see cref="MinValue"/>.</summary>
        private int _minValue;

        /// <summary>Constructor.</summary>
        public NumericTextBox()
        {
        }

        /// <summary>Gets or sets the maximum value allowed in the control.</summary>
        [Description("The maximum value that the control will accept.")]
        [Category("Behaviour")]
        public int MaxValue
        {
            get
            {
                return this._maxValue;
            }

            set
            {
                // Keeps MaxValue at or above MinValue; a smaller value is raised to MinValue.
                this._maxValue = value >= this._minValue ? value : this._minValue;
            }
        }

        /// <summary>Gets or sets the minimum value allowed in the control.</summary>
        [Description("The minimum value that the control will accept.")]
        [Category("Behaviour")]
        public int MinValue
        {
            get
            {
                return this._minValue;
            }

            set
            {
                // Keeps MinValue at or below MaxValue, so set MaxValue first when raising both.
                this._minValue = value <= this._maxValue ? value : this._maxValue;
            }
        }

        /// <summary>Raises the KeyPress event when the user has pressed the control.</summary>
        /// <param name="e">A System.Windows.Forms.KeyPressEventArgs that contains event data.</param>
        [SuppressMessage(
            "Microsoft.Design", 
            "CA1062:Validate arguments of public methods",
            MessageId = "0",
            Justification = "KeyPressEventArgs is never null according to R#.")]
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            // Digits, minus and backspace (8) are let through; every other key press is discarded.
            if (e.KeyChar < '0' || e.KeyChar > '9')
            {
                if (e.KeyChar != '-')
                {
                    if (e.KeyChar != 8)
                    {
                        e.Handled = true;
                    }
                }
            }

            base.OnKeyPress(e);
        }

        /// <summary>Raises the textChanged event when the contents of the control has changed.</summary>
        /// <param name="e">An <see cref="EventArgs"/> that contains event data.</param>
        protected override void OnTextChanged(EventArgs e)
        {
            // A lone minus is left as it is so that the user can go on to type a negative number.
            if (this.Text != "-")
            {
                int currentValue;
                try
                {
                    currentValue = Convert.ToInt32(this.Text, CultureInfo.CurrentCulture);
                }
                catch (FormatException)
                {
                    if (this.Text.Length == 0)
                    {
                        base.OnTextChanged(e);
                        return;
                    }

                    // Text that does not parse clears the box; setting Text here runs this handler
                    // again, which passes the empty text on to subscribers.
                    this.Text = string.Empty;
                    this.SelectionStart = 1;
                    return;
                }
                catch (OverflowException)
                {
                    this.Text = string.Empty;
                    this.SelectionStart = 1;
                    return;
                }

                // Values out of range are replaced by the nearest limit and the caret moves to the
                // end. A value below the minimum is kept while it is shorter than the minimum, so
                // that further digits can still bring it into range.
                if (currentValue > this._maxValue)
                {
                    this.Text = this._maxValue.ToString(CultureInfo.CurrentCulture);
                    this.SelectionStart = this.Text.Length;
                }

                if (currentValue < this._minValue && this.Text.Length >= this._minValue.ToString(CultureInfo.CurrentCulture).Length)
                {
                    this.Text = this._minValue.ToString(CultureInfo.CurrentCulture);
                    this.SelectionStart = this.Text.Length;
                }
            }

            base.OnTextChanged(e);
        }
    }
}
