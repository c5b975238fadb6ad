using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssrs.Editor;
using GarbeNix.Common.Providers.Ssrs.Properties;
using GarbeNix.Common.ResourceLocations;
using System;

namespace GarbeNix.Common.Providers.Ssrs
{
    /// <summary>
    /// Editor for a reference to a folder for Ssrs Server, including the dialog for editing the object.
    /// </summary>
    public class SsrsLocationEditor : IComposedOptionEditor<Location>
    {
        /// <summary>
        /// Holds the result of the last dialog; each call to ShowEditor overwrites it, including
        /// with null when nothing is chosen.
        /// </summary>
        private Location _location;
        #region IComposedOptionEditor Members

        /// <summary>
        /// Serializes a Location to a string.
        /// </summary>
        /// <param name="value">The location to serialize.</param>
        /// <returns>
        /// The serialized text of the given <see cref="Location"/>.
        /// </returns>
        public string Serialize(Location value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            // A null location is refused rather than written as empty text, so Deserialize never
            // has to rebuild a location from nothing.
            return value.Serialize().ToString();
        }

        /// <summary>
        /// Deserializes from a string to a Location.
        /// </summary>
        /// <param name="value">The text to deserialize the object from.</param>
        /// <returns></returns>
        public Location Deserialize(string value)
        {
            return Location.Deserialize(value);
        }

        /// <summary>
        /// Shows a dialog to select the value of a complex object.
        /// </summary>
        /// <param name="value">The value to preview in the editor.</param>
        /// <param name="owner">The handle of the parent window.</param>
        /// <returns>
        /// A composed editor result. Use <see cref="ComposedEditorResult&lt;TComposedOptionType&gt;.Valid"/> and <see cref="ComposedEditorResult&lt;TComposedOptionType&gt;.Invalid"/> to select the correct result.
        /// </returns>
        public ComposedEditorResult<Location> ShowEditor(Location value, IntPtr owner)
        {
            _location = SelectSsrsLocationDialogWrapper.ShowDialog(owner, value);
            // A null result from the dialog, such as a cancel, is reported as invalid rather than
            // clearing the option's value.
            return _location != null ? ComposedEditorResult<Location>.Valid(_location) : ComposedEditorResult<Location>.Invalid(Strings.AtLeastOneLocationMustBeSelected);
        }

        /// <summary>
        /// Gets the value shown in a minimized format for the complex object.
        /// </summary>
        /// <param name="value">The value to preview in the minimized format.</param>
        /// <returns></returns>
        public string GetShownValue(Location value)
        {
            // Gives an empty string for null so a list or text box showing the option never gets a
            // null.
            return value != null ? value.LocationName : string.Empty;
        }

        #endregion
    }
}
