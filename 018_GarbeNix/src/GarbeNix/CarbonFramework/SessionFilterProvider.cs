namespace GarbeNix.CarbonFramework
{
    using System;

    /// <summary>
    /// The Session Provide a session based filter provider
    /// </summary>
    /// <description>
    /// The Session Provide a session based filter store.  This store is not persisted but is instead contained
    /// only for the session live to the process.  The use of this type should be limited in scope and should not
    /// be contained insde private fields or any property with a loger lifetime than the current method.
    /// </description>
    /// <example>
    /// The following example shows how to use the <b>SessionFilterProvider</b> in all its glory.
    /// <code>
    /// // Inner Scope
    /// {
    ///   var targetMetamodelProvider = new SessionFilterProvider();
    /// }
    /// </code>
    /// </example>
    public class SessionFilterProvider : FilterProvider
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SessionFilterProvider"/> class.
        /// </summary>
        public SessionFilterProvider()
            : base(Guid.Empty, false)
        {
        }
    }
}
