/*
 * Keeps one process-wide, lazily created registry of composed IValueSerializer parts, keyed by the
 * type each part handles. Initialize builds the instance under a lock and loads its entries.
 * GetValueSerializer calls Initialize first, so lookups always run against a loaded registry.
 */
using System;
using System.Collections.Generic;
using System.IO;
using GarbeNix.Common.Composition;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public class SerializationManager : ComposableFactory<IValueSerializer>
    {
        private static readonly Object ThreadLock = new Object();

        private static SerializationManager _instanceStore;
        private readonly Dictionary<Type, IValueSerializer> _valueSerializers;

        /// <summary>
        /// Points the composition search at the directory of this assembly, trying CodeBase first
        /// and Location second; if both are empty, CustomSearchPath is left unchanged.
        /// </summary>
        private SerializationManager()
        {
            _valueSerializers = new Dictionary<Type, IValueSerializer>();

            //
            // Unit Tests run using MsTest is a CopyLocal environment.  While we could set this
            // as an environment variable or something, realistically this is the appropriate
            // setting to use.

            String assemblyLocation = typeof (SerializationManager).Assembly.CodeBase;
            if (!String.IsNullOrEmpty(assemblyLocation))
            {
                // CodeBase is a URI, so its path is unescaped, for example %20 back to a space,
                // before the directory is taken.
                var uri = new UriBuilder(assemblyLocation);
                String assemblyPath = Uri.UnescapeDataString(uri.Path);
                if (!String.IsNullOrEmpty(assemblyPath))
                {
                    assemblyPath = Path.GetDirectoryName(assemblyPath);
                    if (!String.IsNullOrEmpty(assemblyPath))
                    {
                        CustomSearchPath = assemblyPath;
                        return;
                    }
                }
            }

            assemblyLocation = typeof(SerializationManager).Assembly.Location;
            if (! String.IsNullOrEmpty(assemblyLocation))
            {
                CustomSearchPath = Path.GetDirectoryName(assemblyLocation);
            }
        }

        private void LoadParts()
        {
            // Stores each entry under its ObjectType through AddIfNotExists.
            Entries.Each(x => _valueSerializers.AddIfNotExists(x.ObjectType, x));
        }

        public static void Initialize()
        {
            lock (ThreadLock)
            {
                // Creation and loading both happen inside the lock, so a concurrent caller waits
                // until entries are loaded instead of reading an empty dictionary.
                if (_instanceStore == null)
                {
                    _instanceStore = new SerializationManager();
                    _instanceStore.LoadParts();
                }
            }
        }

        /// <summary>
        /// Returns null for a null type or for a type with no registered serializer.
        /// </summary>
        public static IValueSerializer GetValueSerializer(Type type)
        {
            Initialize();

            IValueSerializer valueSerializer = null;
            if (type != null)
            {
                _instanceStore._valueSerializers.TryGetValue(type, out valueSerializer);
            }
            return valueSerializer;
        }
    }
}
