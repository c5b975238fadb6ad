/*
 * Which text of an object a filter text test reads: name, definition, schema name, owner name or
 * qualified name. Name, definition and qualified name each have three members: the object's own,
 * its parent's, and one covering either. Schema and owner name have only the object's own member.
 * Description text holds the display label.
 */
using System;
using System.ComponentModel;

namespace Garvibex.SchemaEngine.Enumerations.Filtering
{
    [Serializable()]
    public enum FilterTextMatchee
    {
        [Description("Object name")]
        ObjectName,
        [Description("Parent object name")]
        ParentObjectName,
        [Description("Object name or parent object name")]
        ObjectNameOrParentObjectName,
        [Description("Object definition")]
        ObjectDefinition,
        [Description("Parent object definition")]
        ParentObjectDefinition,
        [Description("Object or parent definition")]
        ObjectDefinitionOrParentObjectDefinition,
        [Description("Object schema name")]
        ObjectSchemaName,
        [Description("Object owner name")]
        ObjectOwnerName,
        [Description("Object qualified name")]
        ObjectQualifiedName,
        [Description("Parent object qualified name")]
        ParentObjectQualifiedName,
        [Description("Object or parent qualified name")]
        ObjectOrParentObjectQualifiedName
    }
}
