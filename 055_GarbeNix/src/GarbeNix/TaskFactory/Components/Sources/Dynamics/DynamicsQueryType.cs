using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.Sources.Dynamics
{
    /// <summary>
    /// Query  Type options
    /// </summary>
    public enum DynamicsQueryType
    {
        /// <summary>
        /// Stream records from an individual entity type
        /// </summary>
        Entity,

        /// <summary>
        /// Stream records from a personal view
        /// </summary>
        [Description("Personal View")]
        PersonalView,

        /// <summary>
        /// Stream records from a system query or view
        /// </summary>
        [Description("System View")]
        SystemView,
    }
}
