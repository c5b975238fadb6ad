/*
 * Keyed store of an object's typed properties, enumerable as ICarbonProperty items. Values go in
 * through a Set overload per primitive type, through SetEnum, or as a whole property. They come
 * back by key through a GetX method per type, through the generic Get with a caller-supplied
 * default, or through TryGetX methods whose bool result reports whether the read succeeded.
 * IsCompressed reports whether the set is held in compressed form.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarbeNix.CarbonFramework
{
    /// <summary>A set of properties for a <see cref="CarbonObject"/>.</summary>
    [Localizable(false)]
    public interface ICarbonPropertySet : IEnumerable<ICarbonProperty>
    {
        int Count { get; }

        bool IsCompressed { get; }

        /// <summary>
        /// Generic read that takes a fallback value; T is limited to IConvertible types, the same
        /// family the typed accessors cover.
        /// </summary>
        T Get<T>(string propertyKey, T defaultValue) where T : IConvertible;

        bool GetBoolean(string propertyKey);

        byte GetByte(string propertyKey);

        char GetChar(string propertyKey);

        DateTime GetDateTime(string propertyKey);

        decimal GetDecimal(string propertyKey);

        double GetDouble(string propertyKey);

        short GetInt16(string propertyKey);

        int GetInt32(string propertyKey);

        long GetInt64(string propertyKey);

        ICarbonProperty GetProperty(string propertyKey);

        float GetSingle(string propertyKey);

        string GetString(string propertyKey);

        /// <summary>
        /// A TypeCode can be stored and read as a property value of its own, next to the primitive
        /// types.
        /// </summary>
        TypeCode GetTypeCode(string propertyKey);

        /// <summary>
        /// Lets a caller check that a key exists before a direct GetX read, as an alternative to
        /// the TryGetX forms.
        /// </summary>
        bool HasProperty(string propertyKey);

        void Remove(string propertyKey);

        void Set(string propertyKey, bool value);

        void Set(string propertyKey, byte value);

        void Set(string propertyKey, char value);

        void Set(string propertyKey, short value);

        void Set(string propertyKey, int value);

        void Set(string propertyKey, long value);

        void Set(string propertyKey, float value);

        void Set(string propertyKey, double value);

        void Set(string propertyKey, decimal value);

        void Set(string propertyKey, string value);

        void Set(string propertyKey, DateTime value);

        void Set(string propertyKey, TypeCode value);

        /// <summary>
        /// Stores a prebuilt property, which carries its own key, type name and value.
        /// </summary>
        void Set(ICarbonProperty property);

        /// <summary>
        /// Enums have no typed Set overload, so they are written through this generic method.
        /// </summary>
        void SetEnum<T>(string propertyKey, T value);

        bool TryGetBoolean(string propertyKey, out bool value);

        bool TryGetByte(string propertyKey, out byte value);

        bool TryGetChar(string propertyKey, out char value);

        bool TryGetDateTime(string propertyKey, out DateTime value);

        bool TryGetDecimal(string propertyKey, out decimal value);

        bool TryGetDouble(string propertyKey, out double value);

        bool TryGetInt16(string propertyKey, out short value);

        bool TryGetInt32(string propertyKey, out int value);

        bool TryGetInt64(string propertyKey, out long value);

        bool TryGetProperty(string propertyKey, out ICarbonProperty value);

        bool TryGetSingle(string propertyKey, out float value);

        bool TryGetString(string propertyKey, out string value);

        bool TryGetTypeCode(string propertyKey, out TypeCode value);
    }
}
