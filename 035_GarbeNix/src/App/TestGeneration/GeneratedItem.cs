using System;
using GarbeNix.LegiTest.Contracts.Generation;

namespace App.TestGeneration
{
    /// <summary>
    /// Simple implementation of <see cref="GarbeNix.LegiTest.Contracts.Generation.IGeneratedItem" />
    /// </summary>
    internal class GeneratedItem : IGeneratedItem
    {
        private string m_Name;

        private string m_path;

        /// <summary>
        /// Creates a new instance of the <see cref="GeneratedItem" /> class.
        /// </summary>
        /// <param name="name">The generated items name.</param>
        /// <param name="path">The generated items path.</param>
        /// <param name="itemType">The generated items type.</param>
        public GeneratedItem(string name, string path, GeneratedItemType itemType)
        {
            // Empty name or path is rejected as if null, so a constructed item always has both;
            // both cases raise ArgumentNullException.
            if (string.IsNullOrEmpty(name))
                throw new ArgumentNullException("name");
            if (string.IsNullOrEmpty(path))
                throw new ArgumentNullException("path");
            // Setters are private, so name, path and type are fixed after construction.
            Name = name;
            Path = path;
            // The item type is not validated; any value of the enumeration, including undefined
            // ones, is accepted.
            ItemType = itemType;
        }

        /// <summary>
        /// Name of the generated item.
        /// </summary>
        public string Name
        {
            get { return m_Name; }
            private set { m_Name = value; }
        }

        /// <summary>
        /// Path to the generated item.
        /// </summary>
        public string Path
        {
            get { return m_path; }
            private set { m_path = value; }
        }

        /// <summary>
        /// Type of generated item.
        /// </summary>
        public GeneratedItemType ItemType { get; private set; }
    }
}
