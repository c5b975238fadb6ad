namespace GarbeNix.LegiTest.Ssis
{
    using System;
    using System.CodeDom;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Xml.Serialization;
    using Contracts.Core;
    using Contracts.Generation;
    using Core.Actions;
    using Core.Categories;
    using Core.Elements;
    using Core.Helper;
    using Core.Options;
    using GarbeNix.Common.Options;
    using GarbeNix.Common.Providers.Ssis;
    using GarbeNix.Common.Wrappers;

    /// <summary>
    /// A Test Step Action which loads a package into a resource value.
    /// </summary>
    public class LoadPackageAction : TestStepAction, IPackageStructureProvider
    {
        /// <summary>
        /// The display name of the action.
        /// </summary>
        internal const string ActionName = "Load Package";

        /// <summary>
        /// Unique identifier of the test step action type.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("9836D268-627A-473E-89EB-413FA0B74B34");

        /// <summary>
        /// Initializes a new instance of the <see cref="LoadPackageAction" /> class.
        /// </summary>
        public LoadPackageAction()
            : base(UniqueActionTypeId, CreateCompatibleAttributeOptions())
        {
            Name = ActionName;
            this.TestCategory = SsisTestCategory.Instance;
            IconGeometry = "M5.2529999,9.8269997 L6.925,9.8269997 6.925,11.499 5.2529999,11.499 z M7.7249997,7.3559997 L9.3979998,7.3559997 9.3979998,9.0279996 7.7249997,9.0279996 z M5.2529999,7.3559997 L6.925,7.3559997 6.925,9.0279996 5.2529999,9.0279996 z M5.1009996,1.7810001 L8.8209999,1.7810001 12.83,5.7349997 12.83,14 1.8299997,14 1.8299997,6.8169997 3.0799997,6.8169997 3.0799997,12.75 11.58,12.75 11.57,6.1069996 8.5909998,6.1069996 8.5909998,3.0309997 6.3499998,3.0309997 z M1.8709998,0 L3.2319999,0 3.2319999,0.9460001 1.8709998,0.9460001 C1.2909999,0.9460001 0.94499969,1.6429996 0.94499969,2.3229995 0.94499969,3.0009995 1.2749999,3.6989999 1.8709998,3.6989999 L3.7129998,3.6989999 2.7869997,2.7749996 4.3269998,2.7749996 5.7229998,4.1709995 4.3269998,5.5669994 2.7869997,5.5669994 3.7129998,4.6449995 1.8709998,4.6449995 C0.11299992,4.6449995 0,3.2669997 0,2.3569999 0,1.4429998 0.11299992,0 1.8709998,0 z";
        }

        /// <summary>
        /// Creates the compatible attribute options.
        /// </summary>
        /// <returns>The option group with compatible attribute options for this test step action.</returns>
        private static IOptionGroup CreateCompatibleAttributeOptions()
        {
            // The group key and option names here must match the strings used in
            // PackageReferenceAssetUniqueId and TargetResourceKey; renaming one side breaks the
            // lookup of stored values.
            var option = new OptionGroup("LoadPackageAction", ActionName, "Load an SSIS Package");
            option.Add(new TestAssetPickerOption("PackageReferenceAssetUniqueId", "Package reference asset", "The package reference asset containing the details of the package to load", PackageReferenceAsset.AssetGroupTypeId));
            option.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the package placed in the test resources", false));

            return option;
        }

        /// <summary>
        /// Gets or sets the Unique Id of the package reference asset
        /// </summary>
        public Guid PackageReferenceAssetUniqueId
        {
            get { return CreationParameters.ComposedOptions<Guid>()["PackageReferenceAssetUniqueId"]; }
            set { CreationParameters.ComposedOptions<Guid>()["PackageReferenceAssetUniqueId"] = value; }
        }

        /// <summary>
        /// Gets or sets the target resource key
        /// </summary>
        public string TargetResourceKey
        {
            get { return CreationParameters.StringOptions["TargetResourceKey"]; }
            set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        /// <summary>
        /// Creates the statements necessary to apply the test (not including before and after test statements)
        /// </summary>
        /// <param name="container">The container this element exists within</param>
        /// <param name="context">The generation context containing information about the generation process.</param>
        /// <returns>The statements necessary to apply the test (not including before and after test statements)</returns>
        /// <exception cref="InvalidOperationException">The package reference asset is not contained in the test suite</exception>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // A missing asset fails generation here, before any statement is produced that would
            // refer to a package reference that was never read.
            var packageReferenceAsset = container.GetAsset(PackageReferenceAssetUniqueId);
            if (packageReferenceAsset == null)
            {
                throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot create load package action for package reference asset not contained in the test suite  - '{0}'.", PackageReferenceAssetUniqueId));                
            }

            // The generated test project needs the assemblies for the serialization interface, the
            // concrete asset type and the SSIS provider base, or the emitted code will not
            // compile.
            container.AddAssemblyReferenceFor(typeof(IXmlSerializable));
            container.AddAssemblyReferenceFor(packageReferenceAsset.GetType());
            container.AddAssemblyReferenceFor(typeof(SsisSourceProviderBase));

            // ReadToVariable must declare a variable named "packageReference", because the Load
            // call below refers to it by that exact name.
            foreach (var statement in packageReferenceAsset.ReadToVariable("packageReference"))
            {
                yield return statement;
            }

            // The emitted code calls PackageHolder.Load at test run time and stores the result
            // under TargetResourceKey. That stored type must agree with the one declared in
            // GeneratedTestResources.
            var initializePackage = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(PackageHolder)), "Load", new CodeVariableReferenceExpression("packageReference"));
            yield return context.TestResources.Store(TargetResourceKey, initializePackage);
        }

        /// <summary>
        /// Validates the type specific aspects of the parameters used to configure this element.
        /// </summary>
        /// <param name="parameterProvider">The parameter provider.</param>
        /// <returns>
        /// The <see cref="IValidationResult" /> giving information on whether the options are valid.
        /// </returns>
        protected sealed override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
            {
                // Guid.Empty means nothing was picked. The else branch skips the lookup in that
                // case, so at most one asset error is reported.
                if (PackageReferenceAssetUniqueId == Guid.Empty)
                {
                    errors.Add("No package reference asset selected");
                }
                else if (this.GetAsset(PackageReferenceAssetUniqueId) == null)
                {
                    errors.Add("Package reference asset selected could not be found");                    
                }

                if (string.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No resource key specified");                    
                }

                // This applies only to a step owned by a group rather than a test. If the group
                // has no suite, the null-conditional skips the warning.
                if (this.OwningTest == null && this.OwningGroup != null &&
                    this.OwningGroup.OwningSuite?.TargetFrameworkType == TestFrameworkType.MSTest)
                {
                    errors.Add("Package load assets at the group level may cause test failures when using the MSTest framework. Please load packages at the test level, or switch to the NUnit test framework.");
                }
            });
        }

        /// <summary>
        /// Gets the unique ids of assets used by the test step action.
        /// </summary>
        /// <returns>The list of unique ids of assets used by the test step action</returns>
        public sealed override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield return PackageReferenceAssetUniqueId;
        }

        /// <summary>
        /// Gets the test resources that will be generated as a part of this element
        /// </summary>
        /// <value>The test resources.</value>
        public sealed override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // The declared type is PackageHolder's full name, matching what CreateStatements
                // stores and what GetResourceWithActionProvider reads back with GetAsType.
                yield return new TestResource(this, TargetResourceKey, typeof(PackageHolder).FullName, "Package");
            }
        }

        /// <summary>
        /// Gets the current <see cref="SsisItem">hierarchy</see> structure for the package.
        /// </summary>
        /// <value>
        /// The structure.
        /// </value>
        public SsisItem Structure
        {
            get { return PackageStructureProvider?.Structure; }
        }

        /// <summary>
        /// Gets the last time the structure was refreshed.
        /// </summary>
        /// <value>
        /// The last refreshed.
        /// </value>
        public DateTime? LastRefreshed
        {
            get { return PackageStructureProvider?.LastRefreshed; }
        }

        /// <summary>
        /// Returns null when no asset has the selected id or the asset does not implement
        /// IPackageStructureProvider. Structure and LastRefreshed then give null, and
        /// RefreshMetadata does nothing. Reading this property may load the asset's content as a
        /// side effect.
        /// </summary>
        private IPackageStructureProvider PackageStructureProvider
        {
            get
            {
                var asset = this.GetAsset(PackageReferenceAssetUniqueId);
                if (asset == null)
                {
                    return null;
                }
                if (!asset.IsContentLoaded)
                {
                    // Without an owning collection the content stays unloaded, and the asset is
                    // still returned.
                    asset.OwningCollection?.ReadContentFor(asset);
                }
                return asset as IPackageStructureProvider;
            }
        }

        /// <summary>
        /// Refreshes the structure information.
        /// </summary>
        public void RefreshMetadata()
        {
            PackageStructureProvider?.RefreshMetadata();
        }
    }
}
