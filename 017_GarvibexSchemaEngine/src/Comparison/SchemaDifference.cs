using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Filtering;
using Garvibex.SchemaEngine.SchemaElements;

namespace Garvibex.SchemaEngine.Comparison
{
    /// <summary>
    /// Encapsulates the differences between two <see cref="SysEntry"/> objects.
    /// </summary>
    public class SchemaDifference : IEnumerable<SchemaDifferenceField>
    {
        /// <summary>
        /// Collection of differences between the two objects encapsulated by this one.
        /// </summary>
        private readonly List<SchemaDifferenceField> _differenceFields = new List<SchemaDifferenceField>(0);

        /// <summary>
        /// New differences start selected, so every difference is scripted unless the user clears
        /// it.
        /// </summary>
        private bool _isSelected = true;

        /// <summary>
        /// Constructs a new <see cref="SchemaDifference"/> object.
        /// </summary>
        /// <param name="leftObject">Object from the "left" container.</param>
        /// <param name="rightObject">Object from the "right" container.</param>
        /// <param name="differenceType">Type of difference between the two objects</param>
        /// <param name="differenceFields">List of fields that describe the differences between the two objects.</param>
        public SchemaDifference(SysEntry leftObject, SysEntry rightObject, SchemaDifferenceType differenceType, IEnumerable<SchemaDifferenceField> differenceFields)
        {
            _leftObject = leftObject;
            _rightObject = rightObject;
            _differenceType = differenceType;

            // A null field list leaves the difference with no fields rather than failing, which is
            // how one-sided and equal objects are built.
            if(differenceFields != null)
                _differenceFields.AddRange(differenceFields);
        }

        /// <summary>
        /// Gets a friendly description of the difference(s) between the two objects.
        /// </summary>
        public override string ToString()
        {
            // The left object is preferred for the description; the right is used only when the
            // left is missing, as for objects that exist only in the right container.
            if(LeftObject != null)
                return LeftObject.ObjectDesriptiveName + " (" + LeftObject.RepresentativeNoun + ")";

            if(RightObject != null)
                return RightObject.ObjectDesriptiveName + " (" + RightObject.RepresentativeNoun + ")";

            // Both sides null gives an empty string rather than an exception.
            return string.Empty;
        }

        /// <summary>
        /// Gets the individual fields that specify the difference.
        /// </summary>
        public IList<SchemaDifferenceField> DifferenceFields
        {
            // This returns the live list, so callers that add or remove fields change this
            // difference directly.
            get { return _differenceFields; }
        }

        /// <summary>
        /// List of field differences as a string value.
        /// </summary>
        public string DifferenceFieldDescriptions
        {
            get
            {
                var fieldDifferenceDescriptions = new StringBuilder();

                // Each field becomes one line, for example "Name: A != B" followed by a line
                // break; no fields give an empty string.
                foreach(SchemaDifferenceField difference in _differenceFields)
                {
                    fieldDifferenceDescriptions.Append(difference.FieldName);
                    fieldDifferenceDescriptions.Append(": ");
                    fieldDifferenceDescriptions.Append(difference.LeftValue);
                    fieldDifferenceDescriptions.Append(" != ");
                    fieldDifferenceDescriptions.AppendLine(difference.RightValue);
                }

                return fieldDifferenceDescriptions.ToString();
            }
        }

        private readonly SysEntry _leftObject;

        /// <summary>
        /// Gets the object from the "left" container.
        /// </summary>
        public SysEntry LeftObject
        {
            get { return _leftObject; }
        }

        private readonly SysEntry _rightObject;

        /// <summary>
        /// Gets the object from the "right" container.
        /// </summary>
        public SysEntry RightObject
        {
            get { return _rightObject; }
        }

        private readonly SchemaDifferenceType _differenceType;

        /// <summary>
        /// Gets the type of the difference between the two objects.
        /// </summary>
        public SchemaDifferenceType DifferenceType
        {
            get { return _differenceType; }
        }

        /// <summary>
        /// Gets the difference object from the left or right side, depending on which object is not null.
        /// </summary>
        public SysEntry Object
        {
            get
            {
                // Only one side is null for one-sided differences, so this yields whichever object
                // exists, the left one when both do.
                return _leftObject ?? _rightObject;
            }
        }

        /// <summary>
        /// Gets the database object sub class of the difference objects.
        /// </summary>
        public DatabaseObjectSubClass ObjectSubClass
        {
            get
            {
                if(_leftObject != null) return _leftObject.ObjectSubClass;
                if(_rightObject != null) return _rightObject.ObjectSubClass;
                // Unknown is returned only when neither side holds an object.
                return DatabaseObjectSubClass.Unknown;
            }
        }

        /// <summary>
        /// Gets or sets a flag indicating whether or not this distinction is to be included
        /// for generation.
        /// </summary>
        /// <remarks>
        /// This does not specify whether or not this difference is currently selected in the UI.
        /// </remarks>
        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                _isSelected = value;
            }
        }

        public bool IsFiltered { get; set; }

        private RootFilter _matchingFilter;

        /// <summary>
        /// Gets or sets a reference to a filter which matches this difference, or null if no such filter exists.
        /// </summary>
        public RootFilter MatchingFilter
        {
            get { return _matchingFilter; }
            set { _matchingFilter = value; }
        }

        /// <summary>
        /// Gets the name of the filter that matches this object or an empty string if none exists.
        /// </summary>
        public string MatchingFilterName
        {
            get
            {
                return _matchingFilter == null ? string.Empty : _matchingFilter.Name;
            }
        }

        /// <summary>
        /// Gets or sets a user-defined tag on this object; not used internally.
        /// </summary>
        public object Tag { get; set; }

        /// <summary>
        /// The copy shares the field list, both objects and the filter with this instance, so
        /// changing fields on either affects both; only IsSelected, IsFiltered and Tag can then
        /// diverge.
        /// </summary>
        public SchemaDifference ShallowCopy()
        {
            return MemberwiseClone() as SchemaDifference;
        }

        IEnumerator<SchemaDifferenceField> IEnumerable<SchemaDifferenceField>.GetEnumerator()
        {
            // Enumeration walks the same list that DifferenceFields exposes, so it must not be
            // modified during a foreach.
            return _differenceFields.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _differenceFields.GetEnumerator();
        }
    }
}
