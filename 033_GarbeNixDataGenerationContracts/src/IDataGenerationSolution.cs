/*
 * Top-level contract for a generation project. It holds connection details, SQL text for before
 * and after execution, the data sources with one selected, and the tables with one selected. It
 * has a get-only unique id and parameterization provider, and it notifies listeners of property
 * changes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Messages;
using GarbeNix.Common.Parameterization;

namespace GarbeNix.DataGeneration.Contracts
{
    public interface IDataGenerationSolution : INotifyPropertyChanged, IXElementSerializable
    {
        Guid UniqueId { get; }

        IParameterizationProvider ParameterizationProvider { get; }

        string ConnectionString { get; set; }

        string Filepath { get; set; }

        string Name { get; set; }

        string PreExecuteSql { get; set; }

        string PostExecuteSql { get; set; }

        ObservableCollection<IDataGenerator> DataSources { get; }

        IDataGenerator SelectedDataSource { get; set; }

        IEnumerable<IDataGenerationTable> Tables { get; set; }

        IDataGenerationTable SelectedTable { get; set; }
    }
}
