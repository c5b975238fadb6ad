/*
 * Describes one change to an object's references, keyed by reference key and carrying a path and
 * reference type. It applies that change to an ICarbonObject through the object's AddReference and
 * RemoveReference methods and returns the patch that reverses it. Add and Change entries keep all
 * three values, while Remove entries keep only the key.
 */
using System;
using System.Linq;

namespace GarbeNix.CarbonFramework
{
    public class CarbonPatchReference
    {
        #region Private Fields
        private string _path;
        private string _referenceKey;
        private string _referenceType;
        #endregion

        #region Constructors and Destructors
        /// <summary>
        /// referenceKey is required, and null or empty throws; path and type may be empty, as in
        /// Remove entries.
        /// </summary>
        internal CarbonPatchReference(string referenceKey, string path, string referenceType, CarbonPatchAction action)
        {
            if (string.IsNullOrEmpty(referenceKey))
            {
                throw new ArgumentNullException("referenceKey");
            }

            Action = action;
            ReferenceKey = referenceKey;
            Path = path;
            ReferenceType = referenceType;
        }
        #endregion

        #region Public Properties
        public CarbonPatchAction Action { get; private set; }

        public string Path
        {
            get { return _path; }
            private set { _path = value; }
        }

        public string ReferenceKey
        {
            get { return _referenceKey; }
            private set { _referenceKey = value; }
        }

        public string ReferenceType
        {
            get { return _referenceType; }
            private set { _referenceType = value; }
        }
        #endregion

        #region Public Methods and Operators
        public static CarbonPatchReference Add(ICarbonObjectReference reference)
        {
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }

            return new CarbonPatchReference(
                reference.ReferenceKey, reference.Path, reference.ReferenceType, CarbonPatchAction.Add);
        }

        public static CarbonPatchReference Change(ICarbonObjectReference reference)
        {
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }

            return new CarbonPatchReference(
                reference.ReferenceKey, reference.Path, reference.ReferenceType, CarbonPatchAction.Change);
        }

        public static CarbonPatchReference Remove(ICarbonObjectReference reference)
        {
            if (reference == null)
            {
                throw new ArgumentNullException("reference");
            }

            return Remove(reference.ReferenceKey);
        }

        /// <summary>
        /// The current reference is read before the object is modified, so the undo patch carries
        /// the old path and type. Actions other than Change, Add and Remove change nothing and
        /// return null.
        /// </summary>
        public CarbonPatchReference ApplyTo(ICarbonObject @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            CarbonPatchReference result = null;

            switch (Action)
            {
                case CarbonPatchAction.Change:
                    // First throws InvalidOperationException when no reference has this key, so a
                    // Change fails before the object is touched.
                    result = 
                        Change(@object.References.First(x => x.ReferenceKey == ReferenceKey));
                    // A reference is changed by removing it and then adding a new one with the
                    // patch's path and type under the same key.
                    @object.RemoveReference(ReferenceKey);
                    @object.AddReference(new CarbonObjectReference(ReferenceKey, Path, ReferenceType));
                    break;
                case CarbonPatchAction.Add:
                    // The undo of an Add is a Remove by key only.
                    result = Remove(ReferenceKey);
                    @object.AddReference(new CarbonObjectReference(ReferenceKey, Path, ReferenceType));
                    break;
                case CarbonPatchAction.Remove:
                    // As with Change, First throws if the key is absent, so nothing is removed in
                    // that case.
                    result = Add(@object.References.First(x => x.ReferenceKey == ReferenceKey));
                    @object.RemoveReference(ReferenceKey);
                    break;
            }

            return result;
        }
        #endregion

        #region Methods
        private static CarbonPatchReference Remove(string referenceKey)
        {
            return new CarbonPatchReference(referenceKey, string.Empty, string.Empty, CarbonPatchAction.Remove);
        }
        #endregion
    }
}
