using System;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;

namespace GarbeNix.LegiTest.Core.Composition
{
    /// <summary>
    /// Provides a simple, specialized factory for MEF instances.
    /// </summary>
    /// <typeparam name="T">The object type.</typeparam>
    public class ElementFactory<T> : IElementFactory<T> where T : ITestObject, IInstantiableComponent
    {
        /// <summary>
        /// Private storage of an instance type for gathering information about the custodian object in factory operations.
        /// </summary>
        readonly T _instance;

        /// <summary>
        /// Private storage for the object name.
        /// </summary>
        readonly string _name;

        /// <summary>
        /// Private storage for the <see cref="TestCategory"/>.
        /// </summary>
        readonly ITestCategory _testCategory;

        /// <summary>
        /// Private storage for the <see cref="IconGeometry"/>.
        /// </summary>
        readonly string _instanceIconGeometry;

        /// <summary>
        /// Private function storage for the <see cref="Create"/> property.
        /// </summary>
        readonly Func<T> _create;

        /// <summary>
        /// Initializes a new instance of the <see cref="ElementFactory{T}"/> class.
        /// </summary>
        /// <param name="create">The <see cref="System.Func{T}"/> function to be invoked
        /// when creating a new instance of T via the <see cref="Create"/> property.</param>
        public ElementFactory(Func<T> create)
        {
            if (create == null)
            {
                throw new ArgumentNullException("create");
            }

            _create = create;
            // The function is invoked once here to build a sample instance, so any side effects of
            // construction happen at factory creation, before any caller asks for an instance.
            _instance = create();
            // Name, type id, category and icon are read once from the sample and cached, so later
            // changes to instances never reach the factory's listing data.
            _name = _instance.Name;
            UniqueTypeId = _instance.UniqueTypeId;
            // A null category falls back to the shared miscellaneous category, so TestCategory on
            // this factory is never null.
            _testCategory = _instance.TestCategory ?? MiscellaneousTestCategory.Instance;
            _instanceIconGeometry = _instance.IconGeometry;
            // Every factory built here is listable, so the manager's listing filters never exclude
            // it.
            IsListable = true;
        }

        /// <summary>
        /// Gets the <see cref="System.Windows.Media.Geometry"/> to display for this type.
        /// </summary>
        public string IconGeometry
        {
            get { return _instanceIconGeometry; }
        }

        /// <summary>
        /// Gets the test category.
        /// </summary>
        public ITestCategory TestCategory
        {
            get { return _testCategory; }
        }

        /// <summary>
        /// Gets the object unique ID.
        /// </summary>
        public Guid UniqueTypeId { get; }

        /// <summary>
        /// Gets the object name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Gets the function value used to create new instances of T.
        /// </summary>
        /// <remarks>
        /// This value is never null.
        /// </remarks>
        public Func<T> Create
        {
            get { return _create; }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is listable.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is listable; otherwise, <c>false</c>.
        /// </value>
        public bool IsListable { get; }

        /// <summary>
        /// Returns a value indicating whether this instance can be considered as
        /// implementing the <typeparamref name="TInterface"/>.
        /// </summary>
        /// <typeparam name="TInterface">The interface type.</typeparam>
        /// <returns>
        /// True if the instance inheirits from or implements this interface.
        /// </returns>
        public bool Implements<TInterface>()
        {
            // The check runs against the cached sample instance, not the declared T, so it
            // reflects the runtime type the create function actually returns.
            return _instance is TInterface;
        }
    }
}
