namespace GarbeNix.LegiTest.Core.Elements
{
    using GarbeNix.LegiTest.Contracts.Core;

    /// <summary>Represents a string-resource that can be used or comsumed within test element launch.</summary>
    /// <remarks>Resources are a name based type, so the name is the defacto uniqueness.</remarks>
    public class TestResource : ITestResource
    {
        /// <summary>
        /// Instances are compared by resource key alone, so the key carries identity; the type
        /// names only describe it.
        /// </summary>
        private readonly string resourceKey;
        private readonly string typeName;
        private readonly ITestElement emittingElement;
        private readonly string typeFriendlyName;

        /// <summary>Initializes a new instance of the <see cref="TestResource"/> class.</summary>
        /// <param name="emittingElement">The launched test element to which this resource belongs.</param>
        /// <param name="resourceKey">The test element's resource key for this resource.</param>
        /// <param name="typeName">The test element's resource type name.</param>
        /// <param name="typeFriendlyName">The test element's resource friendly-type name.</param>
        public TestResource(ITestElement emittingElement, string resourceKey, string typeName, string typeFriendlyName)
        {
            // Only this constructor sets the emitting element; IsDataDrivenElement stays false
            // here.
            this.emittingElement = emittingElement;
            this.typeFriendlyName = typeFriendlyName;
            this.typeName = typeName;
            this.resourceKey = resourceKey;
        }

        /// <summary>
        /// Builds a resource with no emitting element, so EmittingElement is null and only the
        /// data-driven flag tells where it came from.
        /// </summary>
        public TestResource(bool isDataDrivenElement, string resourceKey, string typeName, string typeFriendlyName)
        {
            this.IsDataDrivenElement = isDataDrivenElement;
            this.typeFriendlyName = typeFriendlyName;
            this.typeName = typeName;
            this.resourceKey = resourceKey;
        }

        /// <summary>Gets the key of the resource.</summary>
        /// <value>The resource's key.</value>
        public string ResourceKey
        {
            get { return this.resourceKey; }
        }

        /// <summary>Gets the name of the resource type.</summary>
        /// <value>The resource's type name.</value>
        public string TypeName
        {
            get { return this.typeName; }
        }

        /// <summary>Gets a reference to the test element that emitted this resource.</summary>
        /// <value>The test element that emitted this resource.</value>
        public ITestElement EmittingElement
        {
            get { return this.emittingElement; }
        }

        /// <summary>Gets a reference to the resource string determination.</summary>
        /// <value>a <see cref="bool"/>true when the element is data-driven; false otherwise.</value>
        public bool IsDataDrivenElement { get; }

        /// <summary>Gets the friendly-type name of the resource.</summary>
        /// <value>The resource's type friendly-name.</value>
        public string TypeFriendlyName
        {
            get { return this.typeFriendlyName; }
        }

        /// <summary>Returns a string that represents the current data element resource.</summary>
        /// <returns>A string that represents the current data element resource.</returns>
        public override string ToString()
        {
            // A null key or friendly name concatenates as empty, so the result can read " ()".
            return this.ResourceKey + " (" + this.TypeFriendlyName + ")";
        }
    }
}
