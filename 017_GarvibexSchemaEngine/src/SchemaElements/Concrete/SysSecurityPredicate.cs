using System;
using System.Data;
using System.Text;
using System.Xml.Serialization;
using Garvibex.SchemaEngine.Comparison;
using Garvibex.SchemaEngine.Configuration;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;
using Garvibex.SchemaEngine.Generation;
using Garvibex.SchemaEngine.Interfaces;
using GarbeNix.Common.Sql;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// Represents a database security policy predicate
	/// </summary>
	[Serializable()]
	public class SysSecurityPredicate : SysSubEntry
	{
        #region -- Properties --
        /// <summary>
        /// Does this entry have column information
        /// </summary>
        public bool IsValid
        {
            get;
            set;
        }

        /// <summary>
        /// The Security Predicate Reference ID
        /// </summary>
        public int SecurityPredicateId
        {
            get;
            set;
        }

        /// <summary>
        /// The OID of the target table of this object
        /// </summary>
        public int TargetObjectId
        {
            get;
            set;
        }

        /// <summary>
        ///  Security Predicate Definition
        /// </summary>
        public string PredicateDefinition
        {
            get;
            set;
        }

        /// <summary>
        /// Security Predicate Type
        /// </summary>
        public PredicateType PredicateType
        {
            get; set;
        }

        /// <summary>
        /// Sec Predicate Operation
        /// </summary>
        public OperationType Operation
        {
            get; set;
        }

        #endregion // -- Properties --

        /// <summary>
		/// Default Constructor
		/// </summary>
		public SysSecurityPredicate()
		{
		}

		/// <summary>
		/// Cloning Constructor
		/// </summary>
		/// <param name="sourceObject">The predicate to clone</param>
		public SysSecurityPredicate(SysSecurityPredicate sourceObject)
		{
            // IsValid is not copied, so a clone reports false until FromDataReader sets it.
            SecurityPredicateId = sourceObject.SecurityPredicateId;
            TargetObjectId      = sourceObject.TargetObjectId;
            PredicateDefinition = sourceObject.PredicateDefinition;
            PredicateType       = sourceObject.PredicateType;
            Operation           = sourceObject.Operation;
		}

       /// <summary>
       /// Reads columns 8 to 12 of a row whose earlier columns belong to the parent entry; each
       /// non-null column sets IsValid, and a row with all five null leaves the existing values and
       /// IsValid untouched.
       /// </summary>
       public override bool FromDataReader(IDataReader dataReader)
        {
            // only set up the values if the columns were present in the query
            if (!dataReader.IsDBNull(8))
            {
                SecurityPredicateId = dataReader.GetInt32(8);
                IsValid = true;
            }

            if (!dataReader.IsDBNull(9))
            {
                TargetObjectId = dataReader.GetInt32(9);
                IsValid = true;
            }

            if (!dataReader.IsDBNull(10))
            {
                PredicateDefinition = dataReader.GetString(10);
                IsValid = true;
            }

            if (!dataReader.IsDBNull(11))
            {
                // The stored integer is cast directly, so a value with no matching PredicateType
                // member still loads without error.
                PredicateType = (PredicateType)dataReader.GetInt32(11);
                IsValid = true;
            }

            if (!dataReader.IsDBNull(12))
            {
                Operation = (OperationType)dataReader.GetInt32(12);
                IsValid = true;
            }

            // Always returns false and never advances the reader, so the caller owns moving to the
            // next row.
            return false;
        }

	}
}
