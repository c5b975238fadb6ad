using System;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.Linq;
using System.Collections.Generic;
using System.Reflection;
using System.IO;
using log4net;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Extensibility;
using GarbeNix.UI.Extensibility.Interfaces;
namespace ActivityLogs
{
	/// <summary>
	/// Provides a Factory class for handling the plugin framework.
	/// </summary>
	internal class FeatureLoader
	{
		/// <summary>
		/// Provides a logger utility for logging various feature factory instance messages.
		/// </summary>
		private static readonly ILog logger = LogManager.GetLogger("FeatureFactory");

		/// <summary>
		/// Provides MEF with a target for the provided features to fill.
		/// </summary>
		/// <value>All of the target <see cref="IFeature"/>s after MEF has been intialized.</value>
		[ImportMany]
		private IEnumerable<IFeature> providedFeatures;

		/// <summary>
		/// Provides MEF with a target for the provided license info providers to fill.
		/// </summary>
		/// <value>The target <see cref="ILicenseInfoProvider"/>s after MEF has been intialized.</value>
        [ImportMany]
		private IEnumerable<ILicenseInfoProvider> infoProviders;

		/// <summary>
		/// Gets the <see cref="IFeature"/> objects managed by MEF.
		/// </summary>
		public IEnumerable<IFeature> Features
		{
			// ReSharper disable once ConstantNullCoalescingCondition
			get { return providedFeatures ?? Enumerable.Empty<IFeature>(); }
		}

        /// <summary>
		/// Gets the <see cref="ILicenseInfoProvider"/> objects managed by MEF.
		/// </summary>
		public IEnumerable<ILicenseInfoProvider> LicenseInfoProviders 
        { 
            get
            { 
                return infoProviders;
            } 
        }

        /// <summary>
        /// Grabs a feature off of the feature collection via the UniqueId key.
        /// </summary>
        /// <param name="featureUniqueId">The Feature Id we are currently working with.</param>
        /// <returns>Null if nothing is found, otherwise the feature specified.</returns>
        public IFeature FindFeature(Guid featureUniqueId)
        {
            return providedFeatures != null ? providedFeatures.FirstOrDefault(x => x.UniqueId == featureUniqueId) : null;
        }

		/// <summary>
		/// Gets the <see cref="ILicenseInfoProvider"/> from the gathered set.
		/// </summary>
		/// <param name="targetAssembly">The assembly of the provider to find.</param>
		/// <returns>The provider that provides this assembly info.</returns>
        public ILicenseInfoProvider FindLicenseInfoProvider(Assembly targetAssembly)
        {
			// Providers are matched by assembly full name, so version and public key token must
			// match too; returns null when none matches.
			return infoProviders.FirstOrDefault(x => x.GetType().Assembly.FullName == targetAssembly.FullName);
        }

