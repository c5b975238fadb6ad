namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    using System;

    /// <summary>
    /// A CRM entity whose properties are reached by index or name; indexes come from
    /// AddEntityProperty and run from 0 to GetEntityPropertiesCount minus one.
    /// </summary>
    public interface IDynamicsEntity
    {
        /// <summary>
        /// Gets the name of the entity
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets or sets the primary key of the entity
        /// </summary>
        string PrimaryKey { get; set; }

        /// <summary>
        /// Adds an property to the existing Entity
        /// </summary>
        /// <param name="name">Name of property</param>
        /// <param name="attributeType">Attribute type based on dynamics attribute types</param>
        /// <param name="reference">Reference is the name of the custom feature entity</param>
        int AddEntityProperty(string name, int attributeType, string reference);

        /// <summary>
        /// Creates the entity object at the organization service
        /// </summary>
        /// <param name="primaryKeyToIgnore">The primary key to ignore</param>
        /// <returns>Returns the created entitie's primary key</returns>
        object CreateEntityWithProperties(string primaryKeyToIgnore);

        /// <summary>
        /// Clones a Dynamis Entity type
        /// </summary>
        IDynamicsEntity Clone();

        /// <summary>
        /// Retrieves the current number of entity properties in the reference object
        /// </summary>
        int GetEntityPropertiesCount();

        /// <summary>
        /// Gets the entity property value based on the index passed in
        /// </summary>
        /// <param name="propertyIndex">Index of the entity property to retrieve</param>
        object GetEntityPropertyValue(int propertyIndex);

        /// <summary>
        /// Gets the entity property value based on the name passed in
        /// </summary>
        /// <param name="propertyName">The name of the entity property value</param>
        object GetEntityPropertyValue(string propertyName);

        /// <summary>
        /// Determines if the specified property exists on the entity
        /// </summary>
        bool DoesPropertyExist(string propertyName);

        /// <summary>
        /// Sets the entity property based on the index
        /// </summary>
        /// <param name="propertyIndex">The index of the property</param>
        /// <param name="propertyValue">The value being set to the property</param>
        void SetEntityPropertyValue(int propertyIndex, object propertyValue);

        /// <summary>
        /// Updates the property on the Dynamics Object
        /// </summary>
        /// <param name="name">
        /// The name.
        /// </param>
        /// <param name="value">
        /// The value.
        /// </param>
        void SetEntityPropertyValue(string name, object value);
    }
}
