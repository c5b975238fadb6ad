using System;
using System.Collections.Generic;
using System.ComponentModel.Composition.Hosting;
using System.IO;
using System.Linq;

namespace GarbeNix.Common.Composition
{
    /// <summary>
    /// Base of the factories that discover their entries as MEF parts: every part exported as
    /// <typeparamref name="T"/> by an assembly in the search folder (<see cref="CustomSearchPath"/>,
    /// or the application's base folder when none is set). The folder is searched once, when
    /// <see cref="Entries"/> is first read, unless the entries were given by <see cref="ComposeFrom"/>.
    /// </summary>
    /// <typeparam name="T">The contract type of the entries.</typeparam>
    public abstract class ComposableFactory<T> where T : class
    {
        private readonly object _lock = new object();
        private CompositionContainer _container;
        private IList<T> _entries;

        /// <summary>
        /// The folder searched for assemblies that export entries.
        /// </summary>
        public string CustomSearchPath { get; protected set; }

        /// <summary>
        /// The discovered entries.
        /// </summary>
        public IEnumerable<T> Entries
        {
            get
            {
                lock (_lock)
                {
                    if (_entries == null)
                    {
                        _entries = Discover();
                    }

                    return _entries;
                }
            }
        }

        /// <summary>
        /// Uses the given entries instead of searching the folder.
        /// </summary>
        protected void ComposeFrom(IEnumerable<T> entries)
        {
            lock (_lock)
            {
                _entries = entries == null ? new List<T>() : entries.ToList();
            }
        }

        private IList<T> Discover()
        {
            var searchPath = string.IsNullOrWhiteSpace(CustomSearchPath) ? AppDomain.CurrentDomain.BaseDirectory : CustomSearchPath;
            if (!Directory.Exists(searchPath))
            {
                return new List<T>();
            }

            // The container stays alive with the factory, so the parts it made are not disposed.
            var catalog = new AggregateCatalog();
            foreach (var file in Directory.GetFiles(searchPath, "*.dll"))
            {
                // Assemblies that cannot be loaded or inspected hold no entries.
                try
                {
                    var assemblyCatalog = new AssemblyCatalog(file);
                    assemblyCatalog.Parts.ToList();
                    catalog.Catalogs.Add(assemblyCatalog);
                }
                catch (Exception ex) when (ex is BadImageFormatException || ex is FileLoadException || ex is FileNotFoundException || ex is System.Reflection.ReflectionTypeLoadException || ex is TypeLoadException)
                {
                }
            }

            _container = new CompositionContainer(catalog);
            return _container.GetExportedValues<T>().ToList();
        }
    }
}
