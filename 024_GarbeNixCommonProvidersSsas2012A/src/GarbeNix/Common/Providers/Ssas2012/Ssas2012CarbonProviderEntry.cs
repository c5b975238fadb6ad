// ReSharper disable RedundantUsingDirective
namespace GarbeNix.Common.Providers.Ssas2012
{
    #region Using Directives

    using System;
    using System.Collections.Generic;

    using System.ComponentModel.Composition;
    using System.Linq;

    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.CarbonFramework.UI;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Options;
    using GarbeNix.Common.Providers.Ssas;
    using GarbeNix.Common.Providers.Ssas.Properties;
    using GarbeNix.Common.Wrappers;

    #endregion

    /// <summary>
    /// Represents a SSAS provider entry, providing a single export for <see cref="ICarbonProviderEntry"/>.
    /// </summary>
    [Export(typeof(ICarbonProviderEntry))]
    public class Ssas2012CarbonProviderEntry : ICarbonProviderEntry
    {
        #region Constructors

        /// <summary>
        /// Runs before any instance is built, so the assembly redirect is in place before AMO types
        /// are touched.
        /// </summary>
        static Ssas2012CarbonProviderEntry()
        {
            DependencyManager.Initialize();
        }

        public Ssas2012CarbonProviderEntry()
        {
            // Creates an AMO Server straight away, so a missing or unloadable AMO assembly fails
            // construction instead of failing later use.
            CheckAccessToObjects();
        }
        #endregion

        private static void CheckAccessToObjects()
        {
            using (var server = new global::Microsoft.AnalysisServices.Server())
            { server.ID = string.Empty; }
        }

        #region ISsasCarbonProviderEntry

        #region ICarbonProviderEntry Implementation

        /// <summary>
        /// Gets the unique ID for the provider with the specified options.
        /// </summary>
        Guid ICarbonProviderEntry.UniqueId
        {
            get
            {
                return UniqueId;
            }
        }

        /// <summary>
        /// Gets the unique ID for compatibility group.
        /// </summary>
        Guid ICarbonProviderEntry.CompatibilityGroupId
        {
            get
            {
                return CompatibilityGroupId;
            }
        }

        /// <summary>
        /// Gets a human readable name for the provider.
        /// </summary>
        public string DescriptiveName
        {
            get
            {
                // Shares its name, id and compatibility group with the common SSAS provider, so
                // comparisons treat the two as one.
                return WellKnownRegister.Providers.Ssas.DescriptiveName;
            }
        }

        /// <summary>
        /// Gets the unique ID of the ssas provider.  This ID should remain constant across version of PROMPT as this is one way
        /// we can determine comparibility.
        /// </summary>
        /// <value>The unique ID.</value>
        public static Guid UniqueId
        {
            get
            {
                return WellKnownRegister.Providers.Ssas.UniqueId;
            }
        }

        /// <summary>
        /// Gets the compatibility group id for the ssas provider.  This ID should remain constant across version of PROMPT as this
        /// is one way we can determine comparibility.
        /// </summary>
        /// <value>The compatibility group id.</value>
        public static Guid CompatibilityGroupId
        {
            get
            {
                return WellKnownRegister.Providers.Ssas.CompatibilityGroupId;
            }
        }

        /// <summary>
        /// Creates a provider-defined user interface control for use in PROMPT UI.
        /// </summary>
        /// <returns></returns>
        public CarbonProviderEditor CreateUserEditorControl()
        {
            return new Ssas.Views.SsasEditorView(new SsasSourceProvider());
        }

        /// <summary>
        /// Gets a collection of parameters expected for the creation of the provider.
        /// </summary>
        /// <value>The expected creation parameters.</value>
        public IOptionGroup ExpectedCreationParameters
        {
            get
            {
                // Defaults to an empty server name; ValidateEnteredParameters rejects that until
                // the user fills it in.
                var serverNameOption = new StringOption("Server", Resources.SsasCarbonProviderEntry_Server_name, Resources.SsasCarbonProviderEntry_The_name_of_the_analysis_services_server_to_connect_to, string.Empty, false);
                var parameters = new OptionGroup("Options",
                                                 Resources.SsasCarbonProviderEntry_Source,
                                                 String.Format(CultureInfo.InvariantCulture, Resources.SsasCarbonProviderEntry_Options_relating_to_the_creation_of_the_Ssas_Server_provider___0_____, "2005 - 2014"));
                parameters.Add(serverNameOption);
                // The browse callback reads the live server name option, so filtering uses
                // whatever the user has typed so far.
                parameters.Add(new FilterProviderOption("FilterProvider", FilterableTypes, x => GetDynamicBrowseSkeleton(x, serverNameOption), () => ValidateEditor(serverNameOption), DescriptiveName));

                return parameters;
            }
        }

