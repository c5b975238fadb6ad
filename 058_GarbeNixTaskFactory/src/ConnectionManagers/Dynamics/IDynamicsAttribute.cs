namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Represents an attribute of a Dynamics entity
    /// </summary>
    public interface IDynamicsAttribute
    {
        /// <summary>
        /// Gets or sets the name of the attribute to be used in a fetch statement
        /// </summary>
        string FetchName { get; set; }

        /// <summary>
        /// Gets the name of the attribute
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets a value indicating whether the attribute is readable
        /// </summary>
        bool IsReadable { get; }

        /// <summary>
        /// Gets a value indicating whether the attribute can be created
        /// </summary>
        bool IsCreatable { get; }

        /// <summary>
        /// Gets a value indicating whether the attribute is updateable
        /// </summary>
        bool IsUpdateable { get; }

        /// <summary>
        /// Gets a value indicating whether the attribute a primary key
        /// </summary>
        bool IsPrimaryKey { get; }

        /// <summary>
        /// Gets the underlying attribute data type
        /// </summary>
        int AttributeDataType { get; }

        /// <summary>
        /// Gets the name of the reference entity
        /// </summary>
        string Reference { get; }

        /// <summary>
        /// Gets the attribute metadata
        /// </summary>
        object AttributeMetadata { get; }

        /// <summary>
        /// Gets the converted attribute type to a SSIS data type
        /// </summary>
        int DynamicsAttributeType { get; }

        /// <summary>
        /// Gets the length of the attribute
        /// </summary>
        int Length { get; }

        /// <summary>
        /// Gets the attribute precision
        /// </summary>
        int Precision { get; }

        /// <summary>
        /// Gets the data attribute scale
        /// </summary>
        int Scale { get; }
    }
}
