using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Data;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Details statistics column usage, if any
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public class SysStatisticsColumn : global::Garvibex.SchemaEngine.SchemaElements.SysSubEntry, IComparable
	{
        
        private bool _isValid;
		private int _statsColumnID;
		private int _columnID;
        
        /// <summary>
		/// Whether or not this object is valid (e.g. there is actual data present)
		/// </summary>
		[XmlIgnore()]
		public bool IsValid
		{
			get
			{
				return _isValid;
			}
		}


		/// <summary>
		/// ID of the statistic column (or <see langword="0"/>)
		/// </summary>
		public int StatsColumnID
		{
			get
			{
				return _statsColumnID;
			}
			set
			{
				_statsColumnID = value;
			}
		}
		/// <summary>
		/// The ID of the column that is part of the statistics
		/// </summary>
		public int ColumnID
		{
			get
			{
				return _columnID;
			}
			set
			{
				_columnID = value;
			}
		}
        
        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        public SysStatisticsColumn()
        {
        }
        /// <summary>
        /// Initializes a new instance of this class as a copy of the supplied object.
        /// </summary>
        public SysStatisticsColumn(SysStatisticsColumn SourceObject)
        {
            _statsColumnID = SourceObject.StatsColumnID;
            _columnID = SourceObject.ColumnID;
        }
        /// <summary>
        /// Initializes a new instance of this class from a DataReader.
        /// </summary>
        private SysStatisticsColumn(IDataReader DataReader)
        {
            FromDataReader(DataReader);
        }
        
        /// <summary>
        /// Initializes this instance using data available from the supplied <see cref="IDataReader"/>
        /// </summary>
        /// <param name="dataReader">The data reader from which to pull the data</param>
        /// <returns>Whether or not there are more rows pending to be read</returns>
        public override bool FromDataReader(IDataReader dataReader)
        {
            // Initialize from data record.
            if (! dataReader.IsDBNull(8))
            {
                _statsColumnID = dataReader.GetInt32(8);
                _isValid = true;
            }
            if (! dataReader.IsDBNull(9))
            {
                _columnID = dataReader.GetInt32(9);
                _isValid = true;
            }
            return false; // This class only pulls a single record
        }
        
		/// <summary>
		/// Comparer function.
		/// </summary>
		/// <param name="obj">An object to compare against this object</param>
		/// <returns>
		/// A signed number indicating the relative values of this instance and the object.
		/// </returns>
		public int CompareTo(object obj)
		{
			if (obj is SysStatisticsColumn)
			{
				SysStatisticsColumn item = obj as SysStatisticsColumn;
				// Classes use primary key or primary key plus all appropriate
				// columns to sort
                    return _statsColumnID.CompareTo(item._statsColumnID);
			}
			throw new ArgumentException("Cannot compare an object of type " + "SysStatisticsColumn with an object of a different type", "obj");
		}
	}
}
