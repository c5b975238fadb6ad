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
	/// Details a service contract used by a service.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public class SysServiceContractUsage : global::Garvibex.SchemaEngine.SchemaElements.SysSubEntry, IComparable
	{
        
        private bool _isValid;
		private int _serviceContractID;
        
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
		/// The ID of the contract the service uses
		/// </summary>
		public int ServiceContractID
		{
			get
			{
				return _serviceContractID;
			}
			set
			{
				_serviceContractID = value;
			}
		}
        
        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        public SysServiceContractUsage()
        {
        }
        /// <summary>
        /// Initializes a new instance of this class as a copy of the supplied object.
        /// </summary>
        public SysServiceContractUsage(SysServiceContractUsage SourceObject)
        {
            _serviceContractID = SourceObject.ServiceContractID;
            _isValid = SourceObject._isValid;
        }
        /// <summary>
        /// Initializes a new instance of this class from a DataReader.
        /// </summary>
        private SysServiceContractUsage(IDataReader DataReader)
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
            if (! dataReader.IsDBNull(4))
            {
                _serviceContractID = dataReader.GetInt32(4);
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
			if (obj is SysServiceContractUsage)
			{
				SysServiceContractUsage item = obj as SysServiceContractUsage;
				// Classes use primary key or primary key plus all appropriate
				// columns to sort
                    return _serviceContractID.CompareTo(item._serviceContractID);
			}
			throw new ArgumentException("Cannot compare an object of type " + "SysServiceContractUsage with an object of a different type", "obj");
		}
	}
}
