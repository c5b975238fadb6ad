using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.Contracts.Core
{
    /// <summary>
    /// Defines an item which can act in the param repl space to supply data.
    /// </summary>
    public interface IDataDrivenDataTarget : INotifyPropertyChanged
    {
        /// <summary>
        /// Gets or sets the UniqueId of the IGridDataProvider being used to execute queries.
        /// </summary>
        Guid GridDataProviderId { get; set; }

        /// <summary>
        /// Gets or sets the ITestStepAction that represents the grid action associate with this data target. 
        /// </summary>
        ITestStepAction Action { get; set; }

        /// <summary>
        /// Gets or sets the query text used to retrieve data.
        /// </summary>
        string Query { get; set; }

        /// <summary>
        /// Gets or sets whether this target should be available in the param repl space.
        /// </summary>
        bool IsEnabled { get; set; }

        /// <summary>
        /// Gets or sets whether this target needs an update. Usually this is set when dependent action is removed or updated.
        /// </summary>
        bool RequiresUpdate { get; set; }

        /// <summary>
        /// Gets column information about columns available for this data target.
        /// </summary>
        IEnumerable<GridColumn> Columns { get; }

        /// <summary>
        /// Sets column data based on a sample execution of the targeted query.
        /// </summary>
        void SetColumnData(IGrid sampleGrid);

        /// <summary>
        /// Gets the owning test.
        /// </summary>
        ITest OwningTest { get; }

        /// <summary>
        /// Takes values from a sample execution of the targeted query and gives them to an <see cref="IParameterProvider"/> that can use them as definitions for parameter replacement.
        /// </summary>
        void ApplySampleValues(IParameterProvider parameterProvider);
    }
}
