namespace GarbeNix.Common.Providers.Ssas2016
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.Composition;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using Microsoft.AnalysisServices;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.CarbonFramework.UI;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Options;
    using GarbeNix.Common.Providers.Ssas.Helpers;
    using GarbeNix.Common.Providers.Ssas.Views;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.UI.Sql.Enums;

    /// <summary>
    /// Ssas 2016 provider which constructs and validates the provider
    /// </summary>
    [Export(typeof(ICarbonProviderEntry))]
    public class Ssas2016CarbonProviderEntry : ICarbonProviderEntry
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Ssas2016CarbonProviderEntry"/> class. 
        /// Constructor whic is used to check if Microsoft.AnalysisServices.dll can be loaded
        /// </summary>
        public Ssas2016CarbonProviderEntry()
        {
            CheckAccessToObjects();
        }

        /// <summary>
        /// Gets the unique id
        /// </summary>
        Guid ICarbonProviderEntry.UniqueId
        {
            get { return UniqueId; }
        }

        /// <summary>
        /// Gets the compatibility group id
        /// </summary>
        Guid ICarbonProviderEntry.CompatibilityGroupId
        {
            get { return CompatibilityGroupId; }
        }

        /// <summary>
        /// Functions to check if you can connect to any object in Microsoft.AnalysisServices.dll
        /// Done because of dependency issues that prevent the create project wizard from rendering
        /// </summary>
        private static void CheckAccessToObjects()
        {
            // Creating and disposing an AMO Server forces Microsoft.AnalysisServices to load at
            // construction, so a missing or mismatched assembly fails when the export is
            // instantiated rather than later while the wizard renders.
            using (var assemblycheck = new Server())
            {
                // The assignment only touches a member so the Server type is actually used; the
                // instance is disposed straight away and never connects.
                assemblycheck.ID = string.Empty;
            }
        }
        
        /// <summary>
        /// Gets the descriptive name of the provider
        /// </summary>
        public string DescriptiveName
        {
            get
            {
                return WellKnownRegister.Providers.Ssas2016.DescriptiveName;
            }
        }

        /// <summary>
        /// Gets the unique id of the provider
        /// </summary>
        public static Guid UniqueId
        {
            get { return WellKnownRegister.Providers.Ssas2016.UniqueId; }
        }

        /// <summary>
        /// Gets the compatibility group id that will be used to determine which providers are compatible for compare projects and deployment
        /// </summary>
        public static Guid CompatibilityGroupId
        {
            get { return WellKnownRegister.Providers.Ssas2016.CompatibilityGroupId; }
        }

        /// <summary>
        /// Gets a user control that allows the user to edit the creation parameters for the provider
        /// </summary>
        /// <returns>The user control for editing the parameters of the provider</returns>
        public CarbonProviderEditor CreateUserEditorControl()
        {
            // A new source provider is created for each editor, so editors do not share state.
            return new SsasEditorView(new SsasSourceProvider());
        }

        /// <summary>
        /// Gets a description of the expected parameters for this provider to create a new instance of 
        /// an <see cref="ICarbonProviderSet"/>
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope", Justification = "Owned in external scope")]
        public IOptionGroup ExpectedCreationParameters
        {
            get
            {
                // The option keys "Server", "Username", "Password", "SsasLocation",
                // "IntegratedAuthenticationChecked" and "FilterProvider" are also used by string
                // in ValidateEnteredParameters and CreateProviderSet and must match exactly.
                var serverNameOption = new StringOption("Server", Providers.Ssas.Properties.Resources.SsasCarbonProviderEntry_Server_name, Providers.Ssas.Properties.Resources.SsasCarbonProviderEntry_The_name_of_the_analysis_services_server_to_connect_to, string.Empty, false);
                // Defaults to on-premises, so a new project browses without credentials until
                // Azure is chosen.
                var locationOption = new EnumOption<Ssas2016LocationType>(
                    "SsasLocation",
                    "Location",
                    "Whether this is an On-premises or Azure Analysis Services Server. \r\nNote: In order to connect to Azure Analysis Services, users will need to download and install the latest Microsoft Azure Analysis Services Client Libraries.",
                    Ssas2016LocationType.OnPremises);
                var usernameOption = new StringOption("Username", "User name", "The active directory username used to connect to the azure analysis services server when integrated authentication is turned off", string.Empty, false);
                // A fresh empty SecureString is created on every read of this property, so each
                // option group has its own password instance.
                var passWordOption = new SecureStringOption("Password", "Password", "The password for the Azure active active directory username that is used to connect to the azure analysis services server when integrated authentication is turned off", new System.Security.SecureString());
                var integratedAuthenticationOption = new BoolOption("IntegratedAuthenticationChecked", "Azure Integrated Authentication", "When connecting to an Azure Analysis Services Server, designates whether to use Integrated Authentication or a user name and password", false);

                var ssasGroup = new OptionGroup(
                    "Options",
                    Providers.Ssas.Properties.Resources.SsasCarbonProviderEntry_Source,
                    string.Format(
                        CultureInfo.InvariantCulture,
                        Providers.Ssas.Properties.Resources.SsasCarbonProviderEntry_Options_relating_to_the_creation_of_the_Ssas_Server_provider___0_____,
                        "2016"));
                ssasGroup.Add(serverNameOption);
                ssasGroup.Add(usernameOption);
                ssasGroup.Add(passWordOption);
                ssasGroup.Add(locationOption);
                ssasGroup.Add(integratedAuthenticationOption);
                ssasGroup.Add(
                    new FilterProviderOption(
                        "FilterProvider",
                        FilterableTypes,
                        x => locationOption.DirtyValue == Ssas2016LocationType.OnPremises?
                            GetDynamicBrowseSkeleton(x, serverNameOption)
                            : GetDynamicBrowseSkeleton(x, serverNameOption, usernameOption, passWordOption, integratedAuthenticationOption),
                        () => ValidateEditor(locationOption, serverNameOption, usernameOption, integratedAuthenticationOption),
                            DescriptiveName));

                return ssasGroup;
            }
        }

        /// <summary>
        /// Gets the types that are allowed to be filtered in Team System on Source provider
        /// </summary>
        private static IList<TypeDescriptor> FilterableTypes
        {
            get
            {
                var excludedType = AmoTypeListExclusions.GetTypes();

                // Exclusion is by display name, while the browse skeleton exclusions are added by
                // full type name; the two lists are not interchangeable.
                return (from type in AmoTypeListProvider.GetTypes() where !excludedType.Contains(type.DisplayName) select type).ToList();
            }
        }


        /// <summary>
        /// Validates the editor
        /// </summary>
        /// <param name="locationOption">Is this an azure or on-premises ssas server</param>
        /// <param name="serverNameOption">The server name that must not be null, empty or equal to localhost</param>
        /// <param name="usernameOption">The username</param>
        /// <param name="integratedSecurityOption">Integrated Authentication Checkbox</param>
        /// <returns>The 
        /// <see cref="ValidationResult"/> that provides indication if the validation was successful and potential
        /// reasons why it was not</returns>
        private static ValidationResult ValidateEditor(
            IOption<Ssas2016LocationType> locationOption,
            IOption<string> serverNameOption,
            IOption<string> usernameOption,
            IOption<bool> integratedSecurityOption)
        {
            return ParameterHelper.Validate(
                locationOption.DirtyValue,
                serverNameOption.DirtyValue,
                usernameOption.DirtyValue,
                integratedSecurityOption.DirtyValue);
        }

        /// <summary>
        /// Returns the dynamic browse skeleton for a given server name
        /// </summary>
        /// <param name="excludedTypes">Any type that should be filtered out</param>
        /// <param name="connectionStringOption">The server name connection string</param>
        /// <returns>A dynamic browse skeleton for this provider</returns>
        private static DynamicCarbonObjectNode GetDynamicBrowseSkeleton(
            ISet<string> excludedTypes,
            IOption<string> connectionStringOption)
        {
            // This mutates the caller's set: the fixed browse exclusions are added to whatever the
            // caller already excluded, and repeated calls on the same set add nothing new because
            // it is a set.
            BrowseSkeletonTypeExclusionListProvider.GetTypes().Each(x => excludedTypes.Add(x.FullName));

            // A null filter provider is passed because this reader only reads the browse root used
            // to build the filter; the real filter is attached in CreateProviderSet.
            var reader = new SsasReader(connectionStringOption.DirtyValue, null, UniqueId);

            return reader.ReadBrowseRoot(excludedTypes);
        }

        /// <summary>
        /// Returns the dynamic browse skeleton for a given server name
        /// </summary>
        /// <param name="excludedTypes">Any type that should be filtered out</param>
        /// <param name="serverName">The ssas server name</param>
        /// <param name="username">Username that is used when integrated security is not checked</param>
        /// <param name="password">Password that is used when integrated security is not checked</param>
        /// <param name="integratedSecurity">Is the current instance to use the integrated security credentials</param>
        /// <returns>A dynamic browse skeleton for this provider</returns>
        private static DynamicCarbonObjectNode GetDynamicBrowseSkeleton(
            ISet<string> excludedTypes,
            IOption<string> serverName,
            IOption<string> username,
            IOption<System.Security.SecureString> password,
            IOption<bool> integratedSecurity)
        {
            // Same exclusion merge as the on-premises overload; the two must stay in step so both
            // locations show the same browsable types.
            BrowseSkeletonTypeExclusionListProvider.GetTypes().Each(x => excludedTypes.Add(x.FullName));

            // The user name and password are passed even when integrated security is on;
            // ParameterHelper.Validate decides which combination is acceptable, not this method.
            var reader = new SsasReader(
                serverName.DirtyValue,
                username.DirtyValue,
                password.DirtyValue,
                integratedSecurity.DirtyValue,
                null,
                UniqueId);

            return reader.ReadBrowseRoot(excludedTypes);
        }

        /// <summary>
        /// Validates the parameters against some rules
        /// </summary>
        /// <param name="enteredParameters">All entered parameters</param>
        /// <returns>A 
        /// <see cref="IValidationResult"/>containing information about the validation succes or potential failures</returns>
        /// <exception cref="ArgumentNullException"><paramref name="enteredParameters"/> was <c>null</c></exception>
        public IValidationResult ValidateEnteredParameters(IOptionGroup enteredParameters)
        {
            if (enteredParameters == null)
            {
                throw new ArgumentNullException("enteredParameters");
            }

            Ssas2016LocationType locationType;
            // Each option is looked up by the key it was registered under in
            // ExpectedCreationParameters; renaming a key there without changing it here makes
            // validation report the option as missing.
            if (!enteredParameters.EnumOptions<Ssas2016LocationType>().TryGetOption("SsasLocation", out locationType))
            {
                return ValidationResult.Invalid("Could not find the option for the SSAS 2016 Location");
            }

            string server;
            if (!enteredParameters.StringOptions.TryGetOption("Server", out server))
            {
                return ValidationResult.Invalid(Providers.Ssas.Properties.Resources.SsasCarbonProviderEntry_Could_not_find_the_option__Server__);
            }

            string username;
            if (!enteredParameters.StringOptions.TryGetOption("Username", out username))
            {
                return ValidationResult.Invalid("Could not find the option for username");
            }

            bool integratedSecurity;
            if (!enteredParameters.BoolOptions.TryGetOption("IntegratedAuthenticationChecked", out integratedSecurity))
            {
                return ValidationResult.Invalid("Could not find the option for integrated authentication");
            }

            System.Security.SecureString password;
            // The password is only checked for presence and is not passed to Validate, so an empty
            // SecureString is accepted at this stage.
            if (!enteredParameters.SecureStringOptions.TryGetOption("Password", out password))
            {
                return ValidationResult.Invalid("Could not find the option 'Password'.");
            }

            // Lookups stop at the first missing option, so only one missing-option message is ever
            // returned.
            return ParameterHelper.Validate(
                locationType,
                server,
                username,
                integratedSecurity);
        }

        /// <summary>
        /// Creates a provider set which contains details about how to compare and deploy to the source provider
        /// </summary>
        /// <param name="parameters">The entered parameters</param>
        /// <returns>A <see cref="ICarbonProviderSet"/> that contains the comparison provider, identification provider, source reader, target writer and synchronization provider</returns>
        public ICarbonProviderSet CreateProviderSet(IOptionGroup parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // Uses the indexers rather than TryGetOption, so this assumes
            // ValidateEnteredParameters has already passed; a missing key would throw here instead
            // of returning a validation result.
            var source =
                parameters.EnumOptions<Ssas2016LocationType>()["SsasLocation"] == Ssas2016LocationType.OnPremises ?
                    new SsasReader(
                        parameters.StringOptions["Server"],
                        parameters.ComposedOptions<IFilterProvider>()["FilterProvider"],
                        UniqueId) :
                    new SsasReader(
                        parameters.StringOptions["Server"],
                        parameters.StringOptions["Username"],
                        parameters.SecureStringOptions["Password"],
                        parameters.BoolOptions["IntegratedAuthenticationChecked"],
                        parameters.ComposedOptions<IFilterProvider>()["FilterProvider"],
                        UniqueId);

            // The comparison provider is keyed on the compatibility group id, which decides which
            // other providers this one can be compared and deployed against.
            return new CarbonProviderSet(
                new DefaultComparisonProvider(
                    CompatibilityGroupId),
                new DefaultIdentificationProvider(),
                source,
                new SsasWriter(),
                new global::GarbeNix.Common.Providers.Ssas.SsasSynchronizationProvider());
        }
    }
}
