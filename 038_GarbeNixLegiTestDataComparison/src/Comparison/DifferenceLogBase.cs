namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;

    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Sql.RowStoreGrid;
    using GarbeNix.LegiTest.DataComparison.Aggregation;

    /// <summary>
    /// Base difference log class.
    /// </summary>
    public abstract class DifferenceLogBase
    {
        /// <summary>
        /// Serialization header for row pairs.
        /// </summary>
        protected const int RowPairHeader = 9534572;

        /// <summary>
        /// Header for aggregate results.
        /// </summary>
        protected const int AggregationPairHeader = 63272656;

        /// <summary>
        /// Serialization header for counts.
        /// </summary>
        protected const int CountsHeader = 23469264;

        /// <summary>
        /// Serialization header for ignore preferences.
        /// </summary>
        protected const int IgnorePreferencesHeader = 624356243;

        /// <summary>
        /// These are set only by the protected constructor that takes arguments. The parameterless
        /// constructor leaves every one of them null.
        /// </summary>
        private readonly ComparisonManifest manifest;

        private readonly IList<ITypeHandler> leftTypeHandlers;

        /// <summary>
        /// The type handler lists are stored as given, not copied, so later changes by the caller
        /// show up here and in the serialized output.
        /// </summary>
        private readonly IList<ITypeHandler> rightTypeHandlers;
        private readonly IList<AggregationPairResult> aggregationResults;
        private readonly IList<GridRowPair> gridRowPairs;

        /// <summary>
        /// Serialization version number.
        /// </summary>
        protected const int SerializationVersion = 2;

        /// <summary>
        /// Initializes a new instance of the <see cref="DifferenceLogBase" /> class.
        /// </summary>
        protected DifferenceLogBase()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DifferenceLogBase" /> class.
        /// </summary>
        /// <param name="manifest">Comparison manifest.</param>
        /// <param name="leftTypeHandlers">Left type handlers.</param>
        /// <param name="rightTypeHandlers">Right type handlers.</param>
        protected DifferenceLogBase(ComparisonManifest manifest, IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers)
        {
            if (manifest == null)
            {
                throw new ArgumentNullException("manifest");
            }

            if (leftTypeHandlers == null)
            {
                throw new ArgumentNullException("leftTypeHandlers");
            }

            if (rightTypeHandlers == null)
            {
                throw new ArgumentNullException("rightTypeHandlers");
            }

            this.manifest = manifest;
            this.leftTypeHandlers = leftTypeHandlers;
            this.rightTypeHandlers = rightTypeHandlers;
            this.aggregationResults = new List<AggregationPairResult>();
            this.gridRowPairs = new List<GridRowPair>();
        }

        /// <summary>
        /// Gets the manifest used for comparison.
        /// </summary>
        /// <value>Comparison manifest.</value>
        public ComparisonManifest Manifest
        {
            get
            {
                return this.manifest;
            }
        }

        /// <summary>
        /// Gets the left type handlers used for the comparison.
        /// </summary>
        /// <value>Left type handlers.</value>
        public IList<ITypeHandler> LeftTypeHandlers
        {
            get
            {
                return this.leftTypeHandlers;
            }
        }

        /// <summary>
        /// Gets the right type handlers used for the comparison.
        /// </summary>
        /// <value>Right type handlers.</value>
        public IList<ITypeHandler> RightTypeHandlers
        {
            get
            {
                return this.rightTypeHandlers;
            }
        }


        /// <summary>
        /// Gets number of left only rows.
        /// </summary>
        /// <value>Left only row count.</value>
        public long LeftOnlyRows { get; protected set; }

        /// <summary>
        /// Gets number of right only rows.
        /// </summary>
        /// <value>Right only row count.</value>
        public long RightOnlyRows { get; protected set; }

        /// <summary>
        /// Gets number of different rows.
        /// </summary>
        /// <value>Number of different rows.</value>
        public long DifferentRows { get; protected set; }

        /// <summary>
        /// Gets out of tolerance aggregate results
        /// </summary>
        /// <value>Number of aggregates out of tolerance.</value>
        public int AggregatesOutOfTolerance { get; protected set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not to ignore left only rows.
        /// </summary>
        public bool IgnoreLeftOnlyRows { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not to ignore right only rows.
        /// </summary>
        public bool IgnoreRightOnlyRows { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not to ignore different rows.
        /// </summary>
        public bool IgnoreDifferentRows { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not to ignore aggregate comparison.
        /// </summary>
        public bool IgnoreAggregates { get; set; }

        /// <summary>
        /// Gets the aggregate comparison results.
        /// </summary>
        protected IList<AggregationPairResult> AggregationResults
        {
            get
            {
                return this.aggregationResults;
            }
        }

        /// <summary>
        /// Gets the grid row pairs.
        /// </summary>
        protected IList<GridRowPair> GridRowPairs
        {
            get
            {
                return this.gridRowPairs;
            }
        }

        /// <summary>
        /// Serializes this instance.
        /// </summary>
        protected void Serialize(BinaryWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            // Version.
            writer.Write(SerializationVersion);

            this.Manifest.Serialize(writer);
            writer.WriteList(this.LeftTypeHandlers, TypeHandlerFactory.Write);
            writer.WriteList(this.RightTypeHandlers, TypeHandlerFactory.Write);

            // The ignore block is written before any tagged entry. Deserialize looks for it only
            // as the first tag after the handler lists.
            writer.Write(IgnorePreferencesHeader);

            writer.Write(this.IgnoreLeftOnlyRows);
            writer.Write(this.IgnoreRightOnlyRows);
            writer.Write(this.IgnoreDifferentRows);
            writer.Write(this.IgnoreAggregates);

            // Each entry carries its own tag, so row pairs and aggregation results can be read in
            // one loop without knowing any count ahead of time.
            foreach (var row in this.GridRowPairs)
            {
                // Row Data Entry
                writer.Write(RowPairHeader);

                // Write the row
                row.Serialize(writer, this.LeftTypeHandlers, this.RightTypeHandlers);
            }

            foreach (var row in this.AggregationResults)
            {
                // Aggregation Data Entry
                writer.Write(AggregationPairHeader);

                // Write the aggregation result
                row.Serialize(writer);
            }

            // CountsHeader ends the loop of tagged entries when reading, so it has to come after
            // every entry.
            writer.Write(CountsHeader);

            writer.Write(this.DifferentRows);
            writer.Write(this.LeftOnlyRows);
            writer.Write(this.RightOnlyRows);
        }

        /// <summary>
        /// Deserializes from reader specified.
        /// </summary>
        /// <param name="reader">Reader to deserialize from.</param>
        /// <returns>Deserialized object.</returns>
        protected static DifferenceLog Deserialize(BinaryReader reader)
        {
            return Deserialize(reader, Int32.MaxValue);
        }

        /// <summary>
        /// Deserializes from reader specified up to the maximum number of rows specified.
        /// </summary>
        /// <param name="reader">Reader to deserialize from.</param>
        /// <param name="rowCountLimit">Maximum # of rows to deserialize.</param>
        /// <returns>Deserialized object.</returns>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "DifferenceLog", Justification="Is correct.")]
        protected static DifferenceLog Deserialize(BinaryReader reader, int rowCountLimit)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var serializationVersion = reader.ReadInt32();

            // A version of zero or less is rejected. There is no upper limit, so a newer version
            // is read using this layout.
            if (serializationVersion > 0)
            {
                var manifest = ComparisonManifest.Deserialize(reader);
                var leftTypeHandlers = reader.ReadList(TypeHandlerFactory.Read);

                var rightTypeHandlers = reader.ReadList(TypeHandlerFactory.Read);

                bool ignoreLeftOnly = false;
                bool ignoreRightOnly = false;
                bool ignoreDiffRows = false;
                bool ignoreAggregates = false;

                // Version 2
                var mode = reader.ReadInt32();
                if (serializationVersion > 1 && mode == IgnorePreferencesHeader)
                {
                    ignoreLeftOnly = reader.ReadBoolean();
                    ignoreRightOnly = reader.ReadBoolean();
                    ignoreDiffRows = reader.ReadBoolean();
                    ignoreAggregates = reader.ReadBoolean();

                    mode = reader.ReadInt32();
                }

                var gridRowPair = new List<GridRowPair>();

                var aggregationResults = new List<AggregationPairResult>();

                // An unknown tag matches no case and reads nothing more. The next int is then
                // taken from the middle of the data, so stray tags throw the reading out of step.
                while (mode != CountsHeader)
                {
                    switch (mode)
                    {
                        case RowPairHeader:
                            // Every row is still deserialized even after the limit is reached,
                            // because the stream can only move forward past it; the row is simply
                            // dropped. A limit of 0 keeps no rows.
                            var gridRow = GridRowPair.Deserialize(reader, leftTypeHandlers, rightTypeHandlers);
                            if (gridRowPair.Count < rowCountLimit)
                            {
                                gridRowPair.Add(gridRow);
                            }

                            break;
                        case AggregationPairHeader:
                            var aggregateItem = AggregationPairResult.Deserialize(reader);
                            aggregationResults.Add(aggregateItem);
                            break;
                    }

                    mode = reader.ReadInt32();
                }

                // These counts come from the file as stored, so they stay correct after a limited
                // read drops rows.
                var differentRows = reader.ReadInt64();
                var leftOnlyRows = reader.ReadInt64();
                var rightOnlyRows = reader.ReadInt64();

                return new DifferenceLog(manifest, leftTypeHandlers, rightTypeHandlers, gridRowPair, aggregationResults, differentRows, leftOnlyRows, rightOnlyRows) { IgnoreLeftOnlyRows = ignoreLeftOnly, IgnoreRightOnlyRows = ignoreRightOnly, IgnoreDifferentRows = ignoreDiffRows, IgnoreAggregates = ignoreAggregates };
            }

            throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, "Could not deserialize DifferenceLog instance with serialization version of {0}", serializationVersion));
        }
    }
}
