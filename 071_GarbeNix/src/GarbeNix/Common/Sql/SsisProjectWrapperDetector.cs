namespace GarbeNix.Common.Sql
{
    using System.Collections.Generic;
    using GarbeNix.Common.Composition;
    using GarbeNix.Common.Sql.Interface;

    /// <summary>
    /// Provides a mechanism for detecting package wrappers.
    /// </summary>
    public sealed class SsisProjectWrapperDetector : ComposableFactory<ISsisProjectWrapper>
    {
        /// <summary>
        /// The singleton instance.
        /// </summary>
        private static SsisProjectWrapperDetector singletonInstance;

        /// <summary>
        /// The locker used in singleton initialization
        /// </summary>
        private static readonly object Locker = new object();

        /// <summary>
        /// Initializes a new instance of the <see cref="SsisProjectWrapperDetector"/> class.
        /// </summary>
        private SsisProjectWrapperDetector()
        {
        }

        #region Static Public

        /// <summary>
        /// Gets all the instances of SSIS project wrappers.
        /// </summary>
        /// <value>The SSIS project wrappers.</value>
        public static IEnumerable<ISsisProjectWrapper> SsisProjectWrappers
        {
            // Reading this property initializes with no custom search path if Initialize has not
            // already run.
            get
            {
                Initialize();
                // Entries come from the shared factory instance created on first initialization.
                return singletonInstance.Entries;
            }
        }

        /// <summary>
        /// Initializes this instance.  A second call to <see cref="Initialize()"/> has no effect.
        /// </summary>
        public static void Initialize()
        {
            // Equivalent to initializing without a custom search path.
            Initialize(null);
        }

        /// <summary>
        /// Initializes this instance with a custom search path.  A second call to <see cref="Initialize()"/> has no effect.
        /// </summary>
        /// <param name="customSearchPath">The custom search path.</param>
        public static void Initialize(string customSearchPath)
        {
            // The lock makes concurrent first calls create only one instance.
            lock (Locker)
            {
                if (singletonInstance != null)
                {
                    // Only the first call takes effect; a later custom search path is ignored.
                    return;
                }

                singletonInstance = new SsisProjectWrapperDetector
                {
                    CustomSearchPath = customSearchPath
                };
            }
        }
        #endregion
    }
}
