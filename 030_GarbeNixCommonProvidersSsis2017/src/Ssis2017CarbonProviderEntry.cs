/*
 * Exposes the SSIS 2017 provider to the Carbon framework through a MEF export. It builds what the
 * framework asks of a provider entry: identifiers, an editor control, the option group a user
 * fills in, validation of that group, and the final provider set. The constructor attaches
 * DependencyManager's assembly resolver before any SSIS work is done. The "Packages" and
 * "FilterProvider" names created in ExpectedCreationParameters are the keys that
 * ValidateEnteredParameters and CreateProviderSet read later, so all three must stay in step.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Linq;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssis.Editor;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis2017;
using GarbeNix.Common.Wrappers;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.UI;

namespace GarbeNix.Common.Providers.Ssis2017
{
    [Export(typeof(ICarbonProviderEntry))]
    public class Ssis2017CarbonProviderEntry : ICarbonProviderEntry
    {
        public Ssis2017CarbonProviderEntry()
        {
            DependencyManager.Initialize();
        }

        /// <summary>
        /// The explicit interface members forward to static properties, which read fixed values
        /// from WellKnownRegister so callers can get them without an instance.
        /// </summary>
        Guid ICarbonProviderEntry.UniqueId
        {
            get
            {
                return UniqueId;
            }
        }

        Guid ICarbonProviderEntry.CompatibilityGroupId
        {
            get { return CompatibilityGroupId; }
        }

        public string DescriptiveName
        {
            get { return WellKnownRegister.Providers.Ssis2017.DescriptiveName; }
        }

        public static Guid UniqueId
        {
            get { return WellKnownRegister.Providers.Ssis2017.UniqueId; }
        }

        public static Guid CompatibilityGroupId
        {
            get { return WellKnownRegister.Providers.Ssis2017.CompatibilityGroupId; }
        }

        public CarbonProviderEditor CreateUserEditorControl()
        {
            // The editor starts with an empty package list and a browse filter that excludes no
            // types.
            var editor = new SsisProviderEditor(new SsisSourceProvider(new PackageHelper()),
                new SsisReader(new List<FileSystemObject>(),
                    new SsisBrowseSkeletonFilterProvider(Enumerable.Empty<string>()),
                new PackageHelper()));

            return editor;
        }

        public IOptionGroup ExpectedCreationParameters
        {
            get
            {
                // A new group is built on every read; the Packages option defaults to an empty
                // list and is edited with ListOfFileSystemObjectEditor.
                var fileSystemObjectsOption = new ComposedOption<IList<FileSystemObject>>(
                            "Packages",
                            UI.Sql.Properties.Strings.SSIS2012CarbonProviderEntry_Packages,
                            UI.Sql.Properties.Strings.SSIS2012CarbonProviderEntry_The_package_s__to_load_,
                            new List<FileSystemObject>(),
                            new ListOfFileSystemObjectEditor());

                var source = new OptionGroup("Options",
                        UI.Sql.Properties.Strings.SSIS2012CarbonProviderEntry_Source,
                        UI.Sql.Properties.Strings.SSIS2012CarbonProviderEntry_Options_relating_to_the_creation_of_the_SSIS_2012_provider_);

                source.Add(fileSystemObjectsOption);
                // The filter option's callbacks close over the Packages option. The browse
                // skeleton is therefore built from the packages picked so far (DirtyValue, which
                // may not yet be committed). Filtering cannot be configured until at least one
                // package is picked. Session filtering gets a fresh SsisSessionFilterProvider.
                source.Add(new FilterProviderOption(
                              "FilterProvider",
                              SsisTypeListProvider.GetTypes(),
                              x => GetBrowseSkeleton(x, fileSystemObjectsOption),
                              () => ValidateEditor(fileSystemObjectsOption),
                              DescriptiveName,
                              () => new SsisSessionFilterProvider()
                              ));

                return source;
            }
        }

        private static ValidationResult ValidateEditor(IOption<IList<FileSystemObject>> fileSystemObjectsOption)
        {
            // Null and empty lists are treated alike, so the filter editor stays blocked until one
            // or more packages are chosen.
            if (fileSystemObjectsOption.DirtyValue == null || fileSystemObjectsOption.DirtyValue.Count < 1)
                return ValidationResult.Invalid(UI.Sql.Properties.Strings.SSIS2012CarbonProviderEntry_Please_specify_the_packages_to_filter_before_configuring_filtering_);

            return ValidationResult.Valid;
        }

        private static ICarbonObjectRoot GetBrowseSkeleton(IEnumerable<string> excludedTypes, IOption<IList<FileSystemObject>> fileSystemObjectsOption)
        {
            // Reads the chosen packages with a filter that drops the excluded type names,
            // returning the object tree offered for browsing.
            var reader = new SsisReader(fileSystemObjectsOption.DirtyValue,
                new SsisBrowseSkeletonFilterProvider(excludedTypes), new PackageHelper());
            return reader.ReadObjects();
        }

        public IValidationResult ValidateEnteredParameters(IOptionGroup enteredParameters)
        {
            if (enteredParameters == null)
                throw new ArgumentNullException("enteredParameters");

            IList<FileSystemObject> fileSystemObjects;
            // A missing Packages option and an empty package list produce separate invalid
            // results, while a null group throws.
            if (!enteredParameters.ComposedOptions<IList<FileSystemObject>>().TryGetOption("Packages", out fileSystemObjects))
            {
                return ValidationResult.Invalid(UI.Sql.Properties.Strings.SSIS2012CarbonProviderEntry_Could_not_find_the_option__Packages__);
            }

            if (fileSystemObjects.Count <= 0)
            {
                return ValidationResult.Invalid(UI.Sql.Properties.Strings.SSIS2012CarbonProviderEntry_No_packages_were_selected_to_compare_);
            }

            return ValidationResult.Valid;
        }

        public ICarbonProviderSet CreateProviderSet(IOptionGroup parameters)
        {
            if (parameters == null)
                throw new ArgumentNullException("parameters");
            // Both options are read by indexer with no checks here; the packages and filter feed
            // the SsisReader, and comparison runs through a DefaultComparisonProvider over a new
            // SsisFilter.
            var packages = parameters.ComposedOptions<IList<FileSystemObject>>()["Packages"];

            var filterProvider = parameters.ComposedOptions<IFilterProvider>()["FilterProvider"];

            return new CarbonProviderSet(
                new DefaultComparisonProvider(new SsisFilter()),
                new DefaultIdentificationProvider(),
                new SsisReader(packages, filterProvider, new PackageHelper()),
                new SsisWriter(),
                new SsisSynchronizationProvider());
        }
    }
}
