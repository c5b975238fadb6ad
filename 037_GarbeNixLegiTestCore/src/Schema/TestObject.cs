using System;
using System.CodeDom;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Interfaces;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    /// Base class for either an <see cref="ITestSuite"/> or a <see cref="ITest"/>.
    /// </summary>
    public abstract class TestObject : ITestObject, INotifyPropertyChanged, INamedComponent
    {
        #region Private Fields

        internal const string UniqueIdAttributeName = "uniqueId";
        internal const string NameAttributeName = "name";
        internal const string IsEnabledAttributeName = "isEnabled";
        private ITestObject _parent;
        private bool _isEnabled;
        private PropertyChangedEventHandler _propertyChanged;
        private const string _isEnabledString = "IsEnabled";
        private string _name;
        private string oldName;
        internal const string NamePropertyName = "Name";
        private readonly ObservableCollection<string> _validationErrors;
        private readonly ObservableCollection<IQuickFix> _quickFixes;
        #endregion Private Fields

        /// <summary>
        /// Gets the type of this test object.
        /// </summary>
        public abstract TestObjectType TestObjectType { get; }

        /// <summary>
        /// Gets the display name of the component type.
        /// </summary>
        public abstract string ComponentTypeName { get; }

        /// <summary>
        /// Initializes a new instance of the <see cref="TestObject"/> class.
        /// </summary>
        protected TestObject()
        {
            // Both collections are readonly and created only here. Callers may keep a reference,
            // because the instances are never replaced.
            _validationErrors = new ObservableCollection<string>();
            _quickFixes = new ObservableCollection<IQuickFix>();
            _isEnabled = true;
            _isValid = true;

            // Each object gets a new id. ReadFromXElement overwrites it on load, and
            // ChangeUniqueId replaces it on copy.
            UniqueId = Guid.NewGuid();
        }

        /// <remarks>
        /// Change event is raised by parameters 
        /// <see cref="IsValid"/>, <see cref="EditingName"/>, and <see cref="SetDirty"/> or 
        /// not considered changes of the actual element and thus do not actually set the dirty
        /// flag in the owning suite.
        /// </remarks>
        [SuppressMessage("Microsoft.Design",
            "CA1030:UseEventsWhereAppropriate",
            Justification = "Event raising method.")]
        protected void RaisePropertyChanged(string propertyName)
        {
            // Listeners are notified before the dirty flag is set, so handlers see the new value
            // whether or not the suite becomes dirty.
            _propertyChanged.Raise(this, propertyName);

            //IsInvalidOrUnused is a calculated property depending on IsValid and IsUnused, thus only have to be notified about
            //if either of these two changes.
            //SetDirty will do the job for adding elements and also modifying, but not for naming an element.
            if (propertyName != IsValidString
                && propertyName != EditingNameString
                && propertyName != "IsDirty"
                && propertyName != IsInvalidOrUnusedString
                && propertyName != IsUnusedString
                && propertyName != IsParameterizedString)
            {
                SetDirty();
            }
        }

        #region ITestObject interface implementation

        /// <summary>
        /// Occurs when a property value changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler handler = _propertyChanged;
                PropertyChangedEventHandler previousHandler;
                do
                {
                    previousHandler = handler;
                    PropertyChangedEventHandler newHandler = (PropertyChangedEventHandler)Delegate.Combine(previousHandler, value);

                    // CompareExchange only stores the combined delegate if the field still holds
                    // the value read before, so handlers added at the same moment on other threads
                    // are not lost. On a race the loop retries with the newer delegate.
                    handler =
                        System.Threading.Interlocked.CompareExchange(ref _propertyChanged, newHandler, previousHandler);
                } while (handler != previousHandler);
            }
            remove
            {
                PropertyChangedEventHandler handler = _propertyChanged;
                PropertyChangedEventHandler previousHandler;
                do
                {
                    previousHandler = handler;
                    PropertyChangedEventHandler newHandler = (PropertyChangedEventHandler)Delegate.Remove(previousHandler, value);

                    // Same lock-free retry as in add. Delegate.Remove returns null when the last
                    // handler goes, which leaves the field empty again.
                    handler =
                        System.Threading.Interlocked.CompareExchange(ref _propertyChanged, newHandler, previousHandler);
                } while (handler != previousHandler);
            }
        }

        /// <summary>
        /// Sets the <see cref="ITestSuite"/> in this hierarchy dirty.
        /// </summary>
        public void SetDirty()
        {
            // Dirty state travels up the Parent chain, so only the root object's OnRootSetDirty
            // ever runs. A child with no parent is treated as its own root.
            if (Parent != null)
            {
                Parent.SetDirty();
                return;
            }

            OnRootSetDirty();
        }

        /// <summary>
        /// Gets/sets if the test or suite is enabled.
        /// </summary>
        public bool IsEnabled
        {
            get { return _isEnabled; }
            set
            {
                if (_isEnabled == value)
                {
                    return;
                }

                _isEnabled = value;

                RaisePropertyChanged(_isEnabledString);
            }
        }

        /// <summary>
        /// Overridable callback for dirty pattern.
        /// </summary>
        protected virtual void OnRootSetDirty()
        {
        }

        /// <summary>
        /// Helper method for raising the <see cref="ITestSuite"/> as dirty when a collection is changed.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void ChildCollectionChanged(object sender, EventArgs e)
        {
            SetDirty();
        }

        /// <summary>
        /// Helper method for raising the <see cref="ITestSuite"/> as dirty when a collection is changed. This method is needed for collections
        /// based on INotifyPropertyChanged and IDisposible when items are changed that are monitored for PropertyChange.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void ChildCollectionChangedWithNotification(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e != null)
            {
                var newItems = e.NewItems;
                if (newItems != null)
                {
                    // Subscribing to added items lets later edits inside an item mark the suite
                    // dirty, not just adding or removing the item.
                    newItems.OfType<INotifyPropertyChanged>()
                        .Each(x => x.PropertyChanged += ChildItemPropertyChanged);
                }
            }

            if (e != null)
            {
                var oldItems = e.OldItems;
                if (oldItems != null)
                {
                    // Removed items are unsubscribed so they no longer mark this suite dirty and
                    // are not kept alive by this handler.
                    oldItems.OfType<INotifyPropertyChanged>()
                        .Each(x => x.PropertyChanged -= ChildItemPropertyChanged);
                }
            }

            // Called even when e is null, so any collection change marks the suite dirty.
            SetDirty();
        }

        private void ChildItemPropertyChanged(object sender, EventArgs e)
        {
            SetDirty();
        }

        [SuppressMessage("Microsoft.Design",
            "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Required for compiler to understand expected expression tree.")]
        public CodeExpression GetParameterExpression<T>(Expression<Func<T>> property)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            //Get the compiled function to retrieve the default value for the given property.
            Func<T> compiledFunction = property.Compile();
            // The expression is compiled and run once here to take the property's current value as
            // the default of the generated lookup.
            return GetParameterExpression(property, compiledFunction());
        }

        [SuppressMessage("Microsoft.Design",
            "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Required for compiler to understand expected expression tree.")]
        protected CodeExpression GetParameterExpression<T>(Expression<Func<T>> property, T defaultValue)
        {
            return GetParameterExpression(property, new CodePrimitiveExpression(defaultValue));
        }

        [SuppressMessage("Microsoft.Design",
            "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Required for compiler to understand expected expression tree.")]
        protected CodeExpression GetParameterExpression<T>(Expression<Func<T>> property,
            CodeExpression defaultValue)
        {
            string name = PropertyHelper.GetPropertyName(property);

            // Emits a call of the form GetTypedParameter<T>(new Guid("..."), "PropertyName",
            // default) on the parameter provider field. The id is written in "D" format with the
            // invariant culture, so the generated code reads the same on every machine.
            return
                new CodeMethodInvokeExpression(
                    new CodeMethodReferenceExpression(ParameterProvider.FieldReference, "GetTypedParameter",
                        new CodeTypeReference(typeof(T))),
                    new CodeObjectCreateExpression(typeof(Guid),
                        new CodePrimitiveExpression(UniqueId.ToString("D",
                            CultureInfo.InvariantCulture)))
                    , new CodePrimitiveExpression(name), defaultValue);
        }

        [SuppressMessage("Microsoft.Design",
            "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Required for compiler to understand expected expression tree.")]
        [SuppressMessage("Microsoft.Design",
            "CA1004:GenericMethodsShouldProvideTypeParameter",
            Justification = "Considered.")]
        protected static CodeExpression GetParameterExpression<T>(string parameterName, CodeExpression defaultValue)
        {
            // Unlike the overload above, this lookup is keyed only by the parameter name, with no
            // owning object id.
            return new CodeMethodInvokeExpression(
                new CodeMethodReferenceExpression(ParameterProvider.FieldReference, "GetTypedParameter",
                    new CodeTypeReference(typeof(T))),
                new CodePrimitiveExpression(parameterName),
                defaultValue);
        }

        [SuppressMessage("Microsoft.Design",
            "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Is correct.")]
        public T GetParameterizedValue<T>(Expression<Func<T>> property)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            //Get the owning suite.
            ITestSuite owningSuite = this.EffectiveOwningSuite();
            if (owningSuite == null)
            {
                //We do not have an owning suite, just resolve normally.
                return property.Compile()();
            }

            //Get the owning test.
            ITest owningTest = this.EffectiveOwningTest();

            // A new provider is built on each call for the owning test, which may be null, and the
            // value is resolved under this object's UniqueId.
            var provider = owningSuite.CreateParameterProvider(owningTest);

            return provider.GetTypedParameter(UniqueId, property);
        }


        /// <summary>
        /// Gets/sets the parent of this object.
        /// </summary>
        public ITestObject Parent
        {
            get { return _parent; }
            set { _parent = value; }
        }


        /// <summary>
        /// Gets/sets the name of this object.
        /// </summary>
        public string Name
        {
            get { return _name; }
            set
            {
                // Any assignment, even an unchanged one, ends name editing.
                EditingName = false;

                if (_name == value)
                {
                    return;
                }

                // Null or blank input becomes "Unnamed", so Name is never set to an empty value
                // here. The equality check runs first, so assigning a blank value always raises a
                // change, even when the name is already "Unnamed".
                if (string.IsNullOrWhiteSpace(value))
                {
                    value = "Unnamed";
                }

                // OldName keeps the value from before the last real rename. It is null after the
                // first assignment.
                OldName = _name;

                _name = value;

                RaisePropertyChanged(NamePropertyName);
            }
        }

        public string OldName
        {
            get { return oldName; }
            set { oldName = value; }
        }

        /// <summary>
        /// Sets the validation errors on this instance based 
        /// on the provided <see cref="IValidationResult"/>.
        /// </summary>
        /// <param name="result"></param>
        protected void SetValidationResult(IValidationResult result)
        {
            if (result == null)
            {
                throw new ArgumentNullException("result");
            }

            // Errors are replaced as a whole, not merged. IsValid is set last, so listeners to it
            // already see the new error list.
            _validationErrors.Clear();
            result.ValidationErrorMessages.Each(_validationErrors.Add);
            IsValid = result.IsValid;
        }

        /// <summary>
        /// Contains all error messages that occurred during the build operation.
        /// </summary>
        public ObservableCollection<string> ValidationErrors
        {
            get { return _validationErrors; }
        }

        /// <summary>
        /// Contains all available quickfixes for validation errors.
        /// </summary>
        public ObservableCollection<IQuickFix> QuickFixes
        {
            get { return _quickFixes; }
        }

        public Guid UniqueId { get; protected set; }

        /// <summary>
        /// Changes the unique id of this object. Also updates the <paramref name="mappingDictionary"/>.
        /// </summary>
        /// <param name="mappingDictionary"></param>
        public void ChangeUniqueId(IDictionary<Guid, Guid> mappingDictionary)
        {
            Guid oldUniqueId = UniqueId;

            // A new random id replaces the old one, and mappingDictionary maps old to new so
            // references held elsewhere can be remapped. A null dictionary skips the mapping.
            UniqueId = Guid.NewGuid();

            if (mappingDictionary != null)
            {
                mappingDictionary[oldUniqueId] = UniqueId;
            }
        }

        /// <summary>
        /// Represents common XML-serialization.
        /// </summary>
        /// <param name="element"></param>
        protected void AddToXElement(XContainer element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Attribute names here must match those in ReadFromXElement, or saved files will not
            // load back.
            element.Add(Name.ToXAttribute(NameAttributeName));
            element.Add(UniqueId.ToXAttribute(UniqueIdAttributeName));
            element.Add(IsEnabled.ToXAttribute(IsEnabledAttributeName));
        }

        /// <summary>
        /// Represents common XML-deserialization.
        /// </summary>
        /// <param name="element"></param>
        protected void ReadFromXElement(XElement element)
        {
            //Name
            string name = element.GetChildAttributeValue(NameAttributeName);
            // A missing or blank name leaves the current name untouched.
            if (!string.IsNullOrWhiteSpace(name))
            {
                Name = name;
            }

            //IsEnabled
            bool isEnabled = element.ParseChildAttribute(IsEnabledAttributeName,
                XAttributeParsers.Boolean(x => IsEnabled = x));

            // When the parser returns false, IsEnabled is set back to true.
            if (!isEnabled)
            {
                IsEnabled = true;
            }

            //UniqueId
            element.ParseChildAttribute(UniqueIdAttributeName,
                XAttributeParsers.Guid(x => UniqueId = x));
        }

        #endregion ITestObject interface implementation

        #region IParameterizedObject interface implementation

        private bool _isParameterized;

        /// <summary>
        /// Gets/sets if this test object is parameterized.
        /// </summary>
        /// <remarks>
        /// Changing this property on purpose doesn't set the owning test dirty.
        /// </remarks>
        public bool IsParameterized
        {
            get { return _isParameterized; }
            set
            {
                if (_isParameterized == value)
                {
                    return;
                }

                _isParameterized = value;

                RaisePropertyChanged(IsParameterizedString);
            }
        }

        #endregion IParameterizedObject interface implementation

        #region ICoverageOptimizationProvider interface implementation

        private const string IsInvalidOrUnusedString = "IsInvalidOrUnused";

        public bool IsInvalidOrUnused
        {
            get
            {
                // Derived flag. IsValid and IsUnused both raise this name as well, so bindings
                // refresh when either one changes.
                return !IsValid || IsUnused;
            }
        }

        private const string IsParameterizedString = "IsParameterized";

        private const string IsUnusedString = "IsUnused";
        /// <summary>
        /// See <see cref="IsInvalidOrUnused"/>, flag only used for coverage optimization.
        /// </summary>
        private bool _isUnused;

        /// <summary>
        /// Gets/sets the unused flag, only used for coverage optimization.
        /// </summary>
        public bool IsUnused
        {
            get { return _isUnused; }
            set
            {
                if (_isUnused == value)
                {
                    return;
                }

                // IsInvalidOrUnused is raised right after, since it depends on this value. Neither
                // name marks the suite dirty.
                _isUnused = value;
                RaisePropertyChanged(IsUnusedString);
                RaisePropertyChanged(IsInvalidOrUnusedString);
            }
        }

        private const string IsValidString = "IsValid";

        private bool _isValid;

        /// <summary>
        /// Gets the valid flag.
        /// </summary>
        public bool IsValid
        {
            get { return _isValid; }
            // Only SetValidationResult changes this from outside the setter. It starts as true, so
            // a new object counts as valid until it is first validated.
            private set
            {
                if (_isValid == value)
                {
                    return;
                }

                _isValid = value;
                RaisePropertyChanged(IsValidString);
                RaisePropertyChanged(IsInvalidOrUnusedString);
            }
        }

        #endregion ICoverageOptimizationProvider interface implementation

        #region INamedComponent interface implementation

        private const string EditingNameString = "EditingName";
        private bool _editingName;

        /// <summary>
        /// Gets/sets the status of the name editing behavior.
        /// </summary>
        public bool EditingName
        {
            get { return _editingName; }
            set
            {
                if (_editingName == value)
                {
                    return;
                }

                _editingName = value;
                RaisePropertyChanged(EditingNameString);
            }
        }

        private string _iconGeometry;

        public string IconGeometry
        {
            get { return _iconGeometry; }
            set { _iconGeometry = value; }
        }

        #endregion INamedComponent interface implementation

        private ITestCategory _testCategory;

        public ITestCategory TestCategory
        {
            get { return _testCategory; }
            set { _testCategory = value; }
        }
    }
}
