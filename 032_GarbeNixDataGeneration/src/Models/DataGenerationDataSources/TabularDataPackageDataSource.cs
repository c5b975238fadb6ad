// ReSharper disable RedundantThisQualifier

using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using LumenWorks.Framework.IO.Csv;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.TabularData;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.DefaultDataGenerator;

namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    /// <summary>
    /// Defines a data source that loads data from a persona package
    /// </summary>
    [Export(typeof(IDataGenerator))]
    public sealed class TabularDataPackageDataSource : DataGenerationDataSourceBase, IDisposable
    {
        #region Constructor

        /// <summary>
        /// Creates a new instance of <see cref="TabularDataPackageDataSource"/> class.
        /// </summary>
        public TabularDataPackageDataSource() : base(TabularDataPackageSourceElementName,
                                                     TabularDataPackageSourceDataSourceId)
        {
            // A row index of -1 marks that no row has been read yet.
            this.RowIndex = -1;
            this.ResourceFileSchema = new TabularDataSchema(); // ensure object initialized

            // With a maximum of 10, skip values are drawn from 1 to 9, because the upper bound of
            // Random.Next is exclusive.
            _quasiRandomSkipMax = 10;
            _usedSkipValues = new HashSet<int>();

            SetQuasiRandomSkipNumber();
        }

        #endregion

        #region IDataGenerator Members

        /// <summary>
        /// Gets the display name.
        /// </summary>
        public override string DisplayName
        {
            get { return Properties.Strings.TabularDataPackageDataSource; }
        }

        #endregion

        #region Private Members

        private static readonly Guid TabularDataPackageSourceDataSourceId =
            new Guid(@"a17ea0ab-9f37-48a5-a996-5b7647cadad8");

        private const string TabularDataPackageSourceElementName = "TabularDataPackageDataSource";
        private const string ResourceFilePathPropertyName = "ResourceFilePath";
        private const string ResourceFileSchemaPropertyName = "ResourceFileSchema";
        private const string PackageFilePathPropertyName = "PackageFilePath";

        private string _packageFilePath;
        private string _resourceFilePath;
        private TabularDataSchema _resourceFileSchema;

        private StreamReader _streamReader;
        private CsvReader _csvReader;
        private TabularDataReader _dataReader;
        private readonly int _quasiRandomSkipMax;
        private HashSet<int> _usedSkipValues;
        private int _currentSkipValue;

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the package file path.
        /// </summary>
        public string PackageFilePath
        {
            get { return _packageFilePath; }
            set
            {
                if (_packageFilePath == value)
                {
                    return;
                }

                _packageFilePath = value;
                this.RaisePropertyChanged(PackageFilePathPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the resource file path.
        /// </summary>
        public string ResourceFilePath
        {
            get { return _resourceFilePath; }
            set
            {
                if (_resourceFilePath == value)
                {
                    return;
                }

                _resourceFilePath = value;
                this.RaisePropertyChanged(ResourceFilePathPropertyName);
            }
        }

        /// <summary>
        /// Gets or sets the resource file schema.
        /// </summary>
        public TabularDataSchema ResourceFileSchema
        {
            get { return _resourceFileSchema; }
            set
            {
                if (value == null || _resourceFileSchema == value)
                {
                    return;
                }

                _resourceFileSchema = value;
                this.RaisePropertyChanged(ResourceFileSchemaPropertyName);
            }
        }

        #endregion

        #region Private Methods

        private void CreateOutputs()
        {
            // Existing outputs are kept as they are, so a schema changed later does not rebuild
            // them.
            if (this.Outputs.Any())
            {
                return;
            }

            if (this.ResourceFileSchema != null && this.ResourceFileSchema.Fields != null)
            {
                foreach (var field in this.ResourceFileSchema.Fields)
                {
                    this.Outputs.Add(new DefaultDataGeneratorOutput(field.Name,
                                                                    new DataSourceOutputSettings(TabularDataTypeHelper.GetFieldType(field), true)));
                }
            }
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <returns>A new instance.</returns>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope",
            Justification = "The point is to return a workable intance, not a disposed one")]
        public override IDataGenerator CreateNewInstance()
        {
            return new TabularDataPackageDataSource();
        }

        /// <summary>
        /// Initializes the current instance by reading the data and preparing to generate rows.
        /// </summary>
        public override void Execute()
        {
            if (this.IsExecuted)
            {
                return;
            }

            // The checks run before any reader is opened, so a bad path throws without changing
            // IsExecuted.
            if (string.IsNullOrWhiteSpace(this.ResourceFilePath) || FileHelper.IsValidFileName(this.ResourceFilePath) == false)
            {
                throw new InvalidDataException("Invalid resource file name.");
            }

            // make sure the path given is valid
            if (!File.Exists(this.ResourceFilePath))
            {
                throw new FileNotFoundException(string.Format(System.Globalization.CultureInfo.CurrentCulture, "'{0}' does not exist.", this.ResourceFilePath));
            }

            InstantiateReaders();

            this.IsExecuted = true;
        }

        public override void ClearData()
        {
            base.ClearData();

            this.DisposeReaders();
        }

        public override void LoadOutputs()
        {
            base.LoadOutputs();

            // outputs were implicitly created
            this.CreateOutputs();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Generates the next row.
        /// </summary>
        public override void GenerateNextRow()
        {
            if (!this.IsExecuted)
            {
                throw new InvalidOperationException("The data source must be executed before retrieving the next row of data.");
            }

            if (_dataReader == null)
            {
                throw new InvalidOperationException("Unable to generate row: data reader is null");
            }

            // Each call advances the reader by the current skip count, so consecutive outputs are
            // that many rows apart.
            for (int i = 0; i < _currentSkipValue; i++)
            {
                // On end of file the readers are reopened from the first row and a new skip value
                // is chosen.
                if (!_dataReader.Read())
                {
                    // Source exhausted -- reset and start again w/ new random skip value
                    Reset();
                    SetQuasiRandomSkipNumber();
                    // Resetting to 0 and then incrementing means the loop takes skip minus one
                    // further reads after this one.
                    i = 0; // reset loop control
                    _dataReader.Read();    
                }
            }

            // Values are read from the CSV reader that the data reader wraps, so both must point
            // to the same current row.
            var target = Math.Min(Outputs.Count, _csvReader.FieldCount);

            for (int index = 0; index < target; index++)
            {
                Outputs[index].SetGeneratedValue(_csvReader[index]);
            }

            // indicate that the current (newly-generated) row is available
            IsRowGenerated = true;
        }

        private void SetQuasiRandomSkipNumber()
        {
            // A new Random is created on each call, and calls made close together can share a seed
            // and give the same value.
            var random = new Random();

            // Set a quasi-random skip value, ensuring not inside used skip values (helps avoid loops as time goes on)
            _currentSkipValue = random.Next(1, _quasiRandomSkipMax); // lower bound is inclusive, upper bound is exclusive
            // The used set is cleared once it holds half the maximum, which is 5 of the 9 possible
            // values with a maximum of 10, so the retry loop below always has unused values to
            // find.
            if (_usedSkipValues.Count >= Math.Floor(_quasiRandomSkipMax * .5))
            {
                _usedSkipValues.Clear();
            }

            while (_usedSkipValues.Contains(_currentSkipValue))
            {
                _currentSkipValue = random.Next(1, _quasiRandomSkipMax);
            }

            // Add it to used skip values
            _usedSkipValues.Add(_currentSkipValue);
        }

        private void InstantiateReaders()
        {
            try
            {
                _streamReader = new StreamReader(this.ResourceFilePath);

                // The first line is treated as a header, malformed lines are skipped, and missing
                // fields become null.
                _csvReader = new CsvReader(_streamReader, true)
                {
                    DefaultParseErrorAction = ParseErrorAction.AdvanceToNextLine,
                    MissingFieldAction = MissingFieldAction.ReplaceByNull
                };

                _dataReader = new TabularDataReader(_csvReader, this.ResourceFileSchema.Fields);
            }
            catch
            {
                // reset the flag
                this.IsExecuted = false;

                // tidy up
                DisposeReaders();

                // re-throw
                throw;
            }
        }

        private void DisposeReaders()
        {
            // Readers are disposed from the outermost wrapper inward, and each field is set to
            // null so a second call does nothing.
            if (_dataReader != null)
            {
                _dataReader.Dispose();
                _dataReader = null;
            }

            if (_csvReader != null)
            {
                _csvReader.Dispose();
                _csvReader = null;
            }

            if (_streamReader != null)
            {
                _streamReader.Dispose();
                _streamReader = null;
            }
        }

        private void Reset()
        {
            DisposeReaders();
            InstantiateReaders();
        }

        /// <summary>
        /// Gets a UI editor for the generator.
        /// </summary>
        /// <returns></returns>
        public override GeneratorEditor CreateEditor(IDataGenerationSolution solution,
                                                     IList<IDataGeneratorOutput> implicitOutputs)
        {
            return new GarbeNix.DataGeneration.GeneratorInterfaces.TabularDataPackageSourceEditor(solution, this);
        }

        /// <summary>
        /// Populates the current instance from the given XML element
        /// </summary>
        /// <param name="element">
        /// An <see cref="XElement"/> that represents the <see cref="TabularDataPackageDataSource"/>.
        /// </param>
        /// <exception cref="ArgumentException">Thrown if the element name doesn't match the expected element name.</exception>
        public override void FromXElement(XElement element)
        {
            base.FromXElement(element);

            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            this.PackageFilePath = element.GetChildAttributeValue(PackageFilePathPropertyName);
            this.ResourceFilePath = element.GetChildAttributeValue(ResourceFilePathPropertyName);

            // The schema is read into the existing instance; the setter is not called, so no
            // change notification is raised.
            element.DeserializeChild(ResourceFileSchemaPropertyName, ResourceFileSchema);

            this.CreateOutputs();
        }

        /// <summary>
        /// Converts the instance to an <see cref="XElement"/>
        /// </summary>
        /// <returns>
        /// An XElement representing the instance.
        /// </returns>
        public override XElement ToXElement()
        {
            var xml = base.ToXElement();

            // Null paths are written as empty attributes.
            xml.Add(this.PackageFilePath == null ? string.Empty.ToXAttribute(PackageFilePathPropertyName) : this.PackageFilePath.ToXAttribute(PackageFilePathPropertyName),
                    this.ResourceFilePath == null ? string.Empty.ToXAttribute(ResourceFilePathPropertyName) : this.ResourceFilePath.ToXAttribute(ResourceFilePathPropertyName),
                    this.ResourceFileSchema.ToXElement(ResourceFileSchemaPropertyName));

            return xml;
        }

        #endregion

        #region IDisposable Members

        ~TabularDataPackageDataSource()
        {
            this.Dispose(false);
        }

        private bool _disposed;

        private void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {
                    DisposeReaders();
                }

                // The used set is cleared on both the dispose and finalizer paths; it is the only
                // managed state touched from the finalizer.
                _usedSkipValues.Clear();
                _usedSkipValues = null;

                _disposed = true;
            }
        }

        #endregion
    }
}
