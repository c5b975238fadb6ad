using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Helper;
namespace CarbonComparison
{
	/// <summary>
	/// Defines a set of name value properties that describe a single Carbon entity.
	/// </summary>
	internal class PropertySet : ICarbonPropertySet
	{
		private readonly Dictionary<string, ICarbonProperty> _properties;

		/// <summary>
		/// Instantiates a new, empty Carbon property set.
		/// </summary>
		public PropertySet()
		{
			_properties = new Dictionary<string, ICarbonProperty>(0);
		}

		/// <summary>
		/// Instantiates a new Carbon property set as a copy of the specified property set.
		/// </summary>
		public PropertySet(ICarbonPropertySet properties)
		{
			_properties = new Dictionary<string, ICarbonProperty>(properties.Count);
			properties.Each(Set);
		}

		/// <summary>
		/// Gets the number of properties in the property set.
		/// </summary>
		public int Count
		{
			get { return _properties.Count; }
		}

		/// <summary>
		/// Gets a value indicating whether the set state has been compressed as a result of a call to
		/// <see cref="ICarbonPropertySet.AssumeDefault"/>.
		/// </summary>
		/// <remarks>
		/// This always returns false for this implementation of <see cref="ICarbonPropertySet"/>.
		/// </remarks>
		public bool IsCompressed
		{
			get { return false; }
		}

