using System;
using System.ComponentModel.Composition;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    /// <summary>
    /// This data generator output is listed in the data source output dropdown. It is implicit to the static grid
    /// data source and has consistent information across all static grid data sources in the stack.
    /// </summary>
    [Export(typeof(IDataGeneratorOutput))]
    public class StackedDataSourceOutput : IDataGeneratorOutput
    {
        #region Private variables

        private const string StackedDataSourceOutputElementName = "StackedDataSourceOutput";
        private const string IdAttributeName = "Id";
        private const string NameAttributeName = "Name";

        private IDataGeneratorOutput _target;

        private static readonly Guid OutputTypeId = new Guid("70701B22-85C6-4339-BDC6-3B8B41EF0613");

        #endregion

        #region Properties

        /// <summary>
        /// Gets and sets the name of the output
        /// </summary>
        public string Name
        {
            get { return _name; }
            set
            {
                if (_name == value)
                {
                    return;
                }

                _name = value;
                // The event fires only when the name actually changes, so assigning the same value
                // raises nothing.
                PropertyChanged.Raise(this, NamePropertyName);
            }
        }

        #endregion

        #region Event Handlers

        public event PropertyChangedEventHandler PropertyChanged; 

        #endregion

        #region ICloneable Members


        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new object that is a copy of this instance.
        /// </returns>
        public object Clone()
        {
            // Only the name is copied; the clone has no target and no settings until they are
            // assigned.
            return new StackedDataSourceOutput { Name = Name };
        }

        #endregion

        #region IDataGeneratorOutput Members

        /// <summary>
        /// Gets the id of the data generator output
        /// </summary>
        public Guid Id
        {
            get { return OutputTypeId; }
        }

        /// <summary>
        /// Called when a new target is created for this output
        /// </summary>
        /// <param name="target"></param>
        public void SetTarget(IDataGeneratorOutput target)
        {
            _target = target;

            // The column and its constraints are copied only when both sides have settings and a
            // column is assigned; otherwise the target keeps its own settings unchanged.
            if (_target != null && _target.Settings != null && Settings != null && Settings.DataGenerationColumn != null)
            {
                _target.Settings.DataGenerationColumn = Settings.DataGenerationColumn;
                _target.Settings.ApplyConstraintsFrom(Settings.DataGenerationColumn);
            }
        }

        /// <summary>
        /// Generates the current output value based on the settings assigned to it.
        /// </summary>
        /// <returns></returns>
        public object GenerateOutput()
        {
            // With no target attached, every value read through this output is null and writes are
            // dropped.
            return _target == null
                       ? null
                       : _target.GenerateOutput();
        }

        /// <summary>
        /// Gets the settings for the specified output
        /// </summary>
        public IDataGeneratorOutputSettings Settings { get; set; }

        private const string NamePropertyName = "Name";

        private string _name;

        /// <summary>
        /// Gets the current generated value.
        /// </summary>
        /// <returns></returns>
        public object GetGeneratedValue()
        {
            return _target == null ? null : _target.GetGeneratedValue();
        }

        /// <summary>
        /// Sets the currently generated value.
        /// </summary>
        /// <param name="value"></param>
        public void SetGeneratedValue(object value)
        {
            if (_target != null)
            {
                _target.SetGeneratedValue(value);
            }
        }

        /// <summary>
        /// Clears the generated value.
        /// </summary>
        public void ClearGeneratedValues()
        {
            if (_target != null)
            {
                _target.ClearGeneratedValues();
            }
        }

        #endregion

        #region IXElementSerializable Members

        /// <summary>
        /// Converts the instance to an <see cref="XElement"/>
        /// </summary>
        /// <returns>
        /// An XElement representing the instance.
        /// </returns>
        public XElement ToXElement()
        {
            // The Id written here is the fixed output type id, shared by every instance; it is not
            // read back on load.
            return new XElement(StackedDataSourceOutputElementName,
                                Name.ToXAttribute(NameAttributeName),
                                Id.ToXAttribute(IdAttributeName));
        }

        /// <summary>
        /// Populates the current instance from the given XML element
        /// </summary>
        /// <param name="element">
        /// An <see cref="XElement"/> that represents the <see cref="StackedDataSourceOutput"/>.
        /// </param>
        /// <exception cref="ArgumentException">Thrown if the element name doesn't match the expected element name.</exception>
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            if (element.Name.LocalName != StackedDataSourceOutputElementName)
            {
                throw new ArgumentException(
                    string.Format(CultureInfo.CurrentCulture,
                                  Strings.The_element_name_was_not_equal_to_XXX,
                                  StackedDataSourceOutputElementName),
                    "element");
            }

            // Only the name is restored; the target and settings must be supplied again after
            // loading.
            Name = element.GetChildAttributeValue(NameAttributeName);
        }

        #endregion
    }
}
