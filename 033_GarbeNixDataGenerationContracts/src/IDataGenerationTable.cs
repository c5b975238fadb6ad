/*
 * Contract for one table in the project. It covers its names, columns, foreign keys and attached
 * generators, and generation settings such as row count, batch size, seed, and the truncate or
 * reuse-existing choices. It also carries status flags for busy, processed and error states. The
 * collections are get-only, with Add and Clear methods declared beside them, and Merge takes
 * another table to combine into this one.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Xml.Linq;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Serialization;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IDataGenerationTable : INotifyPropertyChanged, IXElementSerializable
    {
        int BatchSize { get; set; }

        ObservableCollection<IDataGenerationColumn> Columns { get; }

        DateTime CreationDate { get; set; }

        ObservableCollection<IDataGenerator> DataGenerators { get; }

        ObservableCollection<IDataGenerationForeignKey> ForeignKeys { get; }

        bool IsBusy { get; set; }

        bool IsColumnOutputsError { get; }

        bool IsProcessed { get; set; }
        
        bool IsInvalidColumnSettingsError { get; set; }

        bool IsTableSchemaNotSupported { get; set; }

        bool IsTruncateData { get; set; }

        bool IsUseExistingData { get; set; }

        DateTime ModifiedDate { get; set; }

        long NumberOfRowsToGenerate { get; set; }

        Guid ProviderId { get; set; }

        /// <summary>
        /// Get-only, unlike SchemaName and TableName, which can be set.
        /// </summary>
        string QualifiedTableName { get; }

        string SchemaName { get; set; }

        int Seed { get; set; }

        string TableName { get; set; }

        bool UsePredictableDataGeneration { get; set; }

        void AddColumns(IEnumerable<IDataGenerationColumn> columns);

        void AddDataGenerator(IDataGenerator dataGenerator);

        void AddForeignKey(IDataGenerationForeignKey foreignKey);

        void ClearColumns();

        void FromXElement(XElement element, IDataGenerationSolution dataGenerationSolution);

        void Merge(IDataGenerationTable dataSourceTable);

        /// <summary>
        /// The new keyword hides an inherited ToXElement with the same signature, so a call made
        /// through this interface type binds to this declaration.
        /// </summary>
        new XElement ToXElement(IDataGenerationSolution dataGenerationSolution);
    }
}
