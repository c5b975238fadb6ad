namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Xml.Linq;
    using Common.Helper;
    using Common.Serialization;
    using Contracts;
    using DefaultDataGenerator;
    using Factories;
    using Properties;

    /// <summary>
    /// Shared base for every data source: holds the name, the outputs and the generated table, and
    /// snapshots itself as XML so an edit can be rolled back.
    /// </summary>
    [Guid("32D0A9CF-C2AA-4249-B7C9-60793AEE4FF3")]
    public abstract class DataGenerationDataSourceBase : IDataGenerator, INotifyPropertyChanged, IXElementSerializable, IEditableObject
    {
        private const string IdAttributeName = "Id";
        private const string NameAttributeName = "Name";
        private const string OutputsElementName = "Outputs";
        /// <summary>
        /// Unseeded until ApplySeed runs, so values differ between runs unless a seed is applied
        /// first.
        /// </summary>
        private Random _random = new Random();

        private DataTable _data;
        private string _name;
        private XElement _backup;

        protected DataGenerationDataSourceBase(string elementName, Guid uniqueId)
        {
            if (string.IsNullOrWhiteSpace(elementName))
            {
                throw new ArgumentNullException("elementName");
            }

            ElementName = elementName;
            Id = uniqueId;

            Outputs = new ObservableCollection<IDataGeneratorOutput>();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public string ElementName
        {
            get;
            private set;
        }

        //// ReSharper disable UnusedMemberInSuper.Global
        public abstract string DisplayName { get; }

        public IDataGenerationSolution Solution
        {
            get;
            set;
        }

        public DataTable Data
        {
            get
            {
                return _data;
            }

            protected set
            {
                // Reference comparison for DataTable, so assigning the same table again raises no
                // change notification.
                if (Equals(value, _data))
                {
                    return;
                }

                _data = value;
                RaisePropertyChanged("Data");
            }
        }

        public Guid Id
        {
            get;
            private set;
        }

        public bool IsRowGenerated
        {
            get;
            protected set;
        }

        public string Name
        {
            get
            {
                // An unnamed source reports its DisplayName, so Name is never null for
                // serialization unless DisplayName is.
                return _name ?? DisplayName;
            }

            set
            {
                if (value == _name)
                {
                    return;
                }

                _name = value;
                // The Name attribute constant doubles as the property name, so renaming either
                // breaks binding notifications.
                RaisePropertyChanged(NameAttributeName);
            }
        }

        public IList<IDataGeneratorOutput> Outputs
        {
            get;
            private set;
        }
        //// ReSharper restore UnusedMemberInSuper.Global

        protected bool IsExecuted
        {
            get;
            set;
        }

        protected int RowIndex
        {
            get;
            set;
        }

        protected Random Random
        {
            get
            {
                return _random;
            }
        }

        public abstract IDataGenerator CreateNewInstance();

        public abstract void GenerateNextRow();

        public abstract GeneratorEditor CreateEditor(IDataGenerationSolution solution, IList<IDataGeneratorOutput> implicitOutputs);

        /// <summary>
        /// Appends " (2)", " (3)" and so on until no other data source in the solution shares the
        /// name, ignoring case; this instance itself is excluded so an already unique name is kept.
        /// </summary>
        public void EnsureUniqueName(IDataGenerationSolution solution)
        {
            if (solution == null)
            {
                throw new ArgumentNullException("solution");
            }

            var name = Name;

            var count = 1;
            while (solution.DataSources.Where(x => !ReferenceEquals(x, this)).Any(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase)))
            {
                // Always built from the original Name, not the last candidate, so the result is "X
                // (3)" rather than "X (2) (3)".
                name = string.Format(CultureInfo.CurrentCulture, "{0} ({1})", Name, ++count);
            }

            Name = name;
        }


        public void BeginEdit()
        {
            //// When edit begins, create a backup so that any changes made can be canceled without compromising
            //// the state of the object. The backup is created from XML at the moment because the underlying code,
            //// that actually performs edits, is unknown (specific generator interface editor views are responsible
            //// for this operation).
            _backup = ToXElement();
        }

        /// <summary>
        /// Restores from the snapshot taken in BeginEdit; without a prior BeginEdit nothing is
        /// restored.
        /// </summary>
        public void CancelEdit()
        {
            if (_backup != null)
            {
                // FromXElement adds outputs only when no output of that name exists, so the current
                // outputs are cleared first and rebuilt from the snapshot.
                Outputs.Clear();
                FromXElement(_backup);
            }

            _backup = null;
        }

        /// <summary>
        /// Empties and disposes the table before dropping it, then resets outputs and the executed
        /// flag so the next run starts from scratch.
        /// </summary>
        public virtual void ClearData()
        {
            if (Data != null)
            {
                if (Data.Rows != null)
                {
                    Data.Rows.Clear();
                }

                Data.Columns.Clear();
                Data.Dispose();
            }

            Data = null;
            ClearGeneratedValues();

            IsExecuted = false;
        }

        /// <summary>
        ///     Clears the generated values from the configured outputs.
        /// </summary>
        /// <remarks>
        ///     Called when the downstream sequence requires values to be generated from the current
        ///     index. For example, in Stacked Data Sources, this method is called on inactive child
        ///     Data Sources to reset the output values. This allows a child Data Source to be changed
        ///     back to its initial state to start a new stack element from its first value.
        /// </remarks>
        public virtual void ClearGeneratedValues()
        {
            if (Outputs != null)
            {
                Outputs.Each(x => x.ClearGeneratedValues());
            }

            ResetIsRowGenerated();
        }

        /// <summary>
        ///     Automatically detect the best available output for the given column.
        /// </summary>
        /// <param name="column">The column.</param>
        /// <returns>An instance of <see cref="IDataGeneratorOutput" />, or null if none can be autodetected.</returns>
        /// <exception cref="ArgumentNullException">Thrown if <paramref name="column" /> is null.</exception>
        public IDataGeneratorOutput DetectBestAvailableOutputForColumn(IDataGenerationColumn column)
        {
            if (column == null)
            {
                throw new ArgumentNullException("column");
            }

            if (column.InternalDataType == null)
            {
                throw new InvalidOperationException("The InternalDataType must be specified in order to detect a suitable data generation output.");
            }

            // Every column gets a default output named after the column, typed from its internal
            // data type and nullability.
            return new DefaultDataGeneratorOutput(column.Name, new DataSourceOutputSettings(column.InternalDataType, column.IsNullable));
        }

        public void EndEdit()
        {
            _backup = null;
        }

        public virtual void ApplySeed(int seed)
        {
            //// When implemented in a derived type, scramble the seed for all outputs; however,
            //// many data generators will not be able to be scrambled, like the Predefined Value
            //// data generator and the Stacked Data Source generator, and in those cases the seed
            //// should just be passed through unchanged.
            _random = new Random(seed);
        }

        public virtual void Execute()
        {
            //// Allows for any setup that the data generator needs to setup
            //// before it can begin generating values.
        }

        public virtual void FromXElement(XElement element)
        {
            //// Deserialize Outputs.
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // The element name must match this source's ElementName, ignoring case, so XML for one
            // source type cannot load into another.
            if (string.IsNullOrWhiteSpace(element.Name.LocalName) || !string.Equals(element.Name.LocalName, ElementName, StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException(Strings.InvalidParameterValue, "element");
            }

            Name = element.GetChildAttributeValue(NameAttributeName);
            // An element with only attributes is valid and leaves the outputs as they are.
            if (!element.HasElements)
            {
                return;
            }

            var outputsElement = element.Element(OutputsElementName);
            if (outputsElement == null || !outputsElement.HasElements)
            {
                return;
            }

            foreach (var output in outputsElement.Elements().Select(DataGeneratorOutputFactory.CreateGeneratorOutputFromXElement))
            {
                // Unnamed outputs and names already present, ignoring case, are skipped, so
                // loading twice does not duplicate outputs.
                if (string.IsNullOrWhiteSpace(output.Name) || Outputs.Any(x => string.Equals(output.Name, x.Name, StringComparison.OrdinalIgnoreCase)))
                {
                    continue;
                }

                Outputs.Add(output);
            }
        }

        public virtual XElement ToXElement()
        {
            //// Serialize Outputs.
            if (string.IsNullOrWhiteSpace(Name))
            {
                throw new ArgumentException(Strings.The_AdoNetDataGenerationDataSource_name_must_be_populated);
            }

            // Written in the same shape FromXElement reads: Name and Id attributes plus an Outputs
            // child, even when it is empty.
            var element = new XElement(
                ElementName,
                Name.ToXAttribute(NameAttributeName),
                Id.ToXAttribute(IdAttributeName));

            var outputsNode = new XElement(OutputsElementName);
            foreach (var output in Outputs)
            {
                outputsNode.Add(output.ToXElement());
            }

            element.Add(outputsNode);

            return element;
        }

        public virtual void LoadOutputs()
        {
            //// Allows any extra set up to be preformed by the data generator after a solution has been loaded.
        }

        public virtual void ResetIsRowGenerated()
        {
            IsRowGenerated = false;
        }

        [NotifyPropertyChangedInvocator]
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is event raiser.")]
        protected virtual void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged.Raise(this, propertyName);
        }
    }
}
