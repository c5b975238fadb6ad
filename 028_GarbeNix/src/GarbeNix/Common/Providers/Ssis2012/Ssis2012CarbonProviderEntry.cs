using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssis.Editor;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis2017;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Sql.Properties;
using PackageCrypto;

namespace GarbeNix.Common.Providers.Ssis2012
{
    /// <summary>
    /// The SSIS 2012 provider: packages (.dtsx files, .ispac and .dtproj projects, msdb, the SSIS catalog) read by
    /// the 2012 reader. Exported through MEF so the host finds it among the provider entries.
    /// </summary>
    [Export(typeof(ICarbonProviderEntry))]
    public class Ssis2012CarbonProviderEntry : ICarbonProviderEntry
    {
        public Ssis2012CarbonProviderEntry()
        {
            DependencyManager.Initialize();
        }

        Guid ICarbonProviderEntry.UniqueId => UniqueId;

        Guid ICarbonProviderEntry.CompatibilityGroupId => CompatibilityGroupId;

        public string DescriptiveName => WellKnownRegister.Providers.Ssis2012.DescriptiveName;

        public static Guid UniqueId => WellKnownRegister.Providers.Ssis2012.UniqueId;

        public static Guid CompatibilityGroupId => WellKnownRegister.Providers.Ssis2012.CompatibilityGroupId;

        public CarbonProviderEditor CreateUserEditorControl()
        {
            return new SsisProviderEditor(new SsisSourceProvider(new PackageHelper()),
                new SsisReader(new List<FileSystemObject>(), new SsisBrowseSkeletonFilterProvider(Enumerable.Empty<string>()), new PackageHelper()));
        }

        public IOptionGroup ExpectedCreationParameters
        {
            get
            {
                // "Packages" and "FilterProvider" are the names read back in ValidateEnteredParameters and
                // CreateProviderSet; the filter reads the packages chosen but not yet committed.
                var packagesOption = new ComposedOption<IList<FileSystemObject>>("Packages",
                    Strings.SSIS2012CarbonProviderEntry_Packages, Strings.SSIS2012CarbonProviderEntry_The_package_s__to_load_,
                    new List<FileSystemObject>(), new ListOfFileSystemObjectEditor());
                var group = new OptionGroup("Options", Strings.SSIS2012CarbonProviderEntry_Source,
                    Strings.SSIS2012CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2012_provider_)
                {
                    packagesOption
                };

                group.Add(new FilterProviderOption("FilterProvider",
                    SsisTypeListProvider.GetTypes(),
                    x => new SsisReader(packagesOption.DirtyValue, new SsisBrowseSkeletonFilterProvider(x), new PackageHelper()).ReadObjects(),
                    () => ValidateLocations(packagesOption),
                    DescriptiveName,
                    () => new SsisSessionFilterProvider()));

                return group;
            }
        }

        private static ValidationResult ValidateLocations(IOption<IList<FileSystemObject>> packagesOption)
        {
            if (packagesOption.DirtyValue == null || packagesOption.DirtyValue.Count < 1)
            {
                return ValidationResult.Invalid(Strings.SSIS2012CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configuring_filtering_);
            }

            return ValidationResult.Valid;
        }

        public IValidationResult ValidateEnteredParameters(IOptionGroup enteredParameters)
        {
            if (enteredParameters == null)
            {
                throw new ArgumentNullException("enteredParameters");
            }

            IList<FileSystemObject> packages;
            if (!enteredParameters.ComposedOptions<IList<FileSystemObject>>().TryGetOption("Packages", out packages))
            {
                return ValidationResult.Invalid(Strings.SSIS2012CarbonProviderEntry_Could_not_find_the_option__Packages__);
            }

            if (packages.Count <= 0)
            {
                return ValidationResult.Invalid(Strings.SSIS2012CarbonProviderEntry_No_packages_were_selected_to_compare_);
            }

            return ValidationResult.Valid;
        }

        public ICarbonProviderSet CreateProviderSet(IOptionGroup parameters)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            var packages = parameters.ComposedOptions<IList<FileSystemObject>>()["Packages"];
            var filterProvider = parameters.ComposedOptions<IFilterProvider>()["FilterProvider"];

            return new CarbonProviderSet(
                new DefaultComparisonProvider(new SsisFilter()),
                new DefaultIdentificationProvider(),
                new SsisReader(packages, filterProvider, new PackageHelper()),
                new NullObjectWriter(),
                new NullSynchronizationProvider());
        }
    }
}
