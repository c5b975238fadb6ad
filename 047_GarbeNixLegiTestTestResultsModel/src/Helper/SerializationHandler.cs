/*
 * Turns test result values into byte arrays and back, given the value's type name. Each direction
 * first makes sure SerializationManager is loaded. It then takes the first route that applies: a
 * TypeHandlerFactory handler that can serialize, the built-in tables for Grid, ValidationResult
 * and DifferenceLog, a composed value serializer, and finally a plain string. Serialize and
 * Deserialize must pick the same route for a type, or stored bytes cannot be read back.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.LegiTest.DataComparison.Validation;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public static class SerializationHandler
    {
        /// <summary>
        /// Type.GetType with throwOnError false gives null for a name it cannot resolve, so these
        /// checks return false instead of throwing.
        /// </summary>
        public static Boolean IsValidationResult(String typeName)
        {
            return Type.GetType(typeName, false) == typeof (ValidationResult);
        }

        public static Boolean IsDifferenceLog(String typeName)
        {
            return Type.GetType(typeName, false) == typeof(DifferenceLog);
        }

        public static Boolean IsGrid(String typeName)
        {
            return Type.GetType(typeName, false) == typeof (Grid);
        }

        /// <summary>
        /// A null source becomes an empty array, which Deserialize maps back to null.
        /// </summary>
        public static Byte[] Serialize(Object source)
        {
            if (source == null)
            {
                return new Byte[0];
            }

            SerializationManager.Initialize();

            Action<Object, BinaryWriter> serializer;
            ITypeComparer handler = TypeHandlerFactory.Create(source.GetType());
            if (handler.CanSerialize)
            {
                serializer = handler.Write;
            }
            else if (! Serializers.TryGetValue(source.GetType(), out serializer))
            {
                // A value serializer produces the whole byte array itself, without the
                // BinaryWriter.
                var valueSerializer = SerializationManager.GetValueSerializer(source.GetType());
                if (valueSerializer != null)
                {
                    return valueSerializer.Serialize(source);
                }
                // The fallback stores ToString() as a length-prefixed UTF-8 string, which the
                // ReadString fallback in Deserialize reads, so the value comes back as a string
                // rather than as its type.
                serializer = (o, w) => w.Write(o.ToString());
            }

            using (MemoryStream ms = new MemoryStream())
            using (BinaryWriter writer = new BinaryWriter(ms, Encoding.UTF8))
            {
                serializer(source, writer);
                return ms.ToArray();
            }
        }

        /// <summary>
        /// A missing type name, null bytes or a type that cannot be resolved yield the text "Value
        /// not available"; empty bytes yield null, and that check runs before the type is resolved.
        /// </summary>
        public static Object Deserialize(Byte[] source, String typeName)
        {
            if (String.IsNullOrEmpty(typeName) || source == null)
            {
                return "Value not available";
            }

            SerializationManager.Initialize();

            if (source.Length == 0)
            {
                return null;
            }

            Type type = Type.GetType(typeName, false);
            if (type == null)
            {
                return "Value not available";
            }

            Func<BinaryReader, Object> deserializer;
            var handler = TypeHandlerFactory.Create(type);
            if (handler.CanSerialize)
            {
                deserializer = handler.Read;
            }
            else if (! Deserializers.TryGetValue(type, out deserializer))
            {
                var valueSerializer = SerializationManager.GetValueSerializer(type);
                if (valueSerializer != null)
                {
                    return valueSerializer.Deserialize(source);
                }
                deserializer = r => r.ReadString();
            }

            using (MemoryStream ms = new MemoryStream(source))
            using (BinaryReader reader = new BinaryReader(ms, Encoding.UTF8))
            {
                return deserializer(reader);
            }
        }

        /// <summary>
        /// Lookup uses the exact runtime type, so a subclass of these types does not match.
        /// </summary>
        private static readonly Dictionary<Type, Action<Object, BinaryWriter>> Serializers = new Dictionary<Type, Action<Object, BinaryWriter>>
        {
            { typeof(Grid), (o, w) => ((Grid) o).Serialize(w) },
            { typeof(ValidationResult), (o, w) => ((ValidationResult) o).Serialize(w) },
            { typeof(DifferenceLog), (o, w) => ((DifferenceLog)o).WriteTo(w) },
        };

        private static readonly Dictionary<Type, Func<BinaryReader, Object>> Deserializers = new Dictionary<Type, Func<BinaryReader, Object>>
        {
            { typeof(Grid), r => Grid.Deserialize(r, false) },
            { typeof(ValidationResult), ValidationResult.Deserialize},
            { typeof (DifferenceLog), DifferenceLog.ReadFrom},
        };
    }
}
