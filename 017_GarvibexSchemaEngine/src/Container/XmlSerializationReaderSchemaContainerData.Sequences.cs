/*
 * Reads one SysSequence from the XML element the reader is on: scalar fields come from child
 * elements, and ReferencedFullTextIndexes children are appended to the list the sequence already
 * holds. Read122_SysSequence runs the child loop and passes the index list to
 * ReadSysSequenceFullTextIndexes, which reads each item through Read133_SysEntry. Both methods
 * match child names with IsSysSequenceChild in the id2_Item namespace, and each consumes its
 * element's end tag before returning.
 */
namespace Garvibex.SchemaEngine.Container
{
	using System.Collections.Generic;
	using System.Xml;
	using Garvibex.SchemaEngine.SchemaElements;
	using Garvibex.SchemaEngine.SchemaElements.Concrete;

	public partial class XmlSerializationReaderSchemaContainerData
	{
		private SysSequence Read122_SysSequence(bool isNullable, bool checkType)
		{
			// Passed to UnknownNode so that an unexpected child is reported against the names this
			// type accepts.
			const string expectedElements = ":ReferencedFullTextIndexes, :Name, :ObjectID, :PrincipalID, :SchemaID, :ParentObjectID, :StartValue, :Increment, :MinimumValue, :MaximumValue, :IsCycling, :IsCached, :CacheSize, :UserTypeID";

			XmlQualifiedName xsiType = checkType ? GetXsiType() : null;
			bool isNull = isNullable && ReadNull();
			// The xsi:type check runs before the nil check, so a nil element with a foreign type
			// still throws instead of returning null.
			if (checkType && xsiType != null)
			{
				if ((object)xsiType.Name != (object)id69_SysSequence || (object)xsiType.Namespace != (object)id2_Item)
				{
					throw CreateUnknownTypeException(xsiType);
				}
			}
			if (isNull)
			{
				return null;
			}

			SysSequence sequence = new SysSequence();
			// One flag per child, indexed by its position in expectedElements; index 0 is never
			// set because ReferencedFullTextIndexes may repeat, and each occurrence appends.
			bool[] paramsRead = new bool[14];
			// Attributes other than namespace declarations go to UnknownNode; this loop leaves the
			// reader on an attribute, which is why MoveToElement follows.
			while (Reader.MoveToNextAttribute())
			{
				if (!IsXmlnsAttribute(Reader.Name))
				{
					UnknownNode(sequence);
				}
			}
			Reader.MoveToElement();
			// An empty element yields a sequence with default field values.
			if (Reader.IsEmptyElement)
			{
				Reader.Skip();
				return sequence;
			}

			Reader.ReadStartElement();
			Reader.MoveToContent();
			int whileIterations = 0;
			int readerCount = ReaderCount;
			while (Reader.NodeType != XmlNodeType.EndElement && Reader.NodeType != XmlNodeType.None)
			{
				if (Reader.NodeType != XmlNodeType.Element)
				{
					UnknownNode(sequence, expectedElements);
				}
				else if (IsSysSequenceChild(id105_ReferencedFullTextIndexes))
				{
					ReadSysSequenceFullTextIndexes(sequence);
				}
				else if (!paramsRead[1] && IsSysSequenceChild(id5_Name))
				{
					sequence.Name = Reader.ReadElementString();
					paramsRead[1] = true;
				}
				else if (!paramsRead[2] && IsSysSequenceChild(id106_ObjectID))
				{
					// XmlConvert.ToInt32 throws on text that is not an integer, for example an
					// empty ObjectID element, which aborts the whole read.
					sequence.ObjectId = XmlConvert.ToInt32(Reader.ReadElementString());
					paramsRead[2] = true;
				}
				else if (!paramsRead[3] && IsSysSequenceChild(id119_PrincipalID))
				{
					sequence.PrincipalId = XmlConvert.ToInt32(Reader.ReadElementString());
					paramsRead[3] = true;
				}
				else if (!paramsRead[4] && IsSysSequenceChild(id127_SchemaID))
				{
					sequence.SchemaId = XmlConvert.ToInt32(Reader.ReadElementString());
					paramsRead[4] = true;
				}
				else if (!paramsRead[5] && IsSysSequenceChild(id128_ParentObjectID))
				{
					sequence.ParentObjectID = XmlConvert.ToInt32(Reader.ReadElementString());
					paramsRead[5] = true;
				}
				else if (!paramsRead[6] && IsSysSequenceChild(id192_StartValue))
				{
					// The four range values are read as objects with type checking on, unlike the
					// fields parsed with XmlConvert.
					sequence.StartValue = Read1_Object(false, true);
					paramsRead[6] = true;
				}
				else if (!paramsRead[7] && IsSysSequenceChild(id193_Increment))
				{
					sequence.Increment = Read1_Object(false, true);
					paramsRead[7] = true;
				}
				else if (!paramsRead[8] && IsSysSequenceChild(id194_MinimumValue))
				{
					sequence.MinimumValue = Read1_Object(false, true);
					paramsRead[8] = true;
				}
				else if (!paramsRead[9] && IsSysSequenceChild(id195_MaximumValue))
				{
					sequence.MaximumValue = Read1_Object(false, true);
					paramsRead[9] = true;
				}
				else if (!paramsRead[10] && IsSysSequenceChild(id196_IsCycling))
				{
					sequence.IsCycling = XmlConvert.ToBoolean(Reader.ReadElementString());
					paramsRead[10] = true;
				}
				else if (!paramsRead[11] && IsSysSequenceChild(id197_IsCached))
				{
					sequence.IsCached = XmlConvert.ToBoolean(Reader.ReadElementString());
					paramsRead[11] = true;
				}
				else if (!paramsRead[12] && IsSysSequenceChild(id198_CacheSize))
				{
					sequence.CacheSize = XmlConvert.ToInt32(Reader.ReadElementString());
					paramsRead[12] = true;
				}
				else if (!paramsRead[13] && IsSysSequenceChild(id199_UserTypeID))
				{
					sequence.UserTypeID = XmlConvert.ToInt32(Reader.ReadElementString());
					paramsRead[13] = true;
				}
				else
				{
					// Reached by unknown names and by a repeated scalar child whose flag is
					// already set, so only the first occurrence of each is kept.
					UnknownNode(sequence, expectedElements);
				}
				Reader.MoveToContent();
				// Lets the base reader detect an iteration that did not advance the reader.
				CheckReaderCount(ref whileIterations, ref readerCount);
			}
			ReadEndElement();
			return sequence;
		}

