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
	/// Details service contract message usage
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("SchemaEngineCodeGenerator", "1")]
	public class SysServiceContractMessageUsage : global::Garvibex.SchemaEngine.SchemaElements.SysSubEntry, IComparable
	{
        
        private bool _isValid;
		private int _messageTypeID;
		private bool _isSentByInitiator;
		private bool _isSentByTarget;
        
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
		/// The message type ID that this usage refers to
		/// </summary>
		public int MessageTypeID
		{
			get
			{
				return _messageTypeID;
			}
			set
			{
				_messageTypeID = value;
			}
		}
		/// <summary>
		/// Whether or not the message can be sent by the contract initiator
		/// </summary>
		public bool IsSentByInitiator
		{
			get
			{
				return _isSentByInitiator;
			}
			set
			{
				_isSentByInitiator = value;
			}
		}
		/// <summary>
		/// Whether or not the message can be sent by the contract target
		/// </summary>
		public bool IsSentByTarget
		{
			get
			{
				return _isSentByTarget;
			}
			set
			{
				_isSentByTarget = value;
			}
		}
        
        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        public SysServiceContractMessageUsage()
        {
        }
        /// <summary>
        /// Initializes a new instance of this class as a copy of the supplied object.
        /// </summary>
        public SysServiceContractMessageUsage(SysServiceContractMessageUsage SourceObject)
        {
            _messageTypeID = SourceObject.MessageTypeID;
            _isSentByInitiator = SourceObject.IsSentByInitiator;
            _isSentByTarget = SourceObject.IsSentByTarget;
        }
        /// <summary>
        /// Initializes a new instance of this class from a DataReader.
        /// </summary>
        private SysServiceContractMessageUsage(IDataReader DataReader)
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
            if (! dataReader.IsDBNull(3))
            {
                _messageTypeID = dataReader.GetInt32(3);
                _isValid = true;
            }
            if (! dataReader.IsDBNull(4))
            {
                _isSentByInitiator = dataReader.GetBoolean(4);
                _isValid = true;
            }
            if (! dataReader.IsDBNull(5))
            {
                _isSentByTarget = dataReader.GetBoolean(5);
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
			if (obj is SysServiceContractMessageUsage)
			{
				SysServiceContractMessageUsage item = obj as SysServiceContractMessageUsage;
				// Classes use primary key or primary key plus all appropriate
				// columns to sort
                    return _messageTypeID.CompareTo(item._messageTypeID);
			}
			throw new ArgumentException("Cannot compare an object of type " + "SysServiceContractMessageUsage with an object of a different type", "obj");
		}
	}
}
