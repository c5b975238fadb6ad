/*
 * Shows a prompt text block that falls back to a localized resource string whenever no custom
 * text, or only an empty one, is given.
 */
using System;
using System.Windows.Controls;

namespace GarbeNix.CarbonFramework.UI.Controls
{
    /// <summary>
    /// Interaction logic for CarbonEditorDefaultContentControl.xaml
    /// </summary>
    public partial class CarbonEditorDefaultContentControl : UserControl
    {
        private string _text;

        public CarbonEditorDefaultContentControl()
        {
            InitializeComponent();
            PromptTextBlock.Text = Properties.Strings.CarbonEditorDefaultContentControl_Please_select_a_source_type_to_configure_;
        }

        public string Text
        {
            get { return _text; }
            set
            {
                // _text keeps the value exactly as set, so Text can return null or "" while the
                // block shows the default prompt.
                _text = value;
                PromptTextBlock.Text = !String.IsNullOrEmpty(_text) ? _text : Properties.Strings.CarbonEditorDefaultContentControl_Please_select_a_source_type_to_configure_;
            }
        }
    }
}
