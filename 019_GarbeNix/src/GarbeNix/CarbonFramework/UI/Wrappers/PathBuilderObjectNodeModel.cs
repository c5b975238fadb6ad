/*
 * Presents a tree of objects as lazily loaded, observable nodes for a path builder. Each node
 * wraps one object, copies its properties into CarbonPropertyNodeModel wrappers at construction,
 * and loads its children only when LoadChildren is called. Loading builds and sorts the child
 * nodes inside a task, then adds them to Children on the synchronization context that was current
 * at the call. Path strings are built by walking parent links upward and prepending one segment
 * per level.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Text;
using System.Threading.Tasks;

using GarbeNix.CarbonFramework.UI.Enums;
using GarbeNix.Common.Helper;

namespace GarbeNix.CarbonFramework.UI.Wrappers
{
    public class PathBuilderObjectNodeModel
    {
        #region Constants and Fields

        public const string ObjectNameString = "ObjectName";

        public const string ObjectTypeString = "ObjectType";

        private readonly ICarbonObject _carbonObject;

        /// <summary>
        /// Filled only by HandleLoadChildrenResult; stays empty until LoadChildren completes
        /// without error.
        /// </summary>
        private ObservableCollection<PathBuilderObjectNodeModel> _children;

        /// <summary>
        /// Set only on nodes created by LoadChildren, so a node built directly by a caller has no
        /// parent and counts as a tree root.
        /// </summary>
        private PathBuilderObjectNodeModel _parent;

        private ObservableCollection<CarbonPropertyNodeModel> _properties;

        #endregion

        #region Constructors and Destructors

        public PathBuilderObjectNodeModel(ICarbonObject @object)
        {
            this._carbonObject = @object ?? throw new ArgumentNullException(nameof(@object));
            Parent = null;
            // Properties are wrapped once here; later changes to the object's property list are
            // not reflected in this collection.
            Properties = new ObservableCollection<CarbonPropertyNodeModel>(_carbonObject.Properties.Select(property => new CarbonPropertyNodeModel(property)));
            Children = new ObservableCollection<PathBuilderObjectNodeModel>();
        }

        #endregion

        #region Public Properties

        public ICarbonObject CarbonObject => _carbonObject;

        public ObservableCollection<PathBuilderObjectNodeModel> Children {
            get => _children;
            private set => _children = value;
        }

        public string FullPath => this.BuildFullPath(ObjectSelectorMode.ObjectName);

        /// <summary>
        /// Reads the wrapped object's count, so this can be true before any child nodes have been
        /// loaded.
        /// </summary>
        public bool HasChildren => _carbonObject.Count > 0;

        public bool HasProperties => this._carbonObject.Properties.Count > 0;

        public bool IsRoot { get; private set; }

        public string ObjectName => _carbonObject.ObjectName;

        public string ObjectPath => this.BuildObjectPath(ObjectSelectorMode.ObjectName);

        public string ObjectType => _carbonObject.ObjectType;

        public PathBuilderObjectNodeModel Parent {
            get => _parent;
            private set => _parent = value;
        }

        public ObservableCollection<CarbonPropertyNodeModel> Properties {
            get => _properties;
            private set => _properties = value;
        }

        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// Walks the wrapped objects' own Parent chain, not the node tree, so it works even for
        /// nodes whose parents were never loaded. The topmost object is not included; for root, A,
        /// B called on B in name mode the result is "./A/B" with each name passed through
        /// GetEncapsulatedObjectName, and in type mode each segment becomes /[type() == "T"].
        /// </summary>
        public string BuildFullPath(ObjectSelectorMode mode)
        {
            var sb = new StringBuilder();

            var currentObject = this._carbonObject;
            while(currentObject.Parent != null) {
                if(mode == ObjectSelectorMode.ObjectType) {
                    var objectName = "/[type() == \"" + currentObject.ObjectType + "\"]";
                    sb.Insert(0, objectName);
                } else {
                    sb.Insert(0, "/" + ObjectPathResolver.GetEncapsulatedObjectName(currentObject.ObjectName));
                }

                currentObject = currentObject.Parent;
            }

            // A leading "." makes the path relative; an object with no parent yields just ".".
            sb.Insert(0, ".");
            return sb.ToString();
        }

        /// <summary>
        /// Same output format as BuildFullPath, but walks node Parent links, so it stops at the
        /// topmost loaded node rather than the object tree's root.
        /// </summary>
        public string BuildObjectPath(ObjectSelectorMode mode)
        {
            var sb = new StringBuilder();

            var currentObject = this;
            while(currentObject.Parent != null) {
                if(mode == ObjectSelectorMode.ObjectType) {
                    var objectName = "/[type() == \"" + currentObject.ObjectType + "\"]";
                    sb.Insert(0, objectName);
                } else {
                    sb.Insert(0, "/" + ObjectPathResolver.GetEncapsulatedObjectName(currentObject.ObjectName));
                }

                currentObject = currentObject.Parent;
            }

            sb.Insert(0, ".");
            return sb.ToString();
        }

        /// <summary>
        /// Cleans children depth-first before clearing them, so the whole loaded subtree is
        /// emptied.
        /// </summary>
        public virtual void Cleanup()
        {
            Children.Each(x => x.Cleanup());
            Children.Clear();
            Properties.Clear();
        }

        /// <summary>
        /// Follows node Parent links only; for a node with no parent it returns itself.
        /// </summary>
        public PathBuilderObjectNodeModel FindRoot()
        {
            if(Parent == null) {
                return this;
            }

            var current = Parent;
            while(current.Parent != null) {
                current = current.Parent;
            }

            return current;
        }

        /// <summary>
        /// Must be called from a thread with a synchronization context (such as the UI thread);
        /// otherwise FromCurrentSynchronizationContext throws InvalidOperationException.
        /// </summary>
        public void LoadChildren(Action onLoadFailed)
        {

            // Reading task.Result does not throw for load errors because the private LoadChildren
            // catches them and returns an error result instead.
            var continuation = new Action<Task<LoadChildrenResult>>(task => HandleLoadChildrenResult(task.Result, onLoadFailed));
            // Each call appends a further full set of children; nothing clears Children first.
            Task<LoadChildrenResult>.Factory.StartNew(LoadChildren).ContinueWith(continuation, TaskScheduler.FromCurrentSynchronizationContext());
        }

        /// <summary>
        /// In type mode the fragment has no leading slash and no name, e.g. [type() == "Folder"];
        /// otherwise it is the encapsulated object name.
        /// </summary>
        public string ToDragDropString(ObjectSelectorMode objectSelectorMode)
        {
            if(objectSelectorMode == ObjectSelectorMode.ObjectType) {
                return "[type() == \"" + ObjectType + "\"]";
            }

            return ToString();
        }

        public override string ToString()
        {
            return ObjectPathResolver.GetEncapsulatedObjectName(ObjectName);
        }

        #endregion

        #region Methods

        /// <summary>
        /// Runs on the captured synchronization context, so the observable Children collection is
        /// only changed there.
        /// </summary>
        private void HandleLoadChildrenResult(LoadChildrenResult result, Action onLoadFailed)
        {
            if(result.Error != null) {
                onLoadFailed.Raise();
                return;
            }

            result.Children.Each(Children.Add);
        }

        #endregion
        
        #region Methods

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Reviewed")]
        private LoadChildrenResult LoadChildren()
        {
            try {
                // The query is lazy; it is only enumerated by OrderBy and ToList, which both
                // happen inside the try, so enumeration failures are also caught.
                var children = from child in _carbonObject
                               select new PathBuilderObjectNodeModel(child) { Parent = this };

                // Sorts by ObjectName with the default string comparer before the nodes are handed
                // back.
                return LoadChildrenResult.FromChildren(children.OrderBy(x => x.ObjectName));
            } catch(Exception e) {
                return LoadChildrenResult.FromError(e);
            }
        }
        #endregion

        /// <summary>
        /// Holds either a child list or an exception: each factory sets one and leaves the other
        /// null.
        /// </summary>
        private class LoadChildrenResult
        {
            private IList<PathBuilderObjectNodeModel> _children;

            private Exception _error;

            private LoadChildrenResult()
            {
            }

            #region Public Properties

            public IList<PathBuilderObjectNodeModel> Children {
                get => _children;
                private set => _children = value;
            }

            public Exception Error {
                get => _error;
                private set => _error = value;
            }

            #endregion

            public static LoadChildrenResult FromError(Exception e)
            {
                return new LoadChildrenResult { Error = e };
            }

            public static LoadChildrenResult FromChildren(IEnumerable<PathBuilderObjectNodeModel> task)
            {
                // Materializes the sequence here, so node creation and sorting run in the loading
                // task rather than later in the continuation.
                return new LoadChildrenResult { Children = task.ToList() };
            }
        }
    }
}
