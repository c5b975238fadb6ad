namespace GarbeNix.LegiTest.VsExtension.Models
{
  #region Using Directives

  using System;
  using System.Runtime.InteropServices;

  #endregion

  /// <summary>
  /// Filter entry for registered asset types.
  /// </summary>
  public class AssetFilterEntry
    {
        /// <summary>
        /// Gets the display name.
        /// </summary>
        /// <value>The display name.</value>
        public string DisplayName { get; private set; }

        /// <summary>
        /// Gets the unique type identifier.
        /// </summary>
        /// <value>The unique type identifier.</value>
        public Guid UniqueTypeId { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="AssetFilterEntry"/> class.
        /// </summary>
        /// <param name="displayName">Display name of the registered type.</param>
        /// <param name="uniqueTypeId">Unique Guid for the registered type.</param>
        /// <exception cref="ArgumentNullException">If a null value is passed for the display name.</exception>
        public AssetFilterEntry(string displayName, Guid uniqueTypeId)
        {
            // An empty name is rejected as well as null, because ToString returns the display name
            // and an empty entry would show blank in the filter list.
            if (string.IsNullOrEmpty(displayName))
            {
                throw new ArgumentNullException("displayName");
            }

            this.DisplayName = displayName;
            // The type identifier is not checked, so an empty Guid is accepted.
            this.UniqueTypeId = uniqueTypeId;
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            return this.DisplayName;
        }
    }
}