		/// <summary>
		/// Gets the value of the named property.
		/// </summary>
		/// <typeparam name="T">Type of the property expected.
		/// Type must be supported by <see cref="Convert.ChangeType(object,System.Type,IFormatProvider)"/></typeparam>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="defaultValue">The default value if the key does not exist in the
		/// <see cref="ICarbonPropertySet"/>.</param>
		/// <returns>The named property's value or the <paramref name="defaultValue"/> if not present.</returns>
		public T Get<T>(string propertyKey, T defaultValue) where T : IConvertible
		{
			ICarbonProperty result;

			if (!_properties.TryGetValue(propertyKey, out result))
			{
				return defaultValue;
			}

			return (T)Convert.ChangeType(result.Value, typeof(T), CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Gets the value of the named property as a boolean.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a boolean.</returns>
		public bool GetBoolean(string propertyKey)
		{
			return Boolean.Parse(_properties[propertyKey].Value);
		}

		/// <summary>
		/// Gets the value of the named property as a byte.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a byte.</returns>
		public byte GetByte(string propertyKey)
		{
			return Byte.Parse(_properties[propertyKey].Value, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Gets the value of the named property as a character.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a character.</returns>
		public char GetChar(string propertyKey)
		{
			return Char.Parse(_properties[propertyKey].Value);
		}

		/// <summary>
		/// Gets the value of the named property as a DateTime.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a DateTime.</returns>
		public DateTime GetDateTime(string propertyKey)
		{
			return DateTime.Parse(_properties[propertyKey].Value, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
		}

		/// <summary>
		/// Gets the value of the named property as a Decimal.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a Decimal.</returns>
		public decimal GetDecimal(string propertyKey)
		{
			return Decimal.Parse(_properties[propertyKey].Value, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Gets the value of the named property as a double-precision floating-point number.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a double-precision floating-point number.</returns>
		public double GetDouble(string propertyKey)
		{
			return Double.Parse(_properties[propertyKey].Value, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Gets an enumerator that can iterate through the <see cref="ICarbonPropertySet"/>.
		/// </summary>
		/// <returns>An <see cref="IEnumerator{ICarbonProperty}"/> for <see cref="GarbeNix.CarbonFramework.ICarbonProperty"/>.</returns>
		public IEnumerator<ICarbonProperty> GetEnumerator()
		{
			return _properties.Values.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}

		/// <summary>
		/// Gets the value of the named property as a 16-bit integer.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a 16-bit integer.</returns>
		public Int16 GetInt16(string propertyKey)
		{
			return Int16.Parse(_properties[propertyKey].Value, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Gets the value of the named property as a 32-bit integer.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a 32-bit integer.</returns>
		public Int32 GetInt32(string propertyKey)
		{
			return Int32.Parse(_properties[propertyKey].Value, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Gets the value of the named property as a 64-bit integer.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a 64-bit integer.</returns>
		public Int64 GetInt64(string propertyKey)
		{
			return Int64.Parse(_properties[propertyKey].Value, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Gets the value of the named property.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value.</returns>
		public ICarbonProperty GetProperty(string propertyKey)
		{
			return _properties[propertyKey];
		}

		/// <summary>
		/// Gets the value of the named property as a single-precision floating-point number.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a single-precision floating-point number.</returns>
		public float GetSingle(string propertyKey)
		{
			return Single.Parse(_properties[propertyKey].Value, CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// Gets the value of the named property as a string.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a string.</returns>
		public String GetString(string propertyKey)
		{
			return _properties[propertyKey].Value;
		}

		/// <summary>
		/// Gets the value of the named property as a <see cref="TypeCode"/>.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>The named property's value as a <see cref="TypeCode"/>.</returns>
		public TypeCode GetTypeCode(string propertyKey)
		{
			return (TypeCode)Enum.Parse(typeof(TypeCode), _properties[propertyKey].Value);
		}

		/// <summary>
		/// Gets whether a named property exists in this <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <returns>True if the specified property exists in this <see cref="ICarbonPropertySet"/>, false otherwise.</returns>
		public bool HasProperty(string propertyKey)
		{
			return _properties.ContainsKey(propertyKey);
		}

		/// <summary>
		/// Removes the specified property from the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		public void Remove(string propertyKey)
		{
			_properties.Remove(propertyKey);
		}

		/// <summary>
		/// Adds a boolean named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, bool value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(bool), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a byte named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, byte value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(byte), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a char named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, char value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(char), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a short named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, Int16 value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(Int16), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a integer named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, Int32 value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(Int32), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a long named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, long value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(Int64), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a float named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, float value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(float), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a double named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, double value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(double), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a decimal named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, decimal value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(decimal), value.ToString(CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Sets the value of the specified property.
		/// </summary>
		/// <param name="propertyKey">Key of the property to set.</param>
		/// <param name="value">Value of the property to set.</param>
		public void Set(string propertyKey, DateTime value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(DateTime), value.ToString("O", CultureInfo.InvariantCulture));
		}

		/// <summary>
		/// Adds a string named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, String value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(string), value);
		}

		/// <summary>
		/// Adds a type code named value property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="propertyKey">Identifier of the value.</param>
		/// <param name="value">Value to set.</param>
		public void Set(string propertyKey, TypeCode value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(TypeCode), value.ToString());
		}

		/// <summary>
		/// Adds a property to the <see cref="GarbeNix.CarbonFramework.ICarbonPropertySet"/>.
		/// </summary>
		/// <param name="property">Property to set.</param>
		public void Set(ICarbonProperty property)
		{
			if (property == null)
			{
				throw new ArgumentNullException("property");
			}

			_properties[property.PropertyKey] = property;
		}

		/// <summary>
		/// Sets the value of an enum.
		/// </summary>
		/// <typeparam name="T">The enum.</typeparam>
		/// <param name="propertyKey">Key of the property to set.</param>
		/// <param name="value">Value of the property to set.</param>
		public void SetEnum<T>(string propertyKey, T value)
		{
			_properties[propertyKey] = new CarbonProperty(propertyKey, typeof(T), value.ToString());
		}

		/// <summary>
		/// Attempts to get the value of the named property as a boolean.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a boolean, if the specified property exists and can
		/// be parsed as such.  Otherwise false.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public bool TryGetBoolean(string propertyKey, out bool value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = false;
				return false;
			}

			return Boolean.TryParse(property.Value, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a byte.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a byte, if the specified property exists and can
		/// be parsed as such.  Otherwise zero.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetByte(string propertyKey, out byte value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = 0;
				return false;
			}

			return Byte.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a character.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a character, if the specified property exists and can
		/// be parsed as such.  Otherwise a null character.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetChar(string propertyKey, out Char value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = '\0';
				return false;
			}

			return Char.TryParse(property.Value, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a DateTime.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a DateTime, if the specified property exists and can
		/// be parsed as such.  Otherwise DateTime.MinValue.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetDateTime(string propertyKey, out DateTime value)
		{
			ICarbonProperty property;

			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = DateTime.MinValue;
				return false;
			}

			return DateTime.TryParse(property.Value, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a Decimal.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a Decimal, if the specified property exists and can
		/// be parsed as such.  Otherwise zero.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetDecimal(string propertyKey, out Decimal value)
		{
			ICarbonProperty property;

			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = 0m;
				return false;
			}

			return decimal.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a double.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a double, if the specified property exists and can
		/// be parsed as such.  Otherwise zero.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetDouble(string propertyKey, out Double value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = 0d;
				return false;
			}

			return Double.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a short.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a short, if the specified property exists and can
		/// be parsed as such.  Otherwise zero.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetInt16(string propertyKey, out Int16 value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = 0;
				return false;
			}

			return Int16.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as an int.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as an int, if the specified property exists and can
		/// be parsed as such.  Otherwise zero.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetInt32(string propertyKey, out Int32 value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = 0;
				return false;
			}

			return Int32.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a long.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a long, if the specified property exists and can
		/// be parsed as such.  Otherwise zero.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetInt64(string propertyKey, out Int64 value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = 0L;
				return false;
			}
			return Int64.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value, if the specified property exists otherwise null.</param>
		/// <returns>True if the property exists, false otherwise.</returns>
		public Boolean TryGetProperty(string propertyKey, out ICarbonProperty value)
		{
			return _properties.TryGetValue(propertyKey, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a float.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a float, if the specified property exists and can
		/// be parsed as such.  Otherwise zero.</param>
		/// <returns>True if the parsing succeeded, false otherwise.</returns>
		public Boolean TryGetSingle(string propertyKey, out Single value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = 0f;
				return false;
			}

			return Single.TryParse(property.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out value);
		}

		/// <summary>
		/// Attempts to get the value of the named property as a string.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a string, if the specified property exists otherwise null.</param>
		/// <returns>The named property's value as a string.</returns>
		public Boolean TryGetString(string propertyKey, out String value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = null;
				return false;
			}

			value = property.Value;
			return true;
		}

		/// <summary>
		/// Attempts to get the value of the named property as a <see cref="System.TypeCode"/>.
		/// </summary>
		/// <param name="propertyKey">Key of the property to get the value for.</param>
		/// <param name="value">The named property's value as a <see cref="System.TypeCode"/>, if the specified property exists otherwise TypeCode.Empty.</param>
		/// <returns>True if the named property was retrieved, false otherwise.</returns>
		public Boolean TryGetTypeCode(string propertyKey, out TypeCode value)
		{
			ICarbonProperty property;
			if (!_properties.TryGetValue(propertyKey, out property))
			{
				value = TypeCode.Empty;
				return false;
			}

			return Enum.TryParse(property.Value, out value);
		}
	}
}