		private void ReadSysSequenceFullTextIndexes(SysSequence sequence)
		{
			// An xsi:nil list element leaves the sequence's existing list unchanged.
			if (ReadNull())
			{
				return;
			}

			// The list is filled in place, so if the property holds no list, the element is
			// skipped and its entries are dropped.
			List<SysEntry> entries = (List<SysEntry>)(object)sequence.ReferencedFullTextIndexes;
			if (entries == null || Reader.IsEmptyElement)
			{
				Reader.Skip();
				return;
			}

			Reader.ReadStartElement();
			Reader.MoveToContent();
			int whileIterations = 0;
			int readerCount = ReaderCount;
			while (Reader.NodeType != XmlNodeType.EndElement && Reader.NodeType != XmlNodeType.None)
			{
				if (Reader.NodeType == XmlNodeType.Element && IsSysSequenceChild(id4_SysEntry))
				{
					// Read with isNullable true, so a nil SysEntry adds a null item.
					entries.Add(Read133_SysEntry(true, true));
				}
				else
				{
					// Non-element nodes and other names go to UnknownNode with no owning object.
					UnknownNode(null, ":SysEntry");
				}
				Reader.MoveToContent();
				CheckReaderCount(ref whileIterations, ref readerCount);
			}
			ReadEndElement();
		}

		private bool IsSysSequenceChild(string localName)
		{
			// Reference comparison relies on the reader's names and the id fields being atomized
			// in the same name table; an equal but separate string would not match.
			return (object)Reader.LocalName == (object)localName && (object)Reader.NamespaceURI == (object)id2_Item;
		}
	}
}
