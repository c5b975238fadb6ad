/*
 * Records references between Carbon objects whose targets are plain objects, then resolves them in
 * one pass. Callers register pending references with AddDeferredReference and map objects to
 * Carbon objects with AddObjectLink. CreateReferences must run after both, because it looks each
 * pending target up in the link map and either attaches a CarbonObjectReference to the parent or
 * logs a warning. Neither collection is ever cleared, so a second CreateReferences call resolves
 * every pending reference again.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using CarbonComparison;
using log4net;

namespace GarbeNix.CarbonFramework.Providers
{
    public class ReferenceResolver : IReferenceResolver
    {
        private static readonly ILog Logger = LogManager.GetLogger("ReferenceResolver");

        /// <summary>
        /// Pending references, kept in the order they were added, which is the order
        /// CreateReferences processes them.
        /// </summary>
        private readonly List<DeferredReference> _deferredReferences = new List<DeferredReference>();
        /// <summary>
        /// Maps an object to its Carbon object, using the key objects' own Equals and GetHashCode.
        /// </summary>
        private readonly Dictionary<Object, ICarbonObject> _objectLinks = new Dictionary<Object, ICarbonObject>();

        public void AddDeferredReference<T>(T targetObject, string referenceKey, string referenceType, ICarbonObject parentObject)
        {
            if (string.IsNullOrEmpty(referenceKey))
            {
                throw new ArgumentNullException("referenceKey");
            }

            if (string.IsNullOrEmpty(referenceType))
            {
                throw new ArgumentNullException("referenceType");
            }

            if (parentObject == null)
            {
                throw new ArgumentNullException("parentObject");
            }

            _deferredReferences.Add(new DeferredReference(targetObject, referenceKey, referenceType, parentObject));
        }

        public void AddObjectLink<T>(T targetObject, ICarbonObject carbonObject)
        {
            // Assigning through the indexer means a later link for the same object replaces the
            // earlier one instead of throwing.
            _objectLinks[targetObject] = carbonObject;
        }

        public void CreateReferences()
        {
            foreach (var reference in _deferredReferences)
            {
                ICarbonObject foundObject;
                if (_objectLinks.TryGetValue(reference.TargetObject, out foundObject))
                {
                    reference.ParentObject.AddReference(new CarbonObjectReference(reference.ReferenceKey, foundObject, reference.ReferenceType));
                }
				else
				{
		            // The warning names the target, the parent's parent (or "root" when the parent
		            // has none), the parent and the reference key.
		            Logger.Warn(string.Format(CultureInfo.CurrentCulture, StringResources.ReferenceResolutionError, reference.TargetObject, reference.ParentObject.Parent == null ? "root" : reference.ParentObject.Parent.ObjectName, reference.ParentObject.ObjectName, reference.ReferenceKey));
				}
            }
        }

        private class DeferredReference
        {
            public DeferredReference(object targetObject, string referenceKey, string referenceType, ICarbonObject parentObject)
            {
                ParentObject = parentObject;
                ReferenceKey = referenceKey;
                ReferenceType = referenceType;
                TargetObject = targetObject;
            }

            public ICarbonObject ParentObject { get; private set; }

            public string ReferenceKey { get; private set; }

            public string ReferenceType { get; private set; }

            public object TargetObject { get; private set; }
        }
    }
}
