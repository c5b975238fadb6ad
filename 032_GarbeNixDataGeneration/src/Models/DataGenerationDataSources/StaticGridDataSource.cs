using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.DefaultDataGenerator;

namespace GarbeNix.DataGeneration.Models.DataGenerationDataSources
{
    /// <summary>
    /// Defines a data source that loads data from a data reader and generate values based on the rows contained in static grid
    /// </summary>
    [Export(typeof (IDataGenerator))]
    public sealed class StaticGridDataSource : DataGenerationDataSourceBase
    {
        #region Private members

        private const string StaticGridDataSourceId = "{3222E926-444C-4BE1-884B-3269735C27D3}";
        private const string StaticGridDataSourceElementName = "StaticGridDataSource";
        private const string GridElementName = "Grid";
        private const string IsDiskBasedAttributeName = "isDiskBased";

        private Grid _grid;
        private IEnumerator<IGridRow> _gridEnumerator;

        #endregion

        #region Constructor

        public StaticGridDataSource() : base(StaticGridDataSourceElementName,
                                             new Guid(StaticGridDataSourceId))
        {
        }

        #endregion

        #region IDataGenerator Members

        /// <summary>
        /// Gets the display name
        /// </summary>
        public override string DisplayName
        {
            get { return Properties.Strings.StaticGridDataSource_DisplayName_Static_Grid_Data_Source; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this static grid data source is disk based or not.
        /// </summary>
        public bool IsDiskBased { get; set; }

        #endregion

        #region IPersonaDataGenerator Members

        /// <summary>
        /// Defines the types supported by the data source
        /// </summary>
        public static IEnumerable<Type> SupportedTypes
        {
            get
            {
                return
                    new[]
                        {
                            typeof (byte), typeof (byte[]), typeof (char), typeof (DateTime), typeof (decimal),
                            typeof (double), typeof (float),
                            typeof (Guid), typeof (int), typeof (long), typeof (short), typeof (string), typeof (TimeSpan)
                        };
            }
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Gets a value indicating whether this instance has data.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance has data; otherwise, <c>false</c>.
        /// </value>
        public bool HasData
        {
            get { return _grid != null; }
        }

        /// <summary>
        /// Gets the data reader that is associated with this instance.
        /// </summary>
        /// <returns>The <see cref="IDataReader"/> created.</returns>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Not appropriate for returning a new disposable.")]
        public IDataReader GetDataReader()
        {
            if (_grid == null)
            {
                throw new InvalidOperationException("Cannot get data from a static grid data source with no grid set.");
            }

            // the grid reader just wraps the grid and doesn't have any resources itself,
            // so don't worry about returning an undisposed instance
            return new GridReader(_grid);
        }

        /// <summary>
        /// Fills a grid from the given data reader.
        /// </summary>
        /// <param name="reader">The data reader.</param>
        public void FillFromDataReader(IDataReader reader)
        {
            // The data source keeps the grid, as it keeps a deserialized one.
            Fill(new Grid(reader, IsDiskBased));
        }

        /// <summary>
        /// Fills a grid with the data from the given <see cref="DataTable"/>.
        /// </summary>
        /// <param name="table">The table.</param>
        public void FillFromDataTable(DataTable table)
        {
            if (table == null)
            {
                throw new ArgumentNullException("table");
            }

            Fill(new Grid(table.CreateDataReader(), IsDiskBased));
        }

        /// <summary>
        /// Fills a grid from the given grid.
        /// </summary>
        /// <param name="grid">The grid.</param>
        public void FillFromGrid(IGrid grid)
        {
            // The source grid is copied through a reader so the copy follows this instance's
            // IsDiskBased setting.
            using (var reader = new GridReader(grid))
            {
                Fill(new Grid(reader, IsDiskBased));
            }
        }

        private void Fill(Grid grid)
        {
            _grid = grid;
            CreateOutputs();
        }

        private void CreateOutputs()
        {
            // Outputs are rebuilt from scratch on every fill, one per grid column in column order,
            // so earlier output objects are discarded.
            Outputs.Clear();

            if (_grid != null)
            {
                for (int index = 0; index < _grid.ColumnCount; index++)
                {
                    var typeHandler = _grid.TypeHandlers[index];
                    var type = typeHandler.ColumnType;
                    var outputSettings = new DataSourceOutputSettings(type, true);
                    var output = new DefaultDataGeneratorOutput(typeHandler.ColumnName, outputSettings);
                    Outputs.Add(output);
                }
            }
        }

        #endregion

        #region Base class overrides

        /// <summary>
        /// Generates a new instance of a static grid data source.
        /// </summary>
        /// <returns></returns>
        public override IDataGenerator CreateNewInstance()
        {
            return new StaticGridDataSource();
        }

        /// <summary>
        /// Populates the current instance from the given XML element
        /// </summary>
        /// <param name="element">
        /// An <see cref="XElement"/> that represents the <see cref="StaticGridDataSource"/>.
        /// </param>
        /// <exception cref="ArgumentException">Thrown if the element name doesn't match the expected element name.</exception>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "KeepOpen = true")]
        public override void FromXElement(XElement element)
        {
            base.FromXElement(element);

            // IsDiskBased must be read before the grid is deserialized because it decides how the
            // grid is stored.
            element.ParseChildAttribute(IsDiskBasedAttributeName, XAttributeParsers.Boolean(x => IsDiskBased = x));

            var gridElement = element.Elements(GridElementName).FirstOrDefault();

            if (gridElement != null)
            {
                // The grid is stored as base64 text of a GZip-compressed binary stream; this must
                // mirror the layout written by ToXElement.
                using (var stream = new MemoryStream(Convert.FromBase64String(gridElement.Value)))
                {
                    using (
                        var compressionWrapper = new System.IO.Compression.GZipStream(stream,
                                                                                       System.IO.Compression.
                                                                                           CompressionMode.
                                                                                           Decompress,
                                                                                       true))
                    {
                        using (var reader = new BinaryReader(compressionWrapper, Encoding.UTF8))
                        {
                            _grid = Grid.Deserialize(reader, IsDiskBased);
                        }
                    }
                }
            }

            // Outputs are rebuilt even when no grid element exists, which leaves the output list
            // empty.
            CreateOutputs();
        }

        /// <summary>
        /// Generates the next row, creating new data when it runs out of rows in the
        /// static grid.
        /// </summary>
        /// <exception cref="System.InvalidOperationException">Thrown when the grid has not been set.</exception>
        public override void GenerateNextRow()
        {
            // A row already generated for this cycle is kept until ClearData resets the flag.
            if (IsRowGenerated)
            {
                // nothing to do
                return;
            }

            if (_grid == null)
            {
                throw new InvalidOperationException(
                    "Cannot generate rows from a static grid data source with no grid set.");
            }

            if (_gridEnumerator == null)
            {
                _gridEnumerator = _grid.GetEnumerator();
            }

            // When the grid is exhausted the enumeration restarts at the first row, so rows repeat
            // in a cycle.
            if (!_gridEnumerator.MoveNext())
            {
                _gridEnumerator.Dispose();
                _gridEnumerator = _grid.GetEnumerator();

                // A second failed move right after a restart means the grid has no rows at all.
                if (!_gridEnumerator.MoveNext())
                {
                    // 'empty' grid
                    throw new InvalidOperationException(
                        "Cannot generate rows from a static grid data source with an empty grid.");
                }
            }

            var current = _gridEnumerator.Current;
            // Only columns present both as outputs and in the grid are filled; extra outputs keep
            // their previous values.
            var target = Math.Min(Outputs.Count, _grid.ColumnCount);

            for (var index = 0; index < target; index++)
            {
                Outputs[index].SetGeneratedValue(current[index]);
            }

            IsRowGenerated = true;
        }

        /// <summary>
        /// Converts the instance to an <see cref="XElement"/>
        /// </summary>
        /// <returns>
        /// An XElement representing the instance.
        /// </returns>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "KeepOpen = true")]
        public override XElement ToXElement()
        {
            var root = base.ToXElement();

            root.Add(IsDiskBased.ToXAttribute(IsDiskBasedAttributeName));

            XElement gridElement = null;

            if (_grid != null)
            {
                // The GZip stream is opened with leaveOpen set, so the memory stream can still be
                // read after the compressor is disposed and flushed.
                using (var stream = new MemoryStream())
                {
                    using (
                        var compressionWrapper = new System.IO.Compression.GZipStream(stream,
                                                                                       System.IO.Compression.
                                                                                           CompressionMode.
                                                                                           Compress,
                                                                                       true))
                    {
                        using (var writer = new BinaryWriter(compressionWrapper, Encoding.UTF8))
                        {
                            _grid.Serialize(writer);
                        }
                    }

                    // ToArray is called only after the compressor is disposed, so the compressed
                    // data is complete.
                    gridElement = new XElement(GridElementName, Convert.ToBase64String(stream.ToArray()));
                }
            }

            if (gridElement != null)
            {
                root.Add(gridElement);
            }

            return root;
        }

        /// <summary>
        /// Removes all actual values from the data source, but only as for as this class of instances is concerned
        /// </summary>
        public override void ClearData()
        {
            base.ClearData();

            // Dropping the enumerator makes the next generated row start again from the first grid
            // row.
            if (_gridEnumerator != null)
            {
                _gridEnumerator.Dispose();
                _gridEnumerator = null;
            }
        }

        /// <summary>
        /// Gets a UI editor for the generator.
        /// </summary>
        /// <returns></returns>
        public override GeneratorEditor CreateEditor(IDataGenerationSolution solution,
                                                     IList<IDataGeneratorOutput> implicitOutputs)
        {
            return new GarbeNix.DataGeneration.GeneratorInterfaces.StaticGridDataSourceEditor(solution, this,
                                                                                                    implicitOutputs);
        }

        public override void LoadOutputs()
        {
            base.LoadOutputs();
            CreateOutputs();
        }

        #endregion
    }
}
