/*
 * Describes the provider to a host that discovers it through the exported ICarbonProviderEntry
 * contract. It supplies identifiers from a register, an editor factory, an option-group template,
 * validation and a factory for the provider set. The template ties a filter option to the
 * "Packages" option, so filter browsing and validation read the current uncommitted locations.
 * CreateProviderSet later looks up both options by the same keys and builds a reader from their
 * committed values.
 */
using System;
using System.Collections.Generic;
using Ssis2008Provider.Editor;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Properties;
using System.Linq;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis2017;
using PackageCrypto;

namespace SSIS2008Provider
{
    [System.ComponentModel.Composition.Export(typeof(ICarbonProviderEntry))]
    public class SSIS2008CarbonProviderEntry : ICarbonProviderEntry
    {
        /// <summary>
        /// These explicit interface members forward to the static properties, so the identifiers
        /// can also be read without an instance.
        /// </summary>
        Guid ICarbonProviderEntry.UniqueId => UniqueId;

        Guid ICarbonProviderEntry.CompatibilityGroupId => CompatibilityGroupId;

        public string DescriptiveName => WellKnownRegister.Providers.Ssis2008.DescriptiveName;

        public static Guid UniqueId => WellKnownRegister.Providers.Ssis2008.UniqueId;

        public static Guid CompatibilityGroupId => WellKnownRegister.Providers.Ssis2008.CompatibilityGroupId;

        public CarbonProviderEditor CreateUserEditorControl()
        {
            return new SsisProviderEditor(new SsisSourceProvider());
        }

        public IOptionGroup ExpectedCreationParameters
        {
            // Each read builds new option objects, so callers never share option state through
            // this property.
            get
            {
                // "Packages" is the key that ValidateEnteredParameters and CreateProviderSet look
                // up. Its default is an empty list, which ValidateLocations rejects.
                var locationsParameter = new ComposedOption<IList<FileSystemObject>>("Packages",
                    Strings.SSIS2008CarbonProviderEntry_Packages, Strings.SSIS2008CarbonProviderEntry_The_package_s__to_load_,
                    new List<FileSystemObject>(), new ListOfFileSystemObjectEditor());
                var parameterGroup = new OptionGroup("Options", Strings.SSIS2008CarbonProviderEntry_Source, Strings.SSIS2008CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2008_provider_)
                {
                    locationsParameter
                };

                parameterGroup.Add(new FilterProviderOption("FilterProvider",
                    SsisTypeListProvider.GetTypes(),
                    o => new SsisReader(locationsParameter.DirtyValue, new BrowseSkeletonFilterProvider(o), new PackageHelper()).ReadObjects(),
                    () => ValidateLocations(locationsParameter),
                    DescriptiveName,
                    () => new SsisSessionFilterProvider()));

                return parameterGroup;
            }
        }

        private static ValidationResult ValidateLocations(IOption<IList<FileSystemObject>> locationsParameter)
        {
            // A null or empty list is invalid. For example, a list holding one package passes.
            if (locationsParameter.DirtyValue == null || locationsParameter.DirtyValue.Count < 1)
            {
                return ValidationResult.Invalid(Strings.SSIS2008CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configuring_filtering_);
            }

            return ValidationResult.Valid;
        }

        public IValidationResult ValidateEnteredParameters(IOptionGroup enteredParameters)
        {
            if (enteredParameters == null)
            {
                throw new ArgumentNullException("enteredParameters");
            }

            IList<FileSystemObject> enteredLocations;
            // A missing "Packages" option gives an invalid result instead of an exception.
            if (!enteredParameters.ComposedOptions<IList<FileSystemObject>>().TryGetOption("Packages", out enteredLocations))
            {
                return ValidationResult.Invalid(Strings.SSIS2008CarbonProviderEntry_Could_not_find_the_option__Packages__);
            }

            // Only the count is checked here. The entries themselves are not inspected.
            if (enteredLocations.Count <= 0)
            {
                return ValidationResult.Invalid(Strings.SSIS2008CarbonProviderEntry_No_packages_were_selected_to_compare_);
            }

            return ValidationResult.Valid;
        }

        public ICarbonProviderSet CreateProviderSet(IOptionGroup parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // Both indexer lookups rely on the keys created in ExpectedCreationParameters, which
            // are "Packages" and "FilterProvider".
            var locations = parameters.ComposedOptions<IList<FileSystemObject>>()["Packages"];
            var filterProvider = parameters.ComposedOptions<IFilterProvider>()["FilterProvider"];

            // The reader gets the committed locations and filter, and the writer and
            // synchronization slots get Null-named implementations.
            return new CarbonProviderSet(
                new DefaultComparisonProvider(new SsisFilter()),
                new DefaultIdentificationProvider(),
                new SsisReader(locations, filterProvider, new PackageHelper()),
                new NullObjectWriter(),
                new NullSynchronizationProvider()
            );
        }
    }
}
