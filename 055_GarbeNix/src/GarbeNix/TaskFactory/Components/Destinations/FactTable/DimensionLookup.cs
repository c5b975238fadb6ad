using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
	public class DimensionColumn
	{
		string _columnName;
		string _alias;
		object _defaultValue;
		bool _include;
		string _id = string.Empty;

		public DimensionColumn()
		{
			// Each instance gets a fresh GUID so FindColumnById can tell columns apart even when
			// names or aliases repeat.
			_id = System.Guid.NewGuid().ToString();
		}

		public DimensionColumn(string columnName, string alias, string defaultValue)
		{
			// Only the column name is required; a null alias or default value is accepted.
			if (string.IsNullOrEmpty(columnName)) throw new System.ArgumentNullException("columnName");

			ColumnName = columnName;
			Alias = alias;
			// The string is stored as object; other code may assign non-string defaults through
			// the property.
			DefaultValue = defaultValue;
			_id = System.Guid.NewGuid().ToString();
		}

        /// <summary>
        /// Gets or sets the ID of this column.
        /// </summary>
        public string ID
        {
            get { return _id; }
            // The setter lets a stored ID be put back, keeping references to this column stable
            // across reloads.
            set { _id = value; }
        }

		/// <summary>
		/// Gets and sets the name of the column in the dimension table. For example CustomerAlternateKey
		/// </summary>
		public string ColumnName
		{
			get { return _columnName; }
			set { _columnName = value; }
		}

        /// <summary>
        /// Gets and sets the alias to use to display in the input columns dropdown.
        /// For example, the Customer Alternate Key
        /// </summary>
		public string Alias
		{
			get { return _alias; }
			set { _alias = value; }
		}

		/// <summary>
		/// Gets and sets the default value to use when the dimension record is not found. This property is used
		/// when the lookup failure action is set to SetToDefault.
		/// </summary>
		public object DefaultValue
		{
			get { return _defaultValue; }
			set { _defaultValue = value; }
		}

		/// <summary>
		/// Gets and sets whether this column represents a column in the dimension table that we need to 
		/// select from the fact records.
		/// </summary>
		public bool Include
		{
			get { return _include; }
			set { _include = value; }
		}
	}

	public class DimensionLookup
	{
		string _dimensionTableName;
		string _dimensionTableAlias;
		List<DimensionColumn> _dimensionColumns;
		string _lookupCriteria;
		/// <summary>
		/// With the parameterless constructor this stays at its default of 0, which is Fail.
		/// </summary>
		LookupFailureActionEnum _lookupFailureAction;

		/// <summary>
		/// Leaves DimensionColumns null, so FindColumnById throws until the list is assigned.
		/// </summary>
		public DimensionLookup()
		{
		}

		public DimensionLookup(string dimensionTableName, string dimensionTableAlias, string lookupCriteria, List<DimensionColumn> dimensionColumns, LookupFailureActionEnum lookupFailureAction)
		{
			// The alias is not checked, because DisplayName falls back to the table name when it
			// is null or empty.
			if (string.IsNullOrEmpty(dimensionTableName)) throw new System.ArgumentNullException("dimensionTableName");
			// An empty criteria string is accepted; only null is rejected.
			if (lookupCriteria == null) throw new System.ArgumentNullException("lookupCriteria");
			if (dimensionColumns == null) throw new System.ArgumentNullException("dimensionColumns");

			DimensionTableName = dimensionTableName;
			LookupCriteria = lookupCriteria;
			DimensionColumns = dimensionColumns;
			LookupFailureAction = lookupFailureAction;
			DimensionTableAlias = dimensionTableAlias;
		}

		/// <summary>
		/// Gets the name to display in the component dimensions grids. This would be the alias or the name of the
		/// table if the alias is null or empty.
		/// </summary>
		public string DisplayName
		{
			get
			{
				if (string.IsNullOrEmpty(DimensionTableAlias))
				{
					return DimensionTableName;
				}

				return DimensionTableAlias;
			}
		}

		/// <summary>
		/// Returns the dimension column with the given ID.
		/// </summary>
		public DimensionColumn FindColumnById(string id)
		{
			// Returns null when no column matches, and the first match if IDs were ever set to the
			// same value.
			return this.DimensionColumns.FirstOrDefault(c => c.ID == id);
		}

		/// <summary>
		/// Gets and sets the name of the dimension table. For example, DimCustomer
		/// </summary>
		public string DimensionTableName
		{
			get { return _dimensionTableName; }
			set { _dimensionTableName = value; }
		}

		/// <summary>
		/// Gets and sets the alias of the dimension table. The alias will be available as an input to
		/// package expressions. For example, DimCust would be available as DimCust.CustomerAlternateKey.
		/// </summary>
		public string DimensionTableAlias
		{
			get { return _dimensionTableAlias; }
			set { _dimensionTableAlias = value; }
		}

		/// <summary>
		/// Gets and sets the dimension columns. This would map to the column in the dimension table
		/// and the column that will be available in input formulas.
		/// </summary>
		public List<DimensionColumn> DimensionColumns
		{
			get { return _dimensionColumns; }
			set { _dimensionColumns = value; }
		}

		/// <summary>
		/// Gets and sets lookup criteria to lookup the dimension key. For example, CustomerAlternateKey = 4.
		/// </summary>
		public string LookupCriteria
		{
			get { return _lookupCriteria; }
			set { _lookupCriteria = value; }
		}

		/// <summary>
		/// Gets and sets the action to use when the dimension record is not found.
		/// </summary>
		public LookupFailureActionEnum LookupFailureAction
		{
			get { return _lookupFailureAction; }
			set { _lookupFailureAction = value; }
		}

		/// <summary>
		/// The numbers are fixed explicitly, so renumbering would change the meaning of values
		/// already stored as integers.
		/// </summary>
		public enum LookupFailureActionEnum
		{
            /// <summary>
            /// Fail the load when the lookup fails.
            /// </summary>
			Fail = 0,

            /// <summary>
            /// Set the dimension columns to the default value
            /// </summary>
            [Description("Set To Default")]
            SetToDefault = 1
		}
	}
}
