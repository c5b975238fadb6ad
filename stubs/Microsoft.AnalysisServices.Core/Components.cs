// Stands in for the component base classes of Analysis Services AMO (Microsoft.AnalysisServices.Core):
// ModelComponent (parent link, annotations), NamedComponent (name, ID, description), MajorObject and
// ProcessableMajorObject. Objects are held in memory; the parent chain answers the Parent* properties.
using System;
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("Microsoft.AnalysisServices")]

namespace Microsoft.AnalysisServices
{
    public abstract class ModelComponent
    {
        private AnnotationCollection _annotations;

        /// <summary>The component or major object that holds this one (set when it is added or assigned).</summary>
        public ModelComponent Parent { get; internal set; }

        public AnnotationCollection Annotations => _annotations ?? (_annotations = new AnnotationCollection(this));

        /// <summary>The key that collections find this component by (the ID of named components).</summary>
        internal virtual string CollectionKey => null;

        /// <summary>The name that FindByName compares.</summary>
        internal virtual string CollectionName => null;

        /// <summary>The nearest object of type T up the parent chain, or null.</summary>
        protected T FindAncestor<T>() where T : class
        {
            for (var current = Parent; current != null; current = current.Parent)
            {
                if (current is T found)
                {
                    return found;
                }
            }

            return null;
        }

        /// <summary>
        /// The object with this ID in the first collection of T found on the ancestors of this component
        /// (how an ID-valued reference such as DimensionID finds its object); null when there is none.
        /// </summary>
        protected T FindByID<T>(string id) where T : ModelComponent
        {
            if (id == null)
            {
                return null;
            }

            for (var owner = Parent; owner != null; owner = owner.Parent)
            {
                foreach (var property in owner.GetType().GetProperties())
                {
                    if (typeof(ModelComponentCollection<T>).IsAssignableFrom(property.PropertyType) && property.GetIndexParameters().Length == 0)
                    {
                        var found = ((ModelComponentCollection<T>)property.GetValue(owner, null))?.Find(id);
                        if (found != null)
                        {
                            return found;
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>Makes this component the parent of an assigned child that has none yet.</summary>
        protected T Adopt<T>(T value)
        {
            if (value is ModelComponent child && child.Parent == null && !ReferenceEquals(child, this))
            {
                child.Parent = this;
            }

            return value;
        }
    }

    public abstract class NamedComponent : ModelComponent
    {
        protected NamedComponent()
        {
        }

        protected NamedComponent(string name) : this(name, name)
        {
        }

        protected NamedComponent(string name, string id)
        {
            Name = name;
            ID = id;
        }

        public string Name { get; set; }

        public string ID { get; set; }

        public string Description { get; set; }

        public string SiteID { get; set; }

        internal override string CollectionKey => ID;

        internal override string CollectionName => Name;

        public override string ToString() => Name ?? base.ToString();
    }

    public abstract class MajorObject : NamedComponent
    {
        protected MajorObject()
        {
            CreatedTimestamp = LastSchemaUpdate = DateTime.Now;
        }

        protected MajorObject(string name) : this(name, name)
        {
        }

        protected MajorObject(string name, string id) : base(name, id)
        {
            CreatedTimestamp = LastSchemaUpdate = DateTime.Now;
        }

        public DateTime CreatedTimestamp { get; set; }

        public DateTime LastSchemaUpdate { get; set; }

        /// <summary>In memory every object is loaded.</summary>
        public bool IsLoaded => true;
    }

    public abstract class ProcessableMajorObject : MajorObject
    {
        protected ProcessableMajorObject()
        {
        }

        protected ProcessableMajorObject(string name) : base(name)
        {
        }

        protected ProcessableMajorObject(string name, string id) : base(name, id)
        {
        }

        public AnalysisState State { get; set; }

        public DateTime LastProcessed { get; set; }
    }
}
