/*
 * Holds the string constants for the pack data transform: its display name, description and icon
 * resource name, the property names used to tag columns and inputs, and the assembly-qualified
 * type name of its editor UI.
 */
using System;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.Transforms.PackData
{
    public class Constants
    {
        public const string DisplayName = "TF Pack Data Transform";
        public const string Description = "The Pack Data Transform uses templates to create a single column using multiple input columns";

        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.PackColumns.ico";

        /// <summary>
        /// These are property key names rather than column names, and ParentColumnDescription is
        /// the description text paired with the ParentColumn key.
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
        /// Assembly-qualified name in the standard Type.GetType format, so type, assembly, culture
        /// and token must all match the built UI assembly for the name to resolve.
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Transforms.PackData.PackDataTransformUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

    }
}