        internal static IList<TypeDescriptor> FilterableTypes
        {
            get
            {
                var excludedTypes = AmoTypeListExclusions.GetTypes();
                // Computed on every access; filters AmoTypeListProvider output by display name, so
                // a display name that drifts from these entries keeps the type filterable.
                var typeList = AmoTypeListProvider.GetTypes().Where(x => !excludedTypes.Contains(x.DisplayName)).ToList();

                return typeList;
            }
        }

        internal static ValidationResult ValidateEditor(IOption<string> serverNameOption)
        {
            // Whitespace-only names count as invalid here, unlike ValidateEnteredParameters, which
            // rejects only null or empty.
            return !string.IsNullOrWhiteSpace(serverNameOption?.DirtyValue) ? ValidationResult.Valid : ValidationResult.Invalid(Resources.SsasCarbonProviderEntry_The_server_name_specified_is_not_valid__Please_configure_the_server_name_before_configuring_filtering_);
        }

        internal static DynamicCarbonObjectNode GetDynamicBrowseSkeleton(ISet<string> excludedTypes, IOption<string> connectionStringOption)
        {
            // Adds to the caller's set, so the caller's exclusions grow with each call; duplicates
            // are harmless in a set.
            BrowseSkeletonTypeExclusionListProvider.GetTypes().Each(x=> excludedTypes.Add(x.FullName));
            // No filter provider is passed because the browse tree is used to build filters, not
            // apply them.
            var reader = new SsasReader(connectionStringOption.DirtyValue, null, UniqueId);

            return reader.ReadBrowseRoot(excludedTypes);
        }

        /// <summary>
        /// Validates the specified set of parameters for suitability creating a new provider.
        /// </summary>
        /// <param name="enteredParameters">The parameters entered by the user.</param>
        /// <returns>A validation result if the parameters are valid; otherwise a list of validation errors.</returns>
        public IValidationResult ValidateEnteredParameters(IOptionGroup enteredParameters)
        {
            if (enteredParameters == null)
            {
                throw new ArgumentNullException("enteredParameters");
            }

            string svrName;

            // A missing "Server" option is reported apart from an empty one.
            if (!enteredParameters.StringOptions.TryGetOption("Server", out svrName))
            {
                return ValidationResult.Invalid(new[] { Resources.SsasCarbonProviderEntry_Could_not_find_the_option__Server__ });
            }

            if (string.IsNullOrEmpty(svrName))
            {
                return ValidationResult.Invalid(new[] { Resources.SsasCarbonProviderEntry_The_server_name_specified_is_not_valid_ });
            }

            return ValidationResult.Valid;
        }

        /// <summary>
        /// Creates a carbon provider set for use in determining differences and writing differences.
        /// </summary>
        /// <param name="parameters">The parameters to use to create the provider.  These should match what is returned from
        /// <see cref="ICarbonProviderEntry.ExpectedCreationParameters" />.</param>
        /// <returns>An <see cref="ICarbonProviderSet" />.</returns>
        public ICarbonProviderSet CreateProviderSet(IOptionGroup parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // The writer throws on every write, so this set supports comparison only.
            return new CarbonProviderSet(new DefaultComparisonProvider(CompatibilityGroupId),
                                         new DefaultIdentificationProvider(),
                                         new SsasReader(parameters.StringOptions["Server"], parameters.ComposedOptions<IFilterProvider>()["FilterProvider"], UniqueId),
                                         new SsasWriter(),
                                         new SsasSynchronizationProvider());
        }
        #endregion

        #endregion
    }
}
