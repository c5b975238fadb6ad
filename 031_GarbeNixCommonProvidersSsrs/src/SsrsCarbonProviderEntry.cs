using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssrs.Editor;
using GarbeNix.Common.Providers.Ssrs.Properties;
using GarbeNix.Common.ResourceLocations;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.Providers.Ssrs
{
    /// <summary>
    /// Carbon provider entry for Ssrs Server 2012.  Configures a provider for Ssrs.
    /// </summary>
    [Export(typeof(ICarbonProviderEntry))]
    public class SsrsCarbonProviderEntry : ICarbonProviderEntry
    {
        /// <summary>
        /// Dll to check if the Ssrs designer control for any SQL versions higher than this one are installed on the machine
        /// </summary>
        private const string ReportingServicesDesignerDll = "Microsoft.ReportingServices.Designer.Controls.dll";

        /// <summary>
        /// Initializes a new instance of the <see cref="SsrsCarbonProviderEntry"/> class.
        /// </summary>
        /// <exception cref="System.InvalidOperationException">SSRS 2008 R2 or greater was not found on this machine.</exception>
        public SsrsCarbonProviderEntry()
        {
            // The versions are listed newest first; any one of them having the designer assembly
            // is enough for the provider to load.
            var majorMinorVersions = new List<Version>()
            {
                new Version(14, 0), //sql 2017
                new Version(13, 0), //sql 2016
                new Version(12, 0), //sql 2014
                new Version(11, 0), //sql 2012
                new Version(10, 0), //sql 2008-2008 r2
                new Version(9, 0) //sql 2005
            };

            // Throwing here stops the provider from being built at all on machines without the
            // designer controls, so no later member has to check again.
            if (VisualStudioDllHelper.AssemblyExists(ReportingServicesDesignerDll, majorMinorVersions) == false)
            {
                throw new InvalidOperationException(
                    Strings.Ssrs2012CarbonProviderEntry_SSRS_2008_R2_or_greater_was_not_found_on_this_machine_);
            }
        }

        #region ICarbonProviderEntry Members

        /// <summary>
        /// Gets the raw unique id.
        /// </summary>
        /// <value>
        /// The raw unique id.
        /// </value>
        Guid ICarbonProviderEntry.UniqueId
        {
            get { return UniqueId; }
        }

        /// <summary>
        /// Gets the raw compatability group id.
        /// </summary>
        /// <value>
        /// The raw compatability group id.
        /// </value>
        Guid ICarbonProviderEntry.CompatibilityGroupId
        {
            get { return CompatibilityGroupId; }
        }

        /// <summary>
        /// Gets the descriptive name.
        /// </summary>
        /// <value>
        /// The descriptive name.
        /// </value>
        public string DescriptiveName
        {
            get { return WellKnownRegister.Providers.Ssrs.DescriptiveName; }
        }

        /// <summary>
        /// Gets the unique id.
        /// </summary>
        /// <value>
        /// The unique id.
        /// </value>
        public static Guid UniqueId
        {
            get { return WellKnownRegister.Providers.Ssrs.UniqueId; }
        }

        /// <summary>
        /// Gets the compatability group id.
        /// </summary>
        /// <value>
        /// The compatability group id.
        /// </value>
        public static Guid CompatibilityGroupId
        {
            get { return WellKnownRegister.Providers.Ssrs.CompatibilityGroupId; }
        }

        /// <summary>
        /// Built fresh on every read, so any change to the exclusion list is picked up the next
        /// time the options are created.
        /// </summary>
        private static IList<TypeDescriptor> FilterableTypes
        {
            get
            {
                var excludedType = RdlomTypeListExclusions.GetTypes();

                // A type is offered for filtering only when it is not in the exclusion list and
                // its display name has no "_Of" in it, in any case; for example "ListOfItems" is
                // kept but "Array_Of_Items" is dropped.
                return SsrsProviderShell.RdlomTypeListProvider.GetTypes()
                    .Where(x => !excludedType.Contains(x.DisplayName) && x.DisplayName.IndexOf("_Of", StringComparison.OrdinalIgnoreCase) < 0).ToList();
            }
        }

        /// <summary>
        /// Creates the UI.
        /// </summary>
        /// <returns></returns>
        public CarbonProviderEditor CreateUserEditorControl()
        {
            return new SelectSsrsLocationControl();
        }

        /// <summary>
        /// Gets the expected creation parameters.
        /// </summary>
        /// <value>
        /// The expected creation parameters.
        /// </value>
        /// <remarks>
        /// The option group with the ItemName = "Options" houses two options: 
        /// a ComposedOption "ReportLocation" and a FilterProviderOption "FilterProvider" 
        /// </remarks>
        public IOptionGroup ExpectedCreationParameters
        {
            get
            {
                // The same option instance is captured by the filter callbacks below, so they see
                // whatever location the user has picked so far, not a copy.
                var reportLocationOption = new ComposedOption<Location>("ReportLocation", Strings.Ssrs2012CarbonProviderEntry_Reports, Strings.Ssrs2012CarbonProviderEntry_The_report_location_to_process_, null, new SsrsLocationEditor());

                // The names "ReportLocation" and "FilterProvider" are the keys later looked up in
                // ValidateEnteredParameters and CreateProviderSet; renaming one here means
                // renaming it there too.
                var options = new OptionGroup("Options", Strings.Ssrs2012CarbonProviderEntry_Source, Strings.Ssrs2012CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSRS_Server_2012_provider_)
                {
                    reportLocationOption,
                    new FilterProviderOption("FilterProvider", FilterableTypes, x => GetBrowseSkeleton(x, reportLocationOption), () => ValidateEditor(reportLocationOption), DescriptiveName)
                };

                return options;
            }
        }

        /// <summary>
        /// Checks the unsaved DirtyValue rather than a committed value, so filtering can be set up
        /// straight after picking a location; a null option, a null value or a location that fails
        /// its own Validate all give the same message.
        /// </summary>
        private static ValidationResult ValidateEditor(IOption<Location> reportLocation)
        {
            if (reportLocation?.DirtyValue == null || reportLocation.DirtyValue.Validate() == false) return ValidationResult.Invalid(Strings.Ssrs2012CarbonProviderEntry_The_report_location_specified_is_not_valid__Please_configure_the_report_location_before_configuring_filtering_);
            return ValidationResult.Valid;
        }

        /// <summary>
        /// Reads the objects at the current location so the filter editor has a tree to browse;
        /// this touches the report location each time it runs.
        /// </summary>
        private static ICarbonObjectRoot GetBrowseSkeleton(IEnumerable<string> excludedTypes, IOption<Location> reportLocation)
        {
            var browseSkeletonFilterProvider = new RdlomBrowseSkeletonFilterProvider(excludedTypes);

            var browseSkeletonExcludedTypes = BrowseSkeletonTypeExclusionListProvider.GetTypes();

            // Types on the browse exclusion list are turned off in addition to the types the user
            // excluded.
            browseSkeletonExcludedTypes.Each(x =>
            {
                browseSkeletonFilterProvider.AddObjectFilter(x.FullName, false);
            });

            // DirtyValue is used without a null check, so ValidateEditor must pass before the
            // browse callback is used.
            return new SsrsReader(reportLocation.DirtyValue, browseSkeletonFilterProvider, UniqueId).ReadObjects();
        }

        /// <summary>
        /// Validates the entered parameters.
        /// </summary>
        /// <param name="enteredParameters">The entered parameters.</param>
        /// <returns></returns>
        public IValidationResult ValidateEnteredParameters(IOptionGroup enteredParameters)
        {
            if (enteredParameters == null)
            {
                throw new ArgumentNullException("enteredParameters");
            }

            Location resourceLocation;
            // A missing option and a present option with a null value are told apart so the user
            // gets a distinct message for each.
            if (!enteredParameters.ComposedOptions<Location>().TryGetOption("ReportLocation", out resourceLocation))
            {
                return ValidationResult.Invalid(Strings.Ssrs2012CarbonProviderEntry_Could_not_find_the_option__ReportLocation__);
            }

            if (resourceLocation == null)
            {
                return ValidationResult.Invalid(Strings.Ssrs2012CarbonProviderEntry_No_report_location_was_selected_to_process_);
            }

            return ValidationResult.Valid;
        }

        /// <summary>
        /// Creates the provider set.
        /// </summary>
        /// <param name="parameters">The parameters.</param>
        /// <returns></returns>
        public ICarbonProviderSet CreateProviderSet(IOptionGroup parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // The indexers throw or return nothing when an option is absent; this method relies on
            // ValidateEnteredParameters having been run first, since it checks only for a null
            // group.
            return new CarbonProviderSet(
                new DefaultComparisonProvider(CompatibilityGroupId),
                new DefaultIdentificationProvider(),
                new SsrsReader(parameters.ComposedOptions<Location>()["ReportLocation"], parameters.ComposedOptions<IFilterProvider>()["FilterProvider"], UniqueId),
                new SsrsWriter(),
                new SsrsSynchronizationProvider());
        }
        #endregion
    }
}
