using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Composition;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Properties;

namespace GarbeNix.DataGeneration.Factories
{
    /// <summary>
    /// A composable factory type that handles the various generator types that are made available.
    /// </summary>
    /// <remarks>
    /// The generator types are handled by an imported set of <see cref="IDataGenerator"/> values.
    /// </remarks>
    public class DataGeneratorFactory : ComposableFactory<IDataGenerator>
    {
        /// <summary>
        /// One lock object guards lazy creation of the single shared instance; every static member
        /// goes through Instance, so all callers see the same imported entries.
        /// </summary>
        private static readonly object Lock = new object();
        private static DataGeneratorFactory _instance;

        /// <summary>
        /// Prevents a default instance of the <see cref="DataGeneratorFactory"/> class from being created.
        /// </summary>
        private DataGeneratorFactory()
        {
        }

        private static DataGeneratorFactory Instance
        {
            get
            {
                lock (Lock)
                {
                    // Creation happens inside the lock so two threads calling at once cannot each
                    // build a separate factory and import twice.
                    return _instance ?? (_instance = new DataGeneratorFactory());
                }
            }
        }

        /// <summary>
        /// Gets the imported entries from this instance.
        /// </summary>
        /// <value>The entries.</value>
        public static IEnumerable<IDataGenerator> DataGenerators
        {
            get
            {
                // Initialize runs on every read of DataGenerators, but after the first run it
                // returns at once, so outputs are loaded only once per process.
                Instance.Initialize();
                // Entries can be null when nothing has been imported; callers then get an empty
                // sequence instead of null.
                return Instance.Entries ?? Enumerable.Empty<IDataGenerator>();
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is initialized.
        /// </summary>
        /// <value><c>true</c> if this instance is initialized; otherwise, <c>false</c>.</value>
        public bool IsInitialized { get; private set; }

        /// <summary>
        /// Finds the data generator by id.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns>
        ///   <c>null</c> if no matching data generator could be found; otherwise the data generator corresponding to the
        ///   given id.
        /// </returns>
        public IDataGenerator FindGeneratorById(Guid id)
        {
            // Entries is used directly here, so this call throws if nothing was imported, unlike
            // DataGenerators which falls back to an empty sequence.
            return Entries.FirstOrDefault(x => x.Id == id);
        }

        /// <summary>
        /// Initializes this instance.
        /// This method should be called exactly once, post-construction.
        /// </summary>
        public void Initialize()
        {
            // The flag is checked and set outside any lock, so two threads calling Initialize
            // together can both run LoadOutputs.
            if (IsInitialized)
            {
                // Already initialized. No need to do it again.
                return;
            }

            foreach (var dataGenerator in Entries ?? Enumerable.Empty<IDataGenerator>())
            {
                // Each generator must load its outputs before the factory counts as initialized;
                // if one throws, IsInitialized stays false and the next call tries all of them
                // again.
                dataGenerator.LoadOutputs();
            }

            IsInitialized = true;
        }

        /// <summary>
        /// Deserializes the data generation data source from an <see cref="XElement"/>.
        /// </summary>
        /// <param name="element">The element.</param>
        /// <returns><c>null</c> if the parse cannot be completed; otherwise an <see cref="IDataGenerator"/> matching the element's name.</returns>
        public static IDataGenerator DeserializeDataGenerationDataSource(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // Only the local name is matched, so a namespace on the element does not affect which
            // generator is chosen.
            var elementName = element.Name.LocalName;

            if (string.IsNullOrWhiteSpace(elementName))
            {
                return null;
            }

            // The name match ignores case, and the first generator whose ElementName matches wins
            // if two share a name.
            var supportedType = DataGenerators
                .FirstOrDefault(x =>
                    string.Equals(x.ElementName, elementName, StringComparison.OrdinalIgnoreCase));

            if (supportedType == null)
            {
                return null;
            }

            // A fresh instance is built and filled from the XML so the shared imported generator
            // is never changed by deserialization.
            var instance = supportedType.CreateNewInstance();
            instance.FromXElement(element);
            return instance;
        }
    }
}
