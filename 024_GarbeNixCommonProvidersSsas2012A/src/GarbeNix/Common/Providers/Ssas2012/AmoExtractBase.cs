namespace GarbeNix.Common.Providers.Ssas2012
{
    #region Using Directives

    using System;
    using GarbeNix.CarbonFramework.Providers;

    #endregion

    /// <summary>
    /// Contains helpers for implementors.
    /// </summary>
    public abstract class AmoExtractBase : ProviderExtractBase
    {
        #region Instance Methods
        /// <summary>
        /// Executes the passed in action handling <see cref="TypeLoadException"/> exceptions.
        /// </summary>
        /// <param name="action">The action to execute.</param>
        protected static void Extract(Action action)
        {
            // A null action is ignored rather than rejected, so callers may pass optional
            // extraction steps without checking them first.
            if (action == null)
            {
                return;
            }

            // Only TypeLoadException is swallowed; any other failure from the action still
            // propagates to the caller.
            try
            {
                action.Invoke();
            }
// ReSharper disable EmptyGeneralCatchClause
            catch (TypeLoadException)
            {
                // There are types in AMO that are not compatible with every version of ASSL.
                // If it fails to load, that's ok, we'll just not support that object.
            }
// ReSharper restore EmptyGeneralCatchClause
        }
        #endregion
    }
}
