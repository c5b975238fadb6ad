#define CODE_ANALYSIS

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

using Telerik.WinControls.UI;

namespace GarbeNix.UI.PropertyGrid
{
    /// <summary>
    /// Represents a validated item within a <see cref="System.Windows.Forms.PropertyGrid"/> control.
    /// </summary>
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass", Justification="The two classes share the same name in a generic and non-generic variant.")]
    public abstract class ValidatedPropertyStoreItem : PropertyStoreItem
    {
        #region Members

        private string _displayName;

        #endregion


        /// <summary>
        /// True when the current value differs from what was last saved; the grid saves these items
        /// after every value change.
        /// </summary>
        public abstract bool IsDirty { get; }
        
        public abstract Action ResetValueToDefault { get; }

        public abstract Action SaveDirtyValue { get; }

        public abstract Action SaveValue { get; }

        /// <summary>
        /// Receives the raw object from the grid; on false the grid cancels the edit and shows
        /// errorMessage on the item.
        /// </summary>
        public abstract bool Validate(object newValue, out string errorMessage);


        #region Constructors

        /// <summary>
        /// The base key is category, an underscore and the property name, e.g. "General_Timeout",
        /// so equal property names in different categories stay distinct in the store.
        /// </summary>
        protected ValidatedPropertyStoreItem(Type propertyType,
                                              string propertyName,
                                              string displayName,
                                              object value,
                                              string description,
                                              string category)
            : base(
                propertyType,
                String.Concat(category, "_", propertyName),
                value,
                description,
                category)
        {
            // All four strings are required; an empty string is rejected the same as null, and
            // both raise ArgumentNullException.
            if (String.IsNullOrEmpty(propertyName))
            {
                throw new ArgumentNullException("propertyName");
            }

            if (String.IsNullOrEmpty(displayName))
            {
                throw new ArgumentNullException("displayName");
            }

            if (String.IsNullOrEmpty(description))
            {
                throw new ArgumentNullException("description");
            }

            if (String.IsNullOrEmpty(category))
            {
                throw new ArgumentNullException("category");
            }

            // This is so that the correct display name will be displayed in the property
            // grid even when this class is wrapped in a helper class.
            this.Attributes.Add(new DisplayNameAttribute(displayName));

            // For internal consumption within the actual class.
            this.DisplayName = displayName;
        }

        #endregion


        #region Properties

        #region Hidden Properties

        /// <remarks>This has been hidden because we do not want the end user to set the dictionary.</remarks>
        [SuppressMessage("Microsoft.Design",
                         "CA1002:DoNotExposeGenericLists",
                         Justification = "Inheritance of third party property")]
        [SuppressMessage("Microsoft.Usage",
                         "CA2227:CollectionPropertiesShouldBeReadOnly",
                         Justification = "Inheritance of third party property")]
        public sealed override List<Attribute> Attributes
        {
            // Sealed so derived items cannot replace the list that holds the DisplayNameAttribute
            // added in the constructor.
            get
            {
                return base.Attributes;
            }
            set
            {
                base.Attributes = value;
            }
        }

        #endregion


        #region Item Properties

        /// <summary>
        /// Gets or sets the display name for the property.
        /// </summary>
        public string DisplayName
        {
            get { return _displayName; }
            // Set only by the constructor, so it always holds the non-empty name also given to the
            // DisplayNameAttribute.
            private set { _displayName = value; }
        }

        /// <summary>
        /// When overriden in a derived class, gets an override for the editor type of the
        /// property.
        /// </summary>
        /// <value>The type of the override editor, or <see langword="null"/> if no override is to be applied.</value>
        /// <remarks>Unlike the editor object from <see cref="CreateEditor"/> this type will not always be used as the editor (i.e. the built-in editors).</remarks>
        public virtual Type OverrideEditorType
        {
            // Consulted only when CreateEditor returns null; null here keeps the grid's own editor
            // choice.
            get { return null; }
        }

        /// <summary>
        /// Gets or sets the property value.
        /// </summary>
        public override object Value
        {
            get { return base.Value; }
            set { base.Value = value; }
        }

        #endregion

        #endregion


        #region Methods

        /// <summary>
        /// A non-null editor takes precedence over OverrideEditorType.
        /// </summary>
        public virtual IValueEditor CreateEditor() { return null; }

        /// <summary>
        /// Called for tracked items after the grid has initialised whichever editor it uses,
        /// including built-in ones.
        /// </summary>
        public virtual void InitializeEditor(IValueEditor editor) { return; }

        #endregion
    }
}
