using System;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Type of SSIS item.
    /// </summary>
    public enum SsisItemType
    {
        /// <summary>
        /// Represents a package.
        /// </summary>
        Package,
        /// <summary>
        /// Represents a task.
        /// </summary>
        Task,
        /// <summary>
        /// Represents an event handler.
        /// </summary>
        EventHandler,
        /// <summary>
        /// Represents a property.
        /// </summary>
        Property,
        /// <summary>
        /// Represents a folder, i.e. a element, similar to a directory, with sub elements.
        /// </summary>
        Folder,
        /// <summary>
        /// Represents a variable, i.e. a element that stores variables.
        /// </summary>
        Variable,
        /// <summary>
        /// Represents a connection manager.
        /// </summary>
        ConnectionManager,
        /// <summary>
        /// Represents a container of tasks.
        /// </summary>
        Container
    }
}
