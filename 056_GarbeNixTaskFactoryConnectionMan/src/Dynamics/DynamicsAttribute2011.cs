using System;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using GarbeNix.TaskFactory.Dynamics.Dynamics2011.OrganizationService;

namespace GarbeNix.TaskFactory.ConnectionManagers.Dynamics
{
    /// <summary>
    /// Maps CRM 2011 attribute metadata to an SSIS column type. Length, precision and scale default
    /// to 0; only the string path sets a length.
    /// </summary>
    internal class DynamicsAttribute2011 : IDynamicsAttribute
    {
		/// <summary>
		/// Initializes a new instance of the <see cref="DynamicsAttribute2011"/> class.
		/// </summary>
		/// <param name="attr">The attr.</param>
        public DynamicsAttribute2011(AttributeMetadata attr)
        {
            m_attribute = attr;
            // This goes through the Name property, so m_attribute must already be assigned on the
            // line above.
            m_fetchName = Name;
            m_type = DataType.DT_WSTR;
            m_length = 0;
            m_precision = 0;
            m_scale = 0;

			// .Value throws if the metadata has no attribute type.
			switch (attr.AttributeType.Value)
			{
				case AttributeTypeCode.Boolean:
				{
					m_type = DataType.DT_BOOL;
					break;
				}
				case AttributeTypeCode.Lookup:
				case AttributeTypeCode.Uniqueidentifier:
				case AttributeTypeCode.Owner:
				case AttributeTypeCode.Customer:
				{
					m_type = DataType.DT_GUID;
					break;
				}
				case AttributeTypeCode.DateTime:
				{
					m_type = DataType.DT_DBTIMESTAMP;
					break;
				}
				case AttributeTypeCode.Decimal:
				{
					m_type = DataType.DT_DECIMAL;
					if (attr is DecimalAttributeMetadata)
					{
						m_scale = ((DecimalAttributeMetadata)attr).Precision.GetValueOrDefault();
					}
					break;
				}
				case AttributeTypeCode.Double:
				{
					m_type = DataType.DT_R8;
					break;
				}
				case AttributeTypeCode.Status:
				case AttributeTypeCode.Integer:
				case AttributeTypeCode.State:
				case AttributeTypeCode.Picklist:
				{
					m_type = DataType.DT_I4;
					break;
				}
				case AttributeTypeCode.Memo:
				{
					m_type = DataType.DT_NTEXT;
					break;
				}
				case AttributeTypeCode.Money:
				{
					m_type = DataType.DT_CY;
					break;
				}
				case AttributeTypeCode.BigInt:
				{
					m_type = DataType.DT_I8;
					break;
				}
				default:
				{
					// String-like and unlisted types stay DT_WSTR, with the length taken from
					// MaxLength, or 250 when the metadata type is unknown.
					if (attr is StringAttributeMetadata)
					{
						var x = (StringAttributeMetadata)attr;
						m_length = x.MaxLength.Value;
					}
					else if (attr is MemoAttributeMetadata)
					{
						var x = (MemoAttributeMetadata)attr;
						m_length = x.MaxLength.Value;
					}
					else
					{
						m_length = 250;
					}
					// Lengths above 4000 cannot be DT_WSTR, so they switch to DT_NTEXT with length
					// 0; for example, MaxLength 10000 becomes DT_NTEXT with length 0.
					if (m_length > 4000)
					{
						m_type = DataType.DT_NTEXT;
						m_length = 0;
					}
					break;
				}
			}
        }

		#region Fields

		private AttributeMetadata m_attribute;
		private string m_fetchName;
		private int m_length;
		private int m_precision;
		private int m_scale;
		private DataType m_type;

		#endregion //Fields

		#region Properties

		/// <summary>
		/// Gets the SSIS data type of the attribute.
		/// </summary>
		/// <value>The SSIS data type of the attribute.</value>
		public int AttributeDataType
		{
			get { return (int)m_type; }
		}

		/// <summary>
		/// Gets a value indicating whether this instance is createable.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is createable; otherwise, <c>false</c>.
		/// </value>
		public bool IsCreatable
		{
						
			// The metadata flag can be overridden to true by the connection's own create list for
			// this entity and attribute.
			get { return m_attribute.IsValidForCreate.Value || DynamicsConnection2011.IsAttributeCreateable(m_attribute.EntityLogicalName, Name); }
		}
		/// <summary>
		/// Gets a value indicating whether this instance is readable.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is readable; otherwise, <c>false</c>.
		/// </value>
        public bool IsReadable
        {
            get { return m_attribute.IsValidForRead.Value; }
        }

		/// <summary>
		/// Gets a value indicating whether this instance is updateable.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is updateable; otherwise, <c>false</c>.
		/// </value>
        public bool IsUpdateable
		{
			get
			{
				// Uniqueidentifier attributes always count as updateable, whatever their metadata
				// flag says.
				return (m_attribute.IsValidForUpdate.Value || m_attribute.AttributeType.Value == AttributeTypeCode.Uniqueidentifier ||
					   DynamicsConnection2011.IsAttributeUpdateable(m_attribute.EntityLogicalName, Name));
			}
		}

		#endregion //Properties	

		#region IDynamicsAttribute Members


		/// <summary>
		/// Gets the dynamics attribute stuff.
		/// </summary>
		/// <value>The dynamics attribute stuff.</value>
		public object AttributeMetadata
		{
			get { return m_attribute; }
		}


		/// <summary>
		/// Gets the type of the dynamics attribute.
		/// </summary>
		/// <value>The type of the dynamics attribute.</value>
		public int DynamicsAttributeType
		{
			get { return Convert.ToInt32(m_attribute.AttributeType.Value); }
		}

		/// <summary>
		/// Gets or sets the name of the fetch.
		/// </summary>
		/// <value>The name of the fetch.</value>
		public string FetchName
		{
			get { return m_fetchName; }
			set { m_fetchName = value; }
		}
		
		/// <summary>
		/// Gets a value indicating whether this instance is primary key.
		/// </summary>
		/// <value>
		///     <c>true</c> if this instance is primary key; otherwise, <c>false</c>.
		/// </value>
		public bool IsPrimaryKey
		{
			// Any Uniqueidentifier attribute is reported as a key, not just the entity's primary
			// id.
			get { return m_attribute.AttributeType.Value == AttributeTypeCode.Uniqueidentifier || DynamicsConnection2011.IsPrimaryKeyAttribute(m_attribute.EntityLogicalName, Name); }
		}

		/// <summary>
		/// Gets the length.
		/// </summary>
		/// <value>The length.</value>
		public int Length
		{
			get { return m_length; }
		}

		/// <summary>
		/// Gets the name.
		/// </summary>
		/// <value>The name.</value>
		public string Name
		{
			get { return m_attribute.LogicalName; }
		}

		/// <summary>
		/// Gets the precision.
		/// </summary>
		/// <value>The precision.</value>
		public int Precision
		{
			get { return m_precision; }
		}

		/// <summary>
		/// Gets the reference.
		/// </summary>
		/// <value>The reference.</value>
		public string Reference
		{
			get
			{
				var reference = string.Empty;
				if (m_attribute is LookupAttributeMetadata)
				{
					var x = (LookupAttributeMetadata)m_attribute;
					// Only the first lookup target is reported; with no targets the result is
					// empty.
					if (x.Targets.Length != 0) reference = x.Targets[0];
				}
				return reference;
			}
		}

		/// <summary>
		/// Gets the scale.
		/// </summary>
		/// <value>The scale.</value>
		public int Scale
		{
			get { return m_scale; }
		}
		#endregion
	}
}
