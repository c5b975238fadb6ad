using System;
using System.Collections;
using System.Diagnostics.CodeAnalysis;
using System.Xml;
using System.Xml.Serialization;

namespace Garvibex.SchemaEngine.Container
{
	[ExcludeFromCodeCoverage]
	public class XmlSerializerContract : XmlSerializerImplementation
	{
		Hashtable readMethods;
		Hashtable writeMethods;
		Hashtable typedSerializers;

		public override Hashtable ReadMethods
		{
			get
			{
				if (this.readMethods == null)
				{
					Hashtable methods = new Hashtable
					{
						[@"Garvibex.SchemaEngine.Container.SchemaContainerData::"] = "Read137_SchemaContainerData"
					};
					if (readMethods == null) readMethods = methods;
				}
				return readMethods;
			}
		}

		public override Hashtable WriteMethods
		{
			get
			{
				if (this.writeMethods == null)
				{
					System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
					_tmp[@"Garvibex.SchemaEngine.Container.SchemaContainerData::"] = "Write137_SchemaContainerData";
					if ((this.writeMethods == null))
					{
						this.writeMethods = _tmp;
					}
				}
				return this.writeMethods;
			}
		}

		public override Hashtable TypedSerializers
		{
			get
			{
				if (this.typedSerializers == null)
				{
					System.Collections.Hashtable _tmp = new System.Collections.Hashtable();
					_tmp.Add(@"Garvibex.SchemaEngine.Container.SchemaContainerData::", new SchemaContainerDataSerializer());
					if ((this.typedSerializers == null))
					{
						this.typedSerializers = _tmp;
					}
				}
				return this.typedSerializers;
			}
		}

		public override bool CanSerialize(System.Type type)
		{
			if ((type == typeof(SchemaContainerData)))
			{
				return true;
			}
			return false;
		}

		public override XmlSerializer GetSerializer(System.Type type)
		{
			if ((type == typeof(SchemaContainerData)))
			{
				return new SchemaContainerDataSerializer();
			}
			return null;
		}

		public override XmlSerializationReader Reader => new XmlSerializationReaderSchemaContainerData();

		public override XmlSerializationWriter Writer => new XmlSerializationWriterSchemaContainerData();
	}

	[ExcludeFromCodeCoverage]
	public abstract class XmlSerializer1 : XmlSerializer
	{
		protected override XmlSerializationReader CreateReader()
		{
			return new XmlSerializationReaderSchemaContainerData();
		}

		protected override XmlSerializationWriter CreateWriter()
		{
			return new XmlSerializationWriterSchemaContainerData();
		}
	}

	public partial class XmlSerializationReaderSchemaContainerData : XmlSerializationReader
	{
	}

	[System.CodeDom.Compiler.GeneratedCodeAttribute("XmlSerializer", "1")]
	[ExcludeFromCodeCoverage]
	public sealed class SchemaContainerDataSerializer : XmlSerializer1
	{
		public override bool CanDeserialize(XmlReader xmlReader)
		{
			return xmlReader.IsStartElement(@"SchemaContainerData", @"");
		}

		protected override void Serialize(object objectToSerialize, XmlSerializationWriter writer)
		{
			((XmlSerializationWriterSchemaContainerData)writer).Write137_SchemaContainerData(objectToSerialize);
		}

		protected override object Deserialize(XmlSerializationReader reader)
		{
			return ((XmlSerializationReaderSchemaContainerData)reader).Read137_SchemaContainerData();
		}
	}
}
