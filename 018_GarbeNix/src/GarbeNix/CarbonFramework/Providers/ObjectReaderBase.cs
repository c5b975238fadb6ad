using System;
using GarbeNix.Common.Events;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;

namespace GarbeNix.CarbonFramework.Providers
{
    /// <summary>
    /// Base of the provider readers: holds the filter and the reference resolver, reports progress,
    /// and resolves the deferred references once the tree is read.
    /// </summary>
    public abstract class ObjectReaderBase : IObjectReader, IProgressReporter
    {
        private readonly IReferenceResolver _referenceResolver;
        private IFilterProvider _filterProvider;

        /// <summary>
        /// Creates a reader.
        /// </summary>
        /// <param name="filterProvider">The filter applied while reading; null includes everything.</param>
        /// <param name="referenceResolver">Collects the references found while reading.</param>
        protected ObjectReaderBase(IFilterProvider filterProvider, IReferenceResolver referenceResolver)
        {
            if (referenceResolver == null)
            {
                throw new ArgumentNullException("referenceResolver");
            }

            _filterProvider = filterProvider;
            _referenceResolver = referenceResolver;
        }

        /// <summary>
        /// The event called when progress is updated.
        /// </summary>
        public event EventHandler<ProgressEventArgs> ProgressUpdated;

        /// <summary>
        /// Gets the message node under which the current read reports.
        /// </summary>
        public ActivityMessageNode RootMessageNode { get; private set; }

        /// <summary>
        /// Reads the whole tree, reporting under a new message node.
        /// </summary>
        public ICarbonObjectRoot ReadObjects()
        {
            return ReadObjects(new ActivityMessageNode("Reading objects", StatusMessageType.Information));
        }

        /// <summary>
        /// Reads the whole tree and reports under the given message node.
        /// </summary>
        public ICarbonObjectRoot ReadObjects(ActivityMessageNode rootMessageNode)
        {
            RootMessageNode = rootMessageNode ?? new ActivityMessageNode("Reading objects", StatusMessageType.Information);
            var root = ReadObjectsInternal(_filterProvider, _referenceResolver);
            _referenceResolver.CreateReferences();
            return root;
        }

        /// <summary>
        /// Raises <see cref="ProgressUpdated"/>.
        /// </summary>
        public void OnProgressUpdated(int percentComplete)
        {
            var handler = ProgressUpdated;
            if (handler != null)
            {
                handler(this, new ProgressEventArgs(percentComplete));
            }
        }

        /// <summary>
        /// Reads the tree from the source.
        /// </summary>
        protected abstract ICarbonObjectRoot ReadObjectsInternal(IFilterProvider preFilterProvider, IReferenceResolver referenceResolver);

        /// <summary>
        /// Gets the filter applied while reading.
        /// </summary>
        protected IFilterProvider GetFilterProvider()
        {
            return _filterProvider;
        }

        /// <summary>
        /// Replaces the filter applied while reading.
        /// </summary>
        protected void SetFilterProvider(IFilterProvider filterProvider)
        {
            _filterProvider = filterProvider;
        }
    }
}
