/*
 * Immutable pair of a type name and a display name for a filter choice, both required to be
 * non-empty. ToString returns the display name, so a list control that shows the item without a
 * template shows that text.
 */
using System;

namespace GarbeNix.DocxPressConnector.TransferObjects
{
    public class FilterItem
    {
        public FilterItem(String typeName, String displayName)
        {
            if (String.IsNullOrEmpty(displayName))
            {
                throw new ArgumentNullException("displayName");
            }

            if (String.IsNullOrEmpty(typeName))
            {
                throw new ArgumentNullException("typeName");
            }

            this.TypeName = typeName;
            this.DisplayName = displayName;
        }

        public String DisplayName { get; private set; }

        public String TypeName { get; private set; }

        #region ToString()

        public override string ToString()
        {
            return this.DisplayName;
        }

        #endregion ToString()
    }
}
