namespace GarbeNix.DataGeneration.Profiling
{
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Reflection;
	using System.Xml.Linq;
	using Contracts;

	using Common.Composition;
	using Common.Helper;

	/// <summary>
	///    Central entry-point of access to all available column probers.
	/// </summary>
	public class ProberManager : ComposableFactory<IProberCatalog>
	{
		/// <summary>
		///    Used to serialize data access during initialization.
		/// </summary>
		private static readonly object ThreadLock = new object();

		/// <summary>
		///    Stores the class singleton.
		/// </summary>
		private static ProberManager _instanceStore;

		/// <summary>
		///    Used to locate all available <see cref="IProber" /> implementations for a specific data type.
		/// </summary>
		private readonly Dictionary<Type, IList<Func<IProber>>> _probersByType = new Dictionary<Type, IList<Func<IProber>>>();

		/// <summary>
		/// Maps each prober's unique id to its factory. A later factory with the same id replaces
		/// the earlier one, so ids must be distinct across catalogs.
		/// </summary>
		private readonly Dictionary<Guid, Func<IProber>> _probersByUniqueId = new Dictionary<Guid, Func<IProber>>();

		/// <summary>
		///    Initializes a new instance of the <see cref="ProberManager" /> class.
		/// </summary>
		private ProberManager()
		{
		}

		/// <summary>
		///    Initializes the static <see cref="ProberManager" /> instance.
		/// </summary>
		private static void Initialize()
		{
			// Double-checked under the lock so the instance is built and loaded once, even when
			// many threads call in at the same time.
			lock (ThreadLock)
			{
				if (_instanceStore != null)
				{
					return;
				}

				// Assigned before LoadParts runs, so a re-entrant call on this thread sees a
				// non-null instance and returns early.
				_instanceStore = new ProberManager();
				_instanceStore.LoadParts();
			}
		}

		/// <summary>
		/// Adds catalogs after startup. AssignParts walks every entry again, so a catalog already
		/// assigned has its factories appended a second time to the per-type lists.
		/// </summary>
		internal static void ComposeEntries(IEnumerable<IProberCatalog> entries)
		{
			Initialize();
			_instanceStore.ComposeFrom(entries);
			_instanceStore.AssignParts();
		}

		/// <summary>
		///    Loads and caches all appropriate component parts.
		/// </summary>
		private void LoadParts()
		{
			AssignParts();
		}

		/// <summary>
		///    Assigns probers to the field and type lookups.
		/// </summary>
		private void AssignParts()
		{
			Entries.Each(AssignPartsForCatalog);
		}

		/// <summary>
		///    Assigns all the probers from a catalog to the relevant lookup tables.
		/// </summary>
		/// <param name="catalog">
		///    The catalog.
		/// </param>
		private void AssignPartsForCatalog(IProberCatalog catalog)
		{
			catalog.Factories.Each(AddFactory);
		}

		/// <summary>
		///    Adds the prober to the lookup table(s).
		/// </summary>
		/// <param name="factory">
		///    The factory.
		/// </param>
		private void AddFactory(IProberFactory factory)
		{
			IList<Func<IProber>> probers;
			// The first factory for a type creates that type's list. Later factories for the same
			// type are appended in the order the catalogs list them.
			if (!_probersByType.TryGetValue(factory.CompatibleType, out probers))
			{
				_probersByType[factory.CompatibleType] = probers = new List<Func<IProber>>();
			}

			probers.Add(factory.Create);
			_probersByUniqueId[factory.UniqueTypeId] = factory.Create;
		}

		/// <summary>
		///    Returns the collection of available probers for the given data type.
		/// </summary>
		/// <param name="fieldType">
		/// </param>
		/// <param name="fieldIndex">
		/// </param>
		public static IProberSet CreateProbers(Type fieldType, int fieldIndex)
		{
			Initialize();
			return _instanceStore.CreateProbersFor(fieldType, fieldIndex);
		}

		public static IProber CreateProber(Guid proberUniqueId)
		{
			Initialize();
			return _instanceStore.CreateProberFor(proberUniqueId);
		}

		public static IProber CreateProber(XElement element)
		{
			Initialize();
			return _instanceStore.CreateProberFor(element);
		}

		/// <summary>
		///    Returns the collection of available probers for the given data type.
		/// </summary>
		/// <param name="fieldType">
		/// </param>
		/// <param name="fieldIndex">
		/// </param>
		private IProberSet CreateProbersFor(Type fieldType, int fieldIndex)
		{
			IList<Func<IProber>> probers;
			// A type with no registered probers yields an empty set instead of failing.
			if (!_probersByType.TryGetValue(fieldType, out probers))
			{
				probers = new List<Func<IProber>>();
			}

			// Each call builds fresh prober instances, so every column gets its own state.
			var probersClosed = probers.Select(x => x()).ToList();
			// The delegate is only used to get the method name in a refactor-safe way. The generic
			// argument int is a placeholder that MakeGenericMethod replaces with fieldType.
			Func<IEnumerable<IProber>, int, IProberSet> typedFactory = CreateTypedProberSet<int>;
			var methodName = typedFactory.Method.Name;
			return typeof(ProberManager)
				.GetMethod(methodName,
					BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)
				.MakeGenericMethod(fieldType)
				.Invoke(null, new object[] { probersClosed, fieldIndex }) as IProberSet;
		}

		private static IProberSet CreateTypedProberSet<T>(IEnumerable<IProber> proberFactories, int fieldIndex)
		{
			// Probers that do not implement IProber<T> for this column's runtime type are dropped
			// silently.
			return new ProberSet<T>(proberFactories.OfType<IProber<T>>().ToList(), fieldIndex);
		}

		private IProber CreateProberFor(Guid proberUniqueId)
		{
			Func<IProber> factory;
			if (!_probersByUniqueId.TryGetValue(proberUniqueId, out factory))
			{
				// Returns null for an unknown id, so callers must check the result.
				return null;
			}

			return factory();
		}

		private IProber CreateProberFor(XElement element)
		{
			var proberUniqueId = Guid.Empty;
			if (!element.ParseChildAttribute("uniqueTypeId",
				XAttributeParsers.Guid(x => proberUniqueId = x)))
			{
				// Returns null when the uniqueTypeId attribute is missing or cannot be parsed, and
				// also when the id is not registered.
				return null;
			}

			Func<IProber> factory;
			if (!_probersByUniqueId.TryGetValue(proberUniqueId, out factory))
			{
				return null;
			}

			// The prober is created first and then has its state restored from the same element.
			var prober = factory();
			prober.FromXElement(element);
			return prober;
		}
	} // ProberManager
} // GarbeNix.DataGeneration.Profiling
