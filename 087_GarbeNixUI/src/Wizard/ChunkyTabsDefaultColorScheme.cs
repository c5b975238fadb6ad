using System.Drawing;

namespace GarbeNix.UI.Wizard
{
    /// <summary>
    /// Every color is fixed in code, so marking the class non-localizable keeps designers from
    /// writing these values into resource files.
    /// </summary>
    [System.ComponentModel.Localizable(false)]
    public class ChunkyTabsDefaultColorScheme : ChunkTabsColorScheme
    {
        /// <summary>
        /// Takes no settings; every color comes from the property overrides below.
        /// </summary>
        public ChunkyTabsDefaultColorScheme()
        {
        }

        #region Colors

        /// <summary>
        /// Gets the color of the background.
        /// </summary>
        public override Color Background
        {
            // Each getter parses its hex string on every read and returns a new Color value;
            // nothing is cached.
            get { return ColorTranslator.FromHtml("#E8E8F4"); }
        }

        /// <summary>
        /// Gets the color of the button disabled gradient begin.
        /// </summary>
        public override Color ButtonDisabledGradientBegin
        {
            get
            {
                // Derived from the normal begin color on each read, so changing
                // ButtonGradientBegin also changes the disabled look; ToGrayscale and its formula
                // are not shown here.
                return ToGrayscale(ButtonGradientBegin);
            }
        }

        /// <summary>
        /// Gets the color of the button disabled gradient end.
        /// </summary>
        public override Color ButtonDisabledGradientEnd
        {
            get
            {
                return ToGrayscale(ButtonGradientEnd);
            }
        }

        /// <summary>
        /// Gets the color of the button disabled gradient middle.
        /// </summary>
        public override Color ButtonDisabledGradientMiddle
        {
            get
            {
                return ToGrayscale(ButtonGradientMiddle);
            }
        }

        /// <summary>
        /// Gets the color of the button gradient begin.
        /// </summary>
        public override Color ButtonGradientBegin
        {
            get { return ColorTranslator.FromHtml("#F7F7FF"); }
        }

        /// <summary>
        /// Gets the color of the button gradient end.
        /// </summary>
        public override Color ButtonGradientEnd
        {
            get { return Color.White; }
        }

        /// <summary>
        /// Gets the color of the button gradient middle.
        /// </summary>
        public override Color ButtonGradientMiddle
        {
            get { return ColorTranslator.FromHtml("#F1F2FF"); }
        }

        /// <summary>
        /// Gets the color of the button hover gradient begin.
        /// </summary>
        public override Color ButtonHoverGradientBegin
        {
            // Hover shades are computed from the normal colors by a fixed amount of 16, so editing
            // the normal gradient moves the hover gradient with it.
            get { return Helper.ColorHelper.Darken(ButtonGradientBegin, 16); }
        }

        /// <summary>
        /// Gets the color of the button hover gradient end.
        /// </summary>
        public override Color ButtonHoverGradientEnd
        {
            // The hover, selected and normal gradients all end in white, so only the begin and
            // middle stops tell the states apart.
            get { return Color.White; }
        }

        /// <summary>
        /// Gets the color of the button hover gradient middle.
        /// </summary>
        public override Color ButtonHoverGradientMiddle
        {
            // Uses the same darkening amount as the begin stop so the two hover stops keep the
            // spacing they have in the normal gradient.
            get { return Helper.ColorHelper.Darken(ButtonGradientMiddle, 16); }
        }

        /// <summary>
        /// Gets the color of the button selected gradient begin.
        /// </summary>
        public override Color ButtonSelectedGradientBegin
        {
            get { return ColorTranslator.FromHtml("#DDDDDD"); }
        }

        /// <summary>
        /// Gets the color of the button selected gradient end.
        /// </summary>
        public override Color ButtonSelectedGradientEnd
        {
            get { return Color.White; }
        }

        /// <summary>
        /// Gets the color of the button selected gradient middle.
        /// </summary>
        public override Color ButtonSelectedGradientMiddle
        {
            get { return Color.WhiteSmoke; }
        }

        /// <summary>
        /// Gets the color of the button selected highlight.
        /// </summary>
        public override Color ButtonSelectedHighlight
        {
            // The orange highlight is the only saturated warm color in the scheme, which sets the
            // selected tab apart from the blue and gray tones.
            get { return Color.Orange; }
        }

        /// <summary>
        /// Gets the color of the button separator.
        /// </summary>
        public override Color ButtonSeparator
        {
            get { return Color.Navy; }
        }

        /// <summary>
        /// Gets the color of the description.
        /// </summary>
        public override Color Description
        {
            get { return ColorTranslator.FromHtml("#4C4C4C"); }
        }

        /// <summary>
        /// Gets the text color to use when the tab is disabled.
        /// </summary>
        public override Color DisabledText
        {
            get { return ColorTranslator.FromHtml("#666666"); }
        }

        /// <summary>
        /// Gets the color of the number.
        /// </summary>
        public override Color Number
        {
            get { return Color.Navy; }
        }

        /// <summary>
        /// Gets the color of the title.
        /// </summary>
        public override Color Title
        {
            get { return ColorTranslator.FromHtml("#0004A4"); }
        }

        #endregion
    }
}
