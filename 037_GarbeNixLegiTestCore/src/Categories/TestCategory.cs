namespace GarbeNix.LegiTest.Core.Categories
{
    using System;
    using Contracts.Core;

    /// <summary>Represents a test element category.</summary>
    /// <remarks>Custom Test Category Implementers should use this to provide Singletons for their categories. These singletons should be exported as public with a native visibility distance to make use of MEF.</remarks>
    public abstract class TestCategory : ITestCategory
    {
        private readonly string name;

        /// <summary>Initializes a new instance of the <see cref="TestCategory"/> class.</summary>
        /// <param name="name">the name of this test category.</param>
        /// <exception cref="ArgumentNullException">Thrown when <paramref name="name"/> is null, or otherwise invalid.</exception>
        protected TestCategory(string name)
        {
            // Blank and whitespace-only names are rejected as well as null, so every category has
            // a visible name.
            if (string.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentNullException("name");
            }

            // The name never changes after construction.
            this.name = name;
        }

        /// <summary>Gets the name of this category.</summary>
        /// <value>The name of this category.</value>
        public string Name
        {
            get { return this.name; }
        }
    }
}
