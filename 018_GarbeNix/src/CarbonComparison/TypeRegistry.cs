namespace CarbonComparison
{
    using GarbeNix.CarbonFramework;

    /// <summary>
    /// The List Filter Object Type Lookup
    /// </summary>
    /// <description>
    /// The List Filter Object Type Lookup is a helper type that converts from 
    /// text type names to results returned by the Query.
    /// </description>
    internal static class TypeRegistry
    {
        #region Private Fields

        /// <summary>
        /// This is created lazily on first use and then shared by every caller for the life of the
        /// process.
        /// </summary>
        private static TypeNameRegistry myTypeNameLookup;

        private static readonly object SyncRoot = new object();

        #endregion

        #region Private Properties

        /// <summary>
        /// Gets the object type name lookup.
        /// </summary>
        private static TypeNameRegistry TypeNameLookup
        {
            get
            {
                // The lock makes sure only one registry is ever created when several threads reach
                // this at the same time.
                lock (SyncRoot)
                {
                    if (myTypeNameLookup == null)
                    {
                        myTypeNameLookup = new TypeNameRegistry();
                    }
                }

                // The read happens outside the lock; this is fine because the field is only ever
                // set once, from null to an instance.
                return myTypeNameLookup;
            }
        }

        #endregion

        #region Public Functions

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <param name="typeKey">The <see cref="int"/> to use when looking up the <see cref="ObjectType"/> name.</param>
        /// <returns> The <see cref="ObjectType"/> by name.</returns>
        public static string GetName(int typeKey)
        {
            return TypeNameLookup.GetName(typeKey);
        }

        /// <summary>
        /// Gets the <see cref="int"/> by name.
        /// </summary>
        /// <param name="typeName">The name of the type to find the <see cref="int"/> for.</param>
        /// <returns>
        /// If a <paramref name="typeName"/> is found in the internal <see cref="GarbeNix.CarbonFramework.ObjectType"/>.
        /// </returns>
        public static int GetByName(string typeName)
        {
            // What comes back for an unknown name depends on TypeNameRegistry.GetKey.
            return TypeNameLookup.GetKey(typeName);
        }

        #endregion
    }
}
