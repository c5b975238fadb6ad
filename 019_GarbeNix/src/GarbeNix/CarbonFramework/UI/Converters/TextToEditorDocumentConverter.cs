/*
 * Converts between a string and an Actipro EditorDocument. Null, empty or whitespace-only text
 * becomes null rather than an empty document. Converting back returns the document's text, or an
 * empty string for anything that is not a document. For example, "  " becomes null and then comes
 * back as "".
 */
using System;
using System.Globalization;
using System.Windows.Data;
using ActiproSoftware.Text.Implementation;

namespace GarbeNix.CarbonFramework.UI.Converters
{
    public class TextToEditorDocumentConverter: IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var v = value as string;
            if (!String.IsNullOrWhiteSpace(v))
            {
                return new EditorDocument { Text = v };
            }
            return null;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var v = value as EditorDocument;
            if (v != null)
            {
                return v.Text;
            }
            return string.Empty;
        }
    }
}
