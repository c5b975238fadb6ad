/*
 * Converts values to byte arrays and back so they can be stored together with their type names.
 * Both directions pick a strategy in the same order: a TypeHandlerFactory handler that reports
 * CanSerialize, then the built-in table for Grid, ValidationResult and DifferenceLog, then a
 * serializer registered with SerializationManager, and last a plain string. The bytes carry no
 * marker of which strategy wrote them, so reading and writing must resolve a type to the same
 * strategy. SerializationManager.Initialize runs first so the registered serializers are
 * available.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.DataComparison.Comparison;
using GarbeNix.LegiTest.DataComparison.Validation;

namespace GarbeNix.LegiTest.HostIntegration
{
    public static class SerializationHandler
    {
        /// <summary>
        /// Keyed by exact runtime type, so a subclass of one of these types does not match and
        /// falls through to the later strategies.
        /// </summary>
        private static readonly Dictionary<Type, Action<object, BinaryWriter>> Serializers =
            new Dictionary<Type, Action<object, BinaryWriter>>
            {
                [typeof(Grid)] = (o, w) => ((Grid)o).Serialize(w),
                [typeof(ValidationResult)] = (o, w) => ((ValidationResult)o).Serialize(w),
                [typeof(DifferenceLog)] = (o, w) => ((DifferenceLog)o).WriteTo(w)
            };

        /// <summary>
        /// Pairs with Serializers entry for entry: each reader here must consume exactly what the
        /// matching writer produced.
        /// </summary>
        private static readonly Dictionary<Type, Func<BinaryReader, object>> Deserializers =
            new Dictionary<Type, Func<BinaryReader, object>>
            {
                [typeof(Grid)] = r => Grid.Deserialize(r, false),
                [typeof(ValidationResult)] = ValidationResult.Deserialize,
                [typeof(DifferenceLog)] = DifferenceLog.ReadFrom
            };

        /// <summary>
        /// Type.GetType with false returns null for an unknown name instead of throwing, so an
        /// unresolvable name yields false rather than an exception.
        /// </summary>
        public static bool IsValidationResult(string typeName)
        {
            return Type.GetType(typeName, false) == typeof(ValidationResult);
        }

        public static bool IsDifferenceLog(string typeName)
        {
            return Type.GetType(typeName, false) == typeof(DifferenceLog);
        }

        public static bool IsGrid(string typeName)
        {
            return Type.GetType(typeName, false) == typeof(Grid);
        }

        public static byte[] Serialize(object source)
        {
            // A null source becomes an empty array, which Deserialize(byte[], string) turns back
            // into null.
            if (source == null)
            {
                return new byte[0];
            }

            // Make sure this is loaded
            SerializationManager.Initialize();
            
            Action<object, BinaryWriter> serializer;
            var typeHandler = TypeHandlerFactory.Create(source.GetType());
            if (typeHandler.CanSerialize)
            {
                serializer = typeHandler.Write;
            }
            else if (!Serializers.TryGetValue(source.GetType(), out serializer))
            {
                // A registered serializer produces the whole byte array itself and bypasses the
                // BinaryWriter stream below.
                var domesticSerializer = SerializationManager.GetValueSerializer(source.GetType());
                if (domesticSerializer != null)
                {
                    return domesticSerializer.Serialize(source);
                }

                // BinaryWriter.Write(string) writes a length prefix and UTF-8 text, which the
                // ReadString fallback reads back as a string, not as the original type.
                serializer = (o, w) => w.Write(o.ToString());
            }

            using (var ms = new MemoryStream())
            {
                // Disposing the writer before ToArray flushes its bytes into the stream;
                // MemoryStream.ToArray still works after the stream is closed.
                using (var writer = new BinaryWriter(ms, Encoding.UTF8))
                {
                    serializer(source, writer);
                }

                return ms.ToArray();
            }
        }

        public static object Deserialize(byte[] source, string typeName)
        {
            // A missing type name or null array yields placeholder text instead of an exception,
            // so the caller always gets something displayable.
            if (string.IsNullOrEmpty(typeName) || source == null)
            {
                return "Value not available";
            }

            // Make sure this is loaded
            SerializationManager.Initialize();
            
            // Checked after the null test because an empty array is what Serialize gives for null,
            // so null is returned.
            if (source.Length == 0)
            {
                return null;
            }

            var type = Type.GetType(typeName, false);
            // An unresolvable type name also yields the placeholder text rather than throwing.
            return type == null ? "Value not available" : Deserialize(source, type);
        }

        /// <summary>
        /// Unlike the string overload, this overload throws on null arguments and does not call
        /// Initialize itself.
        /// </summary>
        public static object Deserialize(byte[] source, Type type)
        {
            if (source == null)
            {
                throw new ArgumentNullException(nameof(source));
            }

            if (type == null)
            {
                throw new ArgumentNullException(nameof(type));
            }

            Func<BinaryReader, object> deserializer;
            var typeHandler = TypeHandlerFactory.Create(type);
            if (typeHandler.CanSerialize)
            {
                deserializer = typeHandler.Read;
            }
            else if (!Deserializers.TryGetValue(type, out deserializer))
            {
                var domesticSerializer = SerializationManager.GetValueSerializer(type);
                if (domesticSerializer != null)
                {
                    return domesticSerializer.Deserialize(source);
                }

                // Mirrors the ToString fallback in Serialize; the result is a string even when the
                // requested type is something else.
                deserializer = r => r.ReadString();
            }

            using (var ms = new MemoryStream(source))
            {
                using (var reader = new BinaryReader(ms, Encoding.UTF8))
                {
                    return deserializer(reader);
                }
            }
        }
    }
}
