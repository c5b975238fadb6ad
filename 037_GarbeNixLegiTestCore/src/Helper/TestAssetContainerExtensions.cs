namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using GarbeNix.Common.Helper;
    using GarbeNix.LegiTest.Contracts.Core;

    /// <summary>
    /// Extensions for ITestAssetContainer objects.
    /// </summary>
    public static class TestAssetContainerExtensions
    {
		/// <summary>
		/// Retrieve all test resource objects that are exposed by an ITestAssetContainer object
		/// matching the provided filter.
		/// </summary>
		/// <param name="container">The container we want to retrieve resources from.</param>
		/// <param name="allowedTypes">
		/// A collection of allowable ITestResource types. The
		/// ITestResource.TypeName properties is the relevent field to match against.
		/// </param>
		public static IEnumerable<ITestResource> GetCompatibleTestResources(this ITestAssetContainer container, IEnumerable<Type> allowedTypes)
        {
            if (container == null)
            {
                throw new ArgumentNullException("container");
            }

            if (allowedTypes == null)
            {
                throw new ArgumentNullException("allowedTypes");
            }

            var resources = new List<ITestResource>();
            // Resources are gathered from every element before filtering, so a resource emitted by
            // several elements appears once per element until Distinct runs.
            container.GetAllElements().Each(x => resources.AddRange(x.GetAvailableTestResources()));
			// We come to match a System.Type object with a potentially imprecise type term stored as a string. Typically, string equality would be insufficient. 
	        return resources
                .Where(item =>
                    {
                        // Type.GetType returns null when a name cannot be resolved, for example
                        // when it is not assembly-qualified and not in the calling assembly or
                        // mscorlib; such resources are dropped.
                        var type = Type.GetType(item.TypeName);
                        // IsAssignableFrom also matches subclasses and implementations, so a
                        // resource of a derived type passes a filter on its base type.
                        return type != null ? allowedTypes.Any(x => x.IsAssignableFrom(type)) : false;
                    })
                .Distinct(new TestResourceEqualityComparer());
        }

		/// <summary>
		/// Retrieve all the test resource objects that are exposed by an ITestAssetContainer object.
		/// </summary>
		/// <param name="container">The container we want to retrieve resources from.</param>
        public static IEnumerable<ITestResource> GetAllTestResources(this ITestAssetContainer container)
        {
            if (container == null)
            {
                throw new ArgumentNullException("container");
            }

            var resources = new List<ITestResource>();
            container.GetAllElements().Each(x => resources.AddRange(x.GetAvailableTestResources()));

            return resources.Distinct(new TestResourceEqualityComparer());
        }
    }
}
