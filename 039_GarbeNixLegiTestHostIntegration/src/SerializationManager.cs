/*
 * Keeps one lazily created, process-wide map from a value type to its registered IValueSerializer.
 * Initialize builds the instance under a lock, sets the base class search path to the directory
 * holding this assembly, and copies the base class Entries into the map. GetValueSerializer calls
 * Initialize itself, so callers need no set-up step.
 */
using System;
using System.Collections.Generic;
using System.IO;
using GarbeNix.Common.Composition;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.HostIntegration
{
    public class SerializationManager : ComposableFactory<IValueSerializer>
    {
        private static SerializationManager _instanceStore;
        private static readonly object ThreadLock = new object();
        private readonly Dictionary<Type, IValueSerializer> _valueSerializers;

        private SerializationManager()
        {
            _valueSerializers = new Dictionary<Type, IValueSerializer>();
            // The CodeBase URI is tried first and unescaped into a file path; Location is used
            // only when that yields no directory.
            var original = typeof(SerializationManager).Assembly.CodeBase;
            if (!string.IsNullOrEmpty(original))
            {
                var uri = new UriBuilder(original);
                var codeBasePath = Uri.UnescapeDataString(uri.Path);
                if (!string.IsNullOrEmpty(codeBasePath))
                {
                    codeBasePath = Path.GetDirectoryName(codeBasePath);

                    if (!string.IsNullOrEmpty(codeBasePath))
                    {
                        CustomSearchPath = codeBasePath;
                        return;
                    }
                }
            }
            var location = typeof(SerializationManager).Assembly.Location;
            if (!string.IsNullOrEmpty(location))
            {
                CustomSearchPath = Path.GetDirectoryName(location);
            }
        }

        private void LoadParts()
        {
            // Each entry is stored under its ObjectType, the key GetValueSerializer looks up by
            // exact type.
            Entries.Each(x => _valueSerializers.AddIfNotExists(x.ObjectType, x));
        }

        public static void Initialize()
        {
            lock (ThreadLock)
            {
                // The check sits inside the lock, so concurrent first callers create one instance,
                // and LoadParts finishes before any other caller gets past the lock.
                if (_instanceStore != null) return;
                _instanceStore = new SerializationManager();
                _instanceStore.LoadParts();
            }
        }

        public static IValueSerializer GetValueSerializer(Type type)
        {
            Initialize();

            IValueSerializer converter = null;
            // A null type returns null instead of throwing, just as a type with no registered
            // serializer does.
            if (type != null)
            {
                _instanceStore._valueSerializers.TryGetValue(type, out converter);
            }

            return converter;
        }
    }
}
