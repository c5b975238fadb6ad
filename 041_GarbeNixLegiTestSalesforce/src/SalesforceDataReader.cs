/*
 * Exposes the result of a Salesforce SOQL query as an ADO.NET IDataReader whose rows are the XML
 * elements of each returned sObject. The constructors run the query or take given results, then
 * build a field map from the first record, describing object types through the service and keeping
 * only columns named in the query's SELECT list. If no records came back, columns are built from
 * the query text alone. Column ordinals follow the field map's enumeration order, and a second map
 * links each ordinal to an element position in a record. Read walks the current batch and calls
 * QueryMore when it runs out; getters then read element text, walking nested elements for dotted
 * related-object columns.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;
using GarbeNix.LegiTest.Salesforce.wsdl;

namespace GarbeNix.LegiTest.Salesforce
{
	public class SalesforceDataReader : IDataReader
	{
		/// <summary>
		/// Used for Query, DescribeSObject and QueryMore, and disposed together with the reader.
		/// </summary>
		readonly ISalesforceService _service;
		/// <summary>
		/// Column name to ordinal. Names come from field keys, so related fields look like
		/// "Account.Name" and unmatched query columns are lowercased.
		/// </summary>
		readonly Dictionary<string, int> _columns;
		readonly Dictionary<int, string> _columnIndexes;
		readonly Dictionary<string, Field> _fields;
		/// <summary>
		/// Ordinal to position in a record's Any array, taken from the first record; -1 means that
		/// record had no match and the position is searched again per record.
		/// </summary>
		readonly Dictionary<int, int> _fieldIndexes;
		Type[] _fieldTypes;
		sObject _currentRecord;
		QueryResult _results;

		/// <summary>
		/// Position of the next record to return within the current batch, reset to 0 after each
		/// QueryMore.
		/// </summary>
		int _currentIndex;
		/// <summary>
		/// Set by Read and reported as IsClosed; it means no more rows, not that resources were
		/// released.
		/// </summary>
		bool _isEof;
		DataTable _tableSchema;

		public SalesforceDataReader(ISalesforceService service, QueryDetails query)
		{
			if (service == null) { throw new ArgumentNullException("service"); }
			if (query == null) { throw new ArgumentNullException("query"); }
			_service = service;
			_results = _service.Query(query.Query, query.IncludeDeleted, query.BatchSize);
			// With no records there is nothing to describe, so columns come from the SELECT text
			// and are all typed as anyType.
			_fields = _results.records == null ? BuildFieldsFromQuery(query.Query) : GetFieldsOnlyInQuery(GetFieldsFromResults(_results), GetColumnsFromQuery(query.Query));
			_columns = GetColumnNameDictionaryFromFields(_fields);
			_columnIndexes = GetColumnNameIndexes(_columns);
			// An empty map is enough here because Read returns false while records is null, so no
			// row is ever read.
			_fieldIndexes = _results.records == null ? new Dictionary<int, int>() : GetFieldIndexes(_columns, _results);
		}

		/// <summary>
		/// Same setup as the other constructor, but uses already fetched results instead of calling
		/// Query.
		/// </summary>
		public SalesforceDataReader(ISalesforceService service, QueryDetails query, QueryResult results)
		{
			if (service == null) { throw new ArgumentNullException("service"); }
			if (results == null) { throw new ArgumentNullException("results"); }
			if (query == null) { throw new ArgumentNullException("query"); }
			_service = service;
			_results = results;
			_fields = _results.records == null ? BuildFieldsFromQuery(query.Query) : GetFieldsOnlyInQuery(GetFieldsFromResults(_results), GetColumnsFromQuery(query.Query));
			_columns = GetColumnNameDictionaryFromFields(_fields);
			_columnIndexes = GetColumnNameIndexes(_columns);
			_fieldIndexes = _results.records == null ? new Dictionary<int, int>() : GetFieldIndexes(_columns, _results);
		}

		/// <summary>
		/// Keeps described fields whose key matches a query column ignoring case, then adds each
		/// unmatched query column as an anyType field. Example: fields Id and Name with query
		/// columns "id", "name", "cnt" keep Id and Name and add "cnt".
		/// </summary>
		static Dictionary<string, Field> GetFieldsOnlyInQuery(Dictionary<string, Field> fields, List<string> queryColumns)
		{
			var fieldsReturn = fields.Where(x => queryColumns.Contains(x.Key, StringComparer.OrdinalIgnoreCase))
				.ToDictionary(x => x.Key, y => y.Value);

			if (fieldsReturn.Count == queryColumns.Count) { return fieldsReturn; }

			foreach (var column in queryColumns.Where(column => !fieldsReturn.Any(x => x.Key.Equals(column, StringComparison.OrdinalIgnoreCase))).ToDictionary(column => column, column => new Field { name = column, soapType = soapType.xsdanyType }))
			{ fieldsReturn.Add(column.Key, column.Value); }

			return fieldsReturn;
		}

		static Dictionary<string, Field> BuildFieldsFromQuery(string query)
		{
			return GetColumnsFromQuery(query)
				.ToDictionary(column => column, column => new Field { name = column, soapType = soapType.xsdanyType });
		}

		/// <summary>
		/// Takes the text between SELECT and the first FROM, splits it on commas, and lowercases
		/// each trimmed part. Function calls use their alias, or expr0, expr1 and so on for
		/// unaliased ones. Example: "SELECT Name, COUNT(Id), MAX(Amount) total FROM Opportunity"
		/// gives "name", "expr0", "total". Returns null when there is no SELECT...FROM match.
		/// </summary>
		static List<string> GetColumnsFromQuery(string query)
		{
			var regex = new Regex(@"select[\s\n]+(.*?)[\s\r\n]+FROM[\s\r\n]+", RegexOptions.IgnoreCase | RegexOptions.Singleline);
			var matches = regex.Matches(query);
			if (matches.Count <= 0) { return null; }

			var parts = matches[0].Groups[1].Value.Split(new[] { ',' });
			var columns = new List<string>();
			var count = 0;
			foreach (var part in parts)
			{
				string name;
				if (part.Contains("("))
				{
					var alpha = new Regex(@"([a-zA-Z0-9_-]+\(\s?[a-zA-Z0-9_-]+\s?\))((\s+|\n|\r\n)?([a-zA-Z0-9_-]+))?");
					var aliasMatches = alpha.Matches(part.Trim());

					if (aliasMatches.Count > 0)
					{
						// Group 4 is the optional word after the closing parenthesis, which is the
						// alias.
						name = aliasMatches[0].Groups[4].Value;

						if (string.IsNullOrEmpty(name))
						{
							name = "expr" + count;
							count++;
						}
					}
					else
					{
						name = "expr" + count;
						count++;
					}
					name = name.Trim().ToLower(CultureInfo.CurrentCulture);
				}
				else { name = part.Trim().ToLower(CultureInfo.CurrentCulture); }
				columns.Add(name);
			}
			return columns;
		}

		/// <summary>
		/// Matches the first dotted piece of each column against the first record's element names.
		/// For three-piece names the middle piece may match instead. Columns with no match get -1
		/// so GetFieldIndex retries them against each row.
		/// </summary>
		static Dictionary<int, int> GetFieldIndexes(Dictionary<string, int> columns, QueryResult results)
		{
			var indexes = new Dictionary<int, int>();

			foreach (var column in columns)
			{
				var pieces = column.Key.Split(new[] { '.' });
				var columnName = pieces[0];

				for (var index = 0; index < results.records[0].Any.Length; index++)
				{
					if (results.records[0].Any[index].LocalName.Equals(columnName, StringComparison.OrdinalIgnoreCase)) { indexes.Add(column.Value, index); }
					else if (pieces.Length == 3 && results.records[0].Any[index].LocalName.Equals(pieces[1], StringComparison.OrdinalIgnoreCase)) { indexes.Add(column.Value, index); }
				}
				if (!indexes.ContainsKey(column.Value)) { indexes.Add(column.Value, -1); }
			}
			return indexes;
		}

		/// <summary>
		/// Needs Read to have set the current record. A -1 entry is searched by full column name,
		/// and the last match is stored so later rows skip the search. If nothing matches, it stays
		/// -1 and the search repeats on every call.
		/// </summary>
		int GetFieldIndex(int index)
		{
			if (_fieldIndexes[index] == -1)
			{

				var columnname = _columnIndexes[index];
				for (var i = 0; i < _currentRecord.Any.Length; i++)
				{
					if (_currentRecord.Any[i].LocalName.Equals(columnname, StringComparison.OrdinalIgnoreCase))
					{
						_fieldIndexes[index] = i;
					}
				}
			}
			return _fieldIndexes[index];
		}

		/// <summary>
		/// Decides the CLR column types used by the schema table and by GetValue's conversion. IDs,
		/// addresses, locations, anyType and any unlisted SOAP type become string, and all three
		/// date and time types become DateTime.
		/// </summary>
		internal static Type GetTypeFromField(Field field)
		{
			switch (field.soapType)
			{
				case soapType.tnsID:
					return typeof(string);
				case soapType.xsdbase64Binary:
					return typeof(byte[]);
				case soapType.xsdboolean:
					return typeof(bool);
				case soapType.xsddouble:
					return typeof(double);
				case soapType.xsdint:
					return typeof(int);
				case soapType.tnsaddress:
					return typeof(string);
				case soapType.tnslocation:
					return typeof(string);
				case soapType.xsdstring:
					return typeof(string);
				case soapType.xsddate:
					return typeof(DateTime);
				case soapType.xsddateTime:
					return typeof(DateTime);
				case soapType.xsdtime:
					return typeof(DateTime);
				case soapType.xsdanyType:
					return typeof(string);
				default:
					return typeof(string);
			}
		}

		/// <summary>
		/// A nested related record is marked by an xsi:type attribute equal to "sf:sObject",
		/// compared case-sensitively and including the prefix.
		/// </summary>
		static bool IsSalesForceObjectType(XmlNode node)
		{
			if (node == null || node.Attributes == null) { return false; }

			var typeAttrib = node.Attributes["xsi:type"];
			return typeAttrib != null && typeAttrib.Value.Equals("sf:sObject");
		}

		/// <summary>
		/// Flattens a nested sObject element into keys "parent.child", recursing with a longer
		/// prefix for deeper sObjects. The "done" and "size" children are skipped. A "type" child
		/// sets the object type used to describe later siblings, so it must come before them. "Id"
		/// is added only once per key.
		/// </summary>
		Dictionary<string, Field> GetFieldsFromHashTable(Dictionary<string, Field[]> cache, XmlNode element, string parent)
		{
			var fields = new Dictionary<string, Field>();
			var objectType = string.Empty;
			foreach (XmlNode node in element.ChildNodes)
			{
				var localname = node.LocalName;
				if (!localname.Equals("done", StringComparison.OrdinalIgnoreCase) || localname.Equals("queryLocator", StringComparison.OrdinalIgnoreCase))
				{
					if (!localname.Equals("size", StringComparison.OrdinalIgnoreCase))
					{
						if (localname == "type") { objectType = node.InnerText; }
						else if (!localname.Equals("id", StringComparison.OrdinalIgnoreCase))
						{
							if (IsSalesForceObjectType(node)) { foreach (var subfield in GetFieldsFromHashTable(cache, node, string.Format(CultureInfo.InvariantCulture, "{0}.{1}", parent, localname))) { fields.Add(subfield.Key, subfield.Value); } }
							else
							{
								fields.Add(string.Format(CultureInfo.InvariantCulture, "{0}.{1}", parent, localname),
									GetSingleField(cache, objectType, node));

							}
						}
						else
						{
							if (!fields.ContainsKey(string.Format(CultureInfo.InvariantCulture, "{0}.{1}", parent, localname))) { fields.Add(string.Format(CultureInfo.InvariantCulture, "{0}.{1}", parent, localname), GetSingleField(cache, objectType, node)); }
						}
					}
				}
			}
			return fields;
		}

		/// <summary>
		/// Each object type is described once per cache. A field not in the description is built
		/// from the element's xsi:type, defaulting to xsd:string, and strings get the xsi:length
		/// value or 250.
		/// </summary>
		Field GetSingleField(Dictionary<string, Field[]> cache, string objectType, XmlNode fieldNode)
		{
			if (!cache.ContainsKey(objectType))
			{
				var result = _service.DescribeSObject(objectType);
				cache.Add(objectType, result.fields);
			}

			var field = Array.Find(cache[objectType], item => fieldNode.LocalName.Equals(item.name, StringComparison.OrdinalIgnoreCase));

			if (field != null) { return field; }
			field = new Field { name = fieldNode.LocalName };
			var soap = fieldNode.Attributes["xsi:type"] == null ? string.Empty : fieldNode.Attributes["xsi:type"].Value;
			if (string.IsNullOrEmpty(soap)) { soap = "xsd:string"; }
			field.soapType = GetSoapTypeFromEnum(soap);
			if (field.soapType == soapType.xsdstring)
			{
				var count = fieldNode.Attributes["xsi:length"] == null ? 250 : Convert.ToInt32(fieldNode.Attributes["xsi:length"].Value, CultureInfo.InvariantCulture);

				field.length = count;
			}
			return field;
		}

		/// <summary>
		/// Returns the soapType member whose XmlEnum name matches the string ignoring case, or
		/// xsdstring if none does. Every member must carry an XmlEnumAttribute, or the [0] index
		/// throws.
		/// </summary>
		static soapType GetSoapTypeFromEnum(string type)
		{
			var matchedType = soapType.xsdstring;
			var t = typeof(soapType);
			foreach (var item in Enum.GetValues(t))
			{
				if (((XmlEnumAttribute)t.GetField(item.ToString()).GetCustomAttributes(typeof(XmlEnumAttribute), true)[0]).Name.Equals(type, StringComparison.OrdinalIgnoreCase))
				{
					matchedType = (soapType)item;
					break;
				}
			}
			return matchedType;
		}

		/// <summary>
		/// Only the first record is examined, so later records are assumed to have the same shape.
		/// Top-level nested sObjects are flattened using the element name as prefix; other elements
		/// are described against the record's type.
		/// </summary>
		Dictionary<string, Field> GetFieldsFromResults(QueryResult result)
		{
			var fields = new Dictionary<string, Field>();

			if (result.records == null || result.records.Length == 0) { return fields; }
			var cache = new Dictionary<string, Field[]>();
			var record = result.records[0];

			var fieldCount = record.Any.Length;
			for (var index = 0; index <= fieldCount - 1; index++)
			{
				var fieldNode = record.Any[index];
				if (IsSalesForceObjectType(fieldNode)) { foreach (var field in GetFieldsFromHashTable(cache, fieldNode, fieldNode.LocalName)) { fields.Add(field.Key, field.Value); } }
				else { fields.Add(fieldNode.LocalName, GetSingleField(cache, record.type, fieldNode)); }
			}

			return fields;
		}

		/// <summary>
		/// Ordinals are assigned 0, 1, 2… in the order the fields dictionary enumerates, which the
		/// schema table also follows.
		/// </summary>
		static Dictionary<string, int> GetColumnNameDictionaryFromFields(Dictionary<string, Field> fields)
		{
			var retDictionary = new Dictionary<string, int>();
			var index = 0;
			foreach (var item in fields)
			{
				retDictionary.Add(item.Key, index);
				index++;
			}
			return retDictionary;
		}

		static Dictionary<int, string> GetColumnNameIndexes(Dictionary<string, int> columnNames)
		{
			return columnNames.ToDictionary(column => column.Value, column => column.Key);
		}

		public string GetName(int i)
		{
			return _columnIndexes[i];
		}

		public string GetDataTypeName(int i)
		{
			return GetFieldType(i).ToString();
		}

		public Type GetFieldType(int i)
		{
			// Built lazily from the schema table, whose columns come from the same field
			// enumeration, so array positions equal ordinals.
			if (_fieldTypes == null) { _fieldTypes = GetSchemaTable().Columns.Cast<DataColumn>().Select(column => column.DataType).ToArray(); }
			return _fieldTypes[i];
		}

		/// <summary>
		/// Empty or missing text in a non-string column becomes DBNull; otherwise the text is
		/// converted with the invariant culture. Example: "12.5" in a double column gives 12.5, and
		/// "" gives DBNull.
		/// </summary>
		public object GetValue(int i)
		{
			var val = GetValueFromIndex(i);
			var dataType =GetFieldType(i);
			if (string.IsNullOrEmpty(Convert.ToString(val, CultureInfo.InvariantCulture)) && dataType != typeof(string)) { return DBNull.Value; }
			return Convert.ChangeType(val, dataType, CultureInfo.InvariantCulture);
		}

		object GetValueFromIndex(int i)
		{
			var index = GetFieldIndex(i);
			// A column with no element in this record reads as null.
			return index != -1 ? GetValueFromSalesForceField(_currentRecord.Any[index], _columnIndexes[i].Split(new[] { '.' })) : null;
		}

		/// <summary>
		/// For a dotted column, walks child elements named by the remaining pieces within the
		/// element's namespace. Example: "Account.Owner.Name" on element Account starts at piece 1
		/// and goes Owner, then Name. A three-piece name whose element is already the middle piece
		/// starts at piece 2.
		/// </summary>
		static string GetValueFromSalesForceField(XmlElement fieldElement, string[] columnName)
		{
			if (columnName.Length > 1)
			{
				var ns = fieldElement.NamespaceURI;
				var index = columnName.Length == 3 && !fieldElement.LocalName.Equals(columnName[0], StringComparison.OrdinalIgnoreCase) ? 2 : 1;
				var element = fieldElement;
				do
				{
					element = GetElementItem(element, columnName[index], ns);
					// A missing child means the column has no value in this record.
					if (element == null) { return null; }
					index++;
				} while (index < columnName.Length);

				if (element != null) { fieldElement = element; }
			}

			if (fieldElement == null) { return null; }

			var isnull = fieldElement.Attributes["xsi:nil"] != null;

			// When the element holds escaped characters or markup, InnerXml differs from InnerText
			// and is decoded instead.
			var innerText = string.Compare(fieldElement.InnerText, fieldElement.InnerXml, StringComparison.Ordinal) != 0 ? WebUtility.HtmlDecode(fieldElement.InnerXml) : WebUtility.HtmlDecode(fieldElement.InnerText);
			// Null is returned only when the text is empty and an xsi:nil attribute is present; an
			// empty element without nil gives "".
			return !String.IsNullOrEmpty(innerText) || !isnull ? innerText : null;
		}

		/// <summary>
		/// Returns the first direct child element matching name and namespace ignoring case, or
		/// null.
		/// </summary>
		static XmlElement GetElementItem(XmlElement fieldElement, string localname, string ns)
		{
			for (var node = fieldElement.FirstChild; node != null; node = node.NextSibling)
			{
				if (node.NodeType == XmlNodeType.Element && node.LocalName.Equals(localname, StringComparison.OrdinalIgnoreCase) && node.NamespaceURI.Equals(ns, StringComparison.OrdinalIgnoreCase))
				{
					return (XmlElement)node;
				}
			}
			return null;
		}
	   
	public int GetValues(object[] values)
	{
		throw new NotSupportedException();
	}

	/// <summary>
	/// Exact, case-sensitive lookup that throws KeyNotFoundException for unknown names, unlike the
	/// string indexer.
	/// </summary>
	public int GetOrdinal(string name)
	{
		return _columns[name];
	}

	/// <summary>
	/// These typed getters convert the raw string without GetValue's DBNull handling. A missing
	/// value gives the Convert default, such as false or 0, so call IsDBNull first.
	/// </summary>
	public bool GetBoolean(int i)
	{
		return Convert.ToBoolean(GetValueFromIndex(i), CultureInfo.CurrentCulture);
	}

	public byte GetByte(int i)
	{
		return Convert.ToByte(GetValueFromIndex(i), CultureInfo.CurrentCulture);
	}

	public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
	{
		throw new NotSupportedException();
	}

	public char GetChar(int i)
	{
		return Convert.ToChar(GetValueFromIndex(i), CultureInfo.CurrentCulture);
	}

	public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
	{
		throw new NotSupportedException();
	}

	public Guid GetGuid(int i)
	{
		return new Guid(Convert.ToString(GetValueFromIndex(i), CultureInfo.CurrentCulture));
	}

	public Int16 GetInt16(int i)
	{
		return Convert.ToInt16(GetValueFromIndex(i), CultureInfo.CurrentCulture);
	}

	public int GetInt32(int i)
	{
		return Convert.ToInt32(GetValueFromIndex(i), CultureInfo.CurrentCulture);
	}

	public Int64 GetInt64(int i)
	{
		return Convert.ToInt64(GetValueFromIndex(i), CultureInfo.CurrentCulture);
	}

	public float GetFloat(int i)
	{
		return Convert.ToSingle(GetValueFromIndex(i), CultureInfo.InvariantCulture);
	}

	public double GetDouble(int i)
	{
		return Convert.ToDouble(GetValueFromIndex(i), CultureInfo.InvariantCulture);
	}

	public string GetString(int i)
	{
		return Convert.ToString(GetValueFromIndex(i), CultureInfo.CurrentCulture);
	}

	public decimal GetDecimal(int i)
	{
		return Convert.ToDecimal(GetValueFromIndex(i), CultureInfo.InvariantCulture);
	}

	public DateTime GetDateTime(int i)
	{
		return Convert.ToDateTime(GetValueFromIndex(i), CultureInfo.InvariantCulture);
	}

	public IDataReader GetData(int i)
	{
		throw new NotSupportedException();
	}

	/// <summary>
	/// True only for absent or nil elements; an empty non-nil element counts as a value.
	/// </summary>
	public bool IsDBNull(int i)
	{
		var value = GetValueFromIndex(i);
		return value == null || value == DBNull.Value;
	}

	public int FieldCount
	{
		get { return _columns.Count; }
	}

	/// <summary>
	/// Returns the raw string without converting to the column type, unlike GetValue.
	/// </summary>
	public object this[int i]
	{
		get
		{
			var index = GetFieldIndex(i);
			return index != -1 ? GetValueFromSalesForceField(_currentRecord.Any[index], _columnIndexes[i].Split(new[] { '.' })) : null;
		}
	}

	/// <summary>
	/// Name matching ignores case here, and unknown names give null instead of throwing.
	/// </summary>
	public object this[string name]
	{
		get
		{
			if (name == null) { throw new ArgumentNullException("name"); }
			var pieces = name.Split(new[] { '.' });
			var column = _columns.FirstOrDefault(x => x.Key.Equals(name, StringComparison.OrdinalIgnoreCase));

			if (column.Equals(default(KeyValuePair<string, int>))) { return null; }

			var index = GetFieldIndex(column.Value);

			// The column ordinal is mapped to the element position through the field index map.
			return index != -1 ? GetValueFromSalesForceField(_currentRecord.Any[index], pieces) : null;
		}
	}

	#region IDataReader Members

	/// <summary>
	/// Does nothing, so the reader can still be read after Close.
	/// </summary>
	public void Close()
	{
	}

	[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
	public DataTable GetSchemaTable()
	{
		// Built once and cached; Dispose disposes it.
		if (_tableSchema != null) { return _tableSchema; }

		_tableSchema = new DataTable { Locale = CultureInfo.InvariantCulture };

		foreach (var column in _fields.Select(field => new DataColumn(field.Key) { DataType = GetTypeFromField(field.Value) }))
		{ _tableSchema.Columns.Add(column); }

		return _tableSchema;
	}

	public bool NextResult()
	{
		return false;
	}

	public bool Read()
	{
		if (_results?.records == null)
		{
			return false;
		}

		// The end is reached only when the batch is used up and the server has marked the results
		// done.
		_isEof = (_currentIndex == _results.records.Length && _results.done);

		if (_isEof)
		{
			return false;
		}
		// Example: with batches of two and done false, the third call fetches the next batch and
		// returns its first record. The ordinal-to-element map from the first batch is still used.
		if (_currentIndex == _results.records.Length && !_results.done)
		{
			_results = _service.QueryMore(_results.queryLocator);
			_currentIndex = 0;
		}
		_currentRecord = _results.records[_currentIndex];
		_currentIndex += 1;
		return true;
	}

	public int Depth
	{
		get { return 0; }
	}

	public bool IsClosed
	{
		get { return _isEof; }
	}

	public int RecordsAffected
	{
		get { return -1; }
	}

	~SalesforceDataReader()
	{
		// Passing false only marks the reader disposed; managed members are left to their own
		// finalization.
		Dispose(false);
	}

	#endregion

	#region IDisposable Members

	bool _disposed;

	public void Dispose()
	{
		Dispose(true);
		GC.SuppressFinalize(this);
	}

	/// <summary>
	/// The reader owns the service and disposes it, so the service cannot be reused afterward.
	/// Repeat calls do nothing.
	/// </summary>
	protected virtual void Dispose(bool disposing)
	{
		if (!_disposed)
		{
			if (disposing)
			{
				if (_service != null) { _service.Dispose(); }
				if (_tableSchema != null) { _tableSchema.Dispose(); }
			}
			_disposed = true;
		}
	}
	#endregion
	}
}
