using System;
using System.Data;
using GarbeNix.Common.Sql;
using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Enumerations.SchemaElements;

namespace Garvibex.SchemaEngine.SchemaElements.Concrete
{
	/// <summary>
	/// This class represents a subobject of a SysAssemblyDDLTrigger object and 
	/// describes the DDL event data associated with an Assembly DDL trigger. 
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("SchemaEngineCodeGenerator", "1")]
	public class SysAssemblyDDLTriggerEvent : SysSubEntry, IComparable
	{
		private bool _isValid = false;
		private DdlTriggerEvent _eventType;
		private bool _isFirst;
		private bool _isLast;

		[System.Xml.Serialization.XmlIgnore]
		public bool IsValid
		{
			get
			{
				return _isValid;
			}
		}
		
		public DdlTriggerEvent EventType
		{
			set
			{
				_eventType = value;
			}
			get
			{
				return _eventType;
			}
		}

		public bool IsFirst
		{
			set
			{
				_isFirst = value;
			}
			get
			{
				return _isFirst;
			}
		}

		public bool IsLast
		{
			set
			{
				_isLast = value;
			}
			get
			{
				return _isLast;
			}
		}


		public SysAssemblyDDLTriggerEvent()
			: base()
		{
		}
		
		public SysAssemblyDDLTriggerEvent(SysAssemblyDDLTriggerEvent SourceObject)
		{
			_eventType = SourceObject.EventType;
			_isFirst = SourceObject.IsFirst;
			_isLast = SourceObject.IsLast;
		}

		private SysAssemblyDDLTriggerEvent(IDataReader DataReader)
		{
			FromDataReader(DataReader);
		}
		
		public override bool FromDataReader(IDataReader dataReader)
		{
			if(dataReader.IsDBNull(10) == false)
			{
				_eventType = (DdlTriggerEvent) dataReader.GetInt32(10);
				_isValid = true;
			}
			if(dataReader.IsDBNull(11) == false)
			{
				_isFirst = dataReader.GetBoolean(11);
				_isValid = true;
			}
			if(dataReader.IsDBNull(12) == false)
			{
				_isLast = dataReader.GetBoolean(12);
				_isValid = true;
			}
			
			return false;
		}

		public int CompareTo(object obj)
		{
			if (obj is SysAssemblyDDLTriggerEvent)
			{
				SysAssemblyDDLTriggerEvent comparisonObj = obj as SysAssemblyDDLTriggerEvent;
				return this._eventType.CompareTo(comparisonObj._eventType);
			}
			
			throw new ArgumentException(
				"Cannot compare an object of type SysAssemblyDDLTriggerEvent with an object of a different type",
				"obj");
		}
	}
}
