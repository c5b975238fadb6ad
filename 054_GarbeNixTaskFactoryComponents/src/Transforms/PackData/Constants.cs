/*
 * Holds the string constants of the Pack Data transform: its display name, description, embedded
 * icon resource name, the names of its custom properties, and the type name of its editor UI.
 */
using System;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
    public class Constants
    {
        public const string DisplayName = "TF Pack Data Transform";
        public const string Description = "The Pack Data Transform uses templates to create a single column using multiple input columns";
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.PackColumns.ico";
        /// <summary>
        /// Property names are matched as exact strings, spaces included, so renaming one changes
        /// the key it is looked up by.
        /// </summary>
        public const string ParentColumn = "ParentColumn";
        public const string ChildColumn = "ChildColumn";
        public const string InputColumnLineageId = "Input Column Lineage Id";
        public const string ParentColumnDescription = "The related parent column for this column.";
        public const string PackDataTemplate = "Pack Data Template";
        public const string PackDataTemplateFormat = "Pack Data Template Format";
        public const string IsPackedDataColumn = "Is Packed Data Column";
        public const string IsMainInput = "Is Main Input";
        /// <summary>
        /// The assembly-qualified type name lists the type, assembly, version, culture and public
        /// key token.
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.PackData.PackDataTransformUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
