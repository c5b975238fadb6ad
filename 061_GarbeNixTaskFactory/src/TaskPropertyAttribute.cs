using System;

namespace GarbeNix.TaskFactory
{
    /// <summary>
    /// The Property Attribute for defining the TaskProperty Values 
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class TaskPropertyAttribute : Attribute
    {
        /// <summary>
        /// Marks a property for saving and loading. Without it, a property is ignored.
        /// </summary>
        public TaskPropertyAttribute()
        { }

        /// <summary>
        /// Gets or Sets the name to persist this variable
        /// </summary>
        public string PersistAs { get; set; }
    }

}
