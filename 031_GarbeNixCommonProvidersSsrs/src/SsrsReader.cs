namespace GarbeNix.Common.Providers.Ssrs
{
	using System;
	using System.Globalization;
	using System.IO;
	using System.Reflection;

	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using GarbeNix.Common.Providers.Ssrs.Properties;
	using GarbeNix.Common.ResourceLocations;
	using GarbeNix.UI.Activities;


	/// <summary>
	/// Implementation of a <see cref="ObjectReaderBase"/> for Reporting Services.
	/// </summary>
	public class SsrsReader : ObjectReaderBase
	{

		#region Private Members

		/// <summary>
		/// Unique identifier for the carbon provider entry.
		/// </summary>
		private readonly Guid _carbonProviderEntryUniqueId;

		/// <summary>
		/// The file reader.
		/// </summary>
		private readonly FileReader _fileReader;

		/// <summary>
		/// Reporting location.
		/// </summary>
		private readonly Location _reportLocation;

		/// <summary>
		/// The web reader.
		/// </summary>
		private readonly WebReader _webReader;

		#endregion

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsReader" /> class.
		/// </summary>
		/// <param name="reportLocation">Location of reports.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="carbonProviderEntryUniqueId">The carbon provider entry unique identifier.</param>
		public SsrsReader(Location reportLocation, IFilterProvider filterProvider, Guid carbonProviderEntryUniqueId) :
			base(filterProvider, new DummyReferenceResolver())
		{
			// Only null is rejected here. The location's type is checked later, when objects are
			// read.
			if (reportLocation == null)
			{
				throw new ArgumentException(Strings.ErrorAtLeastOneReportLocationMustBeSpecified, "reportLocation");
			}

			_reportLocation = reportLocation;
			_carbonProviderEntryUniqueId = carbonProviderEntryUniqueId;
			// Both readers get the method itself, not its result, so the shell path is worked out
			// each time they ask for it.
			_fileReader = new FileReader(GetPathToSsrsProviderShell);
			_webReader = new WebReader(GetPathToSsrsProviderShell);
		}

		#endregion

		#region Internal Properties

		/// <summary>
		/// Gets or sets the external report processor path.
		/// </summary>
		/// <value>
		/// The external report processor path.
		/// </value>
		internal string ExternalReportProcessorPath { get; set; }

		#endregion

		#region Public Methods

		/// <summary>
		/// This method is called internally to read objects from the provider.
		/// </summary>
		/// <param name="preFilterProvider">Filtering provider to filter objects before reading in.</param>
		/// <param name="referenceResolver">The reference resolver implementer used to aid in reading from the origin.</param>
		/// <returns>
		/// A Carbon Root Node of the data read from the origin.
		/// </returns>
		protected override ICarbonObjectRoot ReadObjectsInternal(IFilterProvider preFilterProvider, IReferenceResolver referenceResolver)
		{
			ActivityMessageNode providerNode = RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture,
				Strings.ProcessingLocationMessage, 
				_reportLocation.LocationName), GarbeNix.Common.Messages.StatusMessageType.Info);
			ICarbonObjectRoot root;
			// Each location type gets its own root type name. The cast that follows depends on
			// LocationType matching the concrete Location subclass.
			switch (_reportLocation.LocationType)
			{
				case ResourceLocationType.SsrsFileLocation:
					root = new CarbonObjectRoot(_reportLocation.LocationName, "Carbon.Virtual.Microsoft.ReportingServices.FileSystem", _carbonProviderEntryUniqueId);
					_fileReader.ProcessFileLocation(root, ((FileLocation)_reportLocation).Path, preFilterProvider, providerNode, referenceResolver);
					break;
				case ResourceLocationType.SsrsWebLocation:
					root = new CarbonObjectRoot(_reportLocation.LocationName, "Carbon.Virtual.Microsoft.ReportingServices.WebService", _carbonProviderEntryUniqueId);
					// The web path gets no reference resolver, unlike the file system path.
					_webReader.ProcessWebLocation(root, (WebLocation)_reportLocation, preFilterProvider, providerNode);
					break;
				default:
					throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture,
						Strings.ReportLocationTypeNotRecognized,
						_reportLocation.LocationType));
			}

			// Filtering is applied after the whole tree has been read, so the readers load every
			// object first.
			if (preFilterProvider != null)
			{
				TreeTransformer.Transform(root, preFilterProvider);
			}
			return root;
		}

		/// <summary>
		/// Gets the path to the ssrs provider shell.
		/// </summary>
		/// <returns>The file name of the Ssrs Provider Shell.</returns>
		private string GetPathToSsrsProviderShell()
		{
			string location = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			// Returns an empty string when the assembly location has no directory, for example
			// when the assembly was loaded from bytes.
			if (string.IsNullOrWhiteSpace(location))
			{
				return string.Empty;
			}

			string ssrsProviderShell = Path.Combine(location, "GarbeNix.Common.Providers.SsrsProviderShell.exe");
			bool hasSsrsShell = File.Exists(ssrsProviderShell);
			// The bundled shell next to this assembly comes first. The external path is used only
			// when that file is missing and a path has been set. Otherwise the missing bundled
			// path is returned as it is.
			if (!hasSsrsShell && !string.IsNullOrWhiteSpace(ExternalReportProcessorPath))
			{
				return ExternalReportProcessorPath;
			}

			return ssrsProviderShell;
		}

		#endregion

	}

}
