using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.VsExtension.Helper
{
    /// <summary>
    /// Maintains a list of the test suite custom tools that are suspended; 
    /// this is needed to prevent custom tool execution until all references and test framework elements
    /// can be properly resolved.  To do this, custom tool execution is suspended until the build has been
    /// fired, and then released.
    /// </summary>
    internal class CustomToolSuspensionTracker
    {
        /// <summary>
        /// Guards both lazy creation of the single instance and every access to the id set.
        /// </summary>
        private static readonly object ThreadLock = new object();

        private static CustomToolSuspensionTracker _instanceStore;

        private readonly HashSet<Guid> _suspendedIds = new HashSet<Guid>();

        private CustomToolSuspensionTracker()
        {
            
        }

        private static CustomToolSuspensionTracker GetInstance()
        {
            lock (ThreadLock)
            {
                return _instanceStore ?? (_instanceStore = new CustomToolSuspensionTracker());
            }
        }

        /// <summary>
        /// Suspending an id that is already suspended has no further effect because the ids are
        /// held in a set.
        /// </summary>
        public static void Suspend(Guid uniqueId)
        {
            CustomToolSuspensionTracker instance = CustomToolSuspensionTracker.GetInstance();
            lock (ThreadLock)
            {
                instance._suspendedIds.Add(uniqueId);
            }
        }

        /// <summary>
        /// Releasing an id that was never suspended does nothing.
        /// </summary>
        public static void Release(Guid uniqueId)
        {
            CustomToolSuspensionTracker instance = CustomToolSuspensionTracker.GetInstance();
            lock (ThreadLock)
            {
                instance._suspendedIds.Remove(uniqueId);
            }
        }

        public static bool IsSuspended(Guid uniqueId)
        {
            CustomToolSuspensionTracker instance = CustomToolSuspensionTracker.GetInstance();
            lock (ThreadLock)
            {
                return instance._suspendedIds.Contains(uniqueId);
            }
        }
    }
}
