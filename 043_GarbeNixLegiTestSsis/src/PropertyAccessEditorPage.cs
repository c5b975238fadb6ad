using System;

namespace GarbeNix.LegiTest.Ssis
{
    /// <summary>
    /// Enum naming the pages within the property access editor.
    /// </summary>
    public enum PropertyAccessEditorPage
    {
        /// <summary>
        /// Represents the home page.
        /// </summary>
        Home,
        /// <summary>
        /// Represents the Add/Edit access page.
        /// </summary>
        AddEdit
    }
}