		/// <summary>
		/// Provides a method to load the target features via a shared factory.
		/// </summary>
		[System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Maintainability",
            "CA1506:AvoidExcessiveClassCoupling", 
            Justification = "Not that complex")]
		public void LoadAvailableFeatures()
		{
			// Plugins are searched for beside this assembly, so moving the loader to another
			// folder changes which plugins are found.
			var startDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			if (string.IsNullOrEmpty(startDirectory))
			{
				throw new InvalidOperationException("Could not get executing assembly path to load features.");
			}

			// Only files whose names end in "plugin.dll" are scanned, including all subfolders.
			var filesToScan = new List<string>(Directory.GetFiles(
                startDirectory, 
                "*plugin.dll", 
                SearchOption.AllDirectories));

			var ecc = new PluginCatalog(filesToScan);

			filesToScan.Each(x => logger.InfoFormat(System.Globalization.CultureInfo.InvariantCulture, "Found DLL {0} as composition target", x));

			// When the saved cache is current, no plugin assembly is composed through MEF and the
			// cached features are used unfiltered.
			if (ecc.IsUpToDate())
			{
				logger.Info("Composition cache is up to date");
				providedFeatures = new List<IFeature>(ecc.Features);
				infoProviders = new List<ILicenseInfoProvider>(ecc.LicenseInfoProviders);

                // Licence providers are registered on both paths, so callers can rely on the
                // registry being seeded once this method returns.
                LicenseRegistry.SeedLicenseInfoProviders(infoProviders);
				return;
			}

			using (var catalog = new AggregateCatalog())
			{
				foreach (var file in filesToScan)
				{
					// Files that fail to load return null and are skipped so one broken plugin
					// does not stop the rest.
					var potentialAssembly = LoadFileSafe(file);
					if (potentialAssembly == null)
						continue;

					AssemblyCatalog assemblyCatalog = null;
					var catalogHasParts = false;
					try
					{
						assemblyCatalog = new AssemblyCatalog(potentialAssembly);
						// Reading Parts forces type loading, which is where
						// ReflectionTypeLoadException surfaces; on that exception catchHasParts
						// stays false.
						catalogHasParts = assemblyCatalog.Parts.Any();
					}
					catch (ReflectionTypeLoadException ex)
					{
						logger.Warn(
							string.Format(
								System.Globalization.CultureInfo.InvariantCulture,
								"ReflectionTypeLoadException caught while loading DLL {0}, loader exceptions follow",
								file),
							ex);

                        ex.LoaderExceptions.Each(loadEx => logger.Error("LoaderException:", loadEx));
					}

					// Only catalogs with parts are handed to the aggregate, which then owns and
					// disposes them; empty ones are disposed here.
					if (catalogHasParts && assemblyCatalog != null)
					{
						logger.InfoFormat(System.Globalization.CultureInfo.InvariantCulture, "Found parts in {0}", file);
						catalog.Catalogs.Add(assemblyCatalog);
					}
					else if (assemblyCatalog != null)
					{
						logger.InfoFormat(System.Globalization.CultureInfo.InvariantCulture, "No parts found in {0}", file);
						assemblyCatalog.Dispose();
					}
				}

				using (var container = new CompositionContainer(catalog))
				{
					// Fills the ImportMany fields; the container is disposed straight after
					// composition.
					container.ComposeParts(this);
				}

				try
				{
					// A cache that cannot be written only costs a full scan next time, so IO
					// errors are ignored.
					new PluginCatalog(providedFeatures, infoProviders, filesToScan).Persist();
				}
				catch (IOException)
				{
				}

				// Collects the assemblies that supply a licence provider, used to filter features
				// below.
				var assemblyTracker = new HashSet<string>();
				// ReSharper disable once AccessToModifiedClosure
                infoProviders.Each(x => assemblyTracker.AddIfNotExists(x.GetType().Assembly.FullName));

                LicenseRegistry.SeedLicenseInfoProviders(infoProviders);
				// Features whose assembly supplies no licence provider are dropped; for example, a
				// plugin exporting a feature but no provider contributes nothing to Features.
				providedFeatures = new List<IFeature>(providedFeatures.Where(x => assemblyTracker.Contains(x.GetType().Assembly.FullName)));
			}
		}

		/// <summary>
		/// Loads the target assembly from the provided file in a safe manner.
		/// </summary>
		/// <param name="file">The target file path to load the assembly from.</param>
		/// <returns>The loaded assembly if possible, otherwise null.</returns>
		[System.Diagnostics.CodeAnalysis.SuppressMessage(
            "Microsoft.Reliability",
            "CA2001:AvoidCallingProblematicMethods", 
            MessageId = "System.Reflection.Assembly.LoadFrom",
            Justification = "The assembly must be loaded from a file in order for it's Location property to be set, which is needed for the PluginCatalog.")]
		private static Assembly LoadFileSafe(string file)
		{
			Assembly asm;
			try
			{
				// we're loading this from a file, so the location will get set... the assemblycatalog requires that
				asm = Assembly.LoadFrom(file);
			}
			catch (FileLoadException fex)
			{
				// Unloadable or non-.NET files are logged and yield null instead of throwing.
				logger.Warn(string.Format(System.Globalization.CultureInfo.InvariantCulture,
					"FileLoadException caught while loading DLL {0}", file), fex);
				return null;
			}
			catch (BadImageFormatException bex)
			{
				logger.Warn(string.Format(System.Globalization.CultureInfo.InvariantCulture,
					"BadImageFormatException caught while loading DLL {0}", file), bex);
				return null;
			}
			return asm;
		}
	}
}
