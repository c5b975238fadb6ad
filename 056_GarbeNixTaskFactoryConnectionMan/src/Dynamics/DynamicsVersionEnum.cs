namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Indicates the supported Dynamics CRM version
    /// </summary>
    public enum DynamicsVersionEnum
    {
        /// <summary>
        /// Indicates the Dynamics CRM 2011
        /// </summary>
        Dynamics2011 = 0,
        /// <summary>
        /// Indicates the Dynamics CRM 2013
        /// </summary>
        Dynamics2013 = 1,
        /// <summary>
        /// Values are not contiguous; 2 is unused, so persisted values must not be renumbered or
        /// treated as an index.
        /// </summary>
        Dynamics2015 = 3
    }
}
