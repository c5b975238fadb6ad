/*
 * Defines a test step that, during test code generation, emits statements that read a chosen
 * test-suite asset into a local variable named assetContent and then store that variable in the
 * test resources under a chosen key. Both choices live in the option group built by
 * GenerateNewOptions and are reached through the TargetResourceKey and AssetUniqueId properties by
 * the option names given there. ValidateParameters checks both choices before generation, and
 * GeneratedTestResources advertises the resource the stored value becomes.
 */
namespace GarbeNix.LegiTest.Core.Actions
{
    using System.CodeDom;
    using System.Collections.Generic;
    using System.Globalization;

    using GarbeNix.Common.Options;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Contracts.Generation;
    using GarbeNix.LegiTest.Core.Assets;
    using GarbeNix.LegiTest.Core.Categories;
    using GarbeNix.LegiTest.Core.Elements;
    using GarbeNix.LegiTest.Core.Helper;
    using GarbeNix.LegiTest.Core.Options;

    public class AssetLoadAction : TestStepAction
    {
        #region Constants and Fields

        internal const string AssetLoadActionName = "Load Asset";

        public static readonly System.Guid UniqueActionTypeId = new System.Guid("F259A564-C9A1-4764-AFC9-0B190F4A3563");

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Each instance gets its own new option group from GenerateNewOptions, so asset and key
        /// settings are not shared between actions.
        /// </summary>
        public AssetLoadAction()
            : base(UniqueActionTypeId, GenerateNewOptions())
        {
            Name = AssetLoadActionName;
            TestCategory = MiscellaneousTestCategory.Instance;
            IconGeometry = "M3.4510001,11.142 L3.4510001,12.496 4.811,12.496 4.811,11.142 z M1.95,9.6420002 L6.3100001,9.6420002 6.3100001,13.996 1.95,13.996 z M8.3920003,9.6379995 L12.754,9.6379995 12.754,14 8.3920003,14 z M6.3100001,5.7059999 L6.3100001,7.5599999 1.95,7.5599999 1.95,7.0669999 4.9480001,7.0669999 z M9.8920003,4.6999998 L9.8920003,6.0599999 11.254,6.0599999 11.254,4.6999998 z M8.3920003,3.2 L12.754,3.2 12.754,7.5599999 8.3920003,7.5599999 z M1.8719999,0 L3.2320002,0 3.2320002,0.94500017 1.8719999,0.94500017 C1.2910001,0.94499999 0.94500011,1.643 0.94499993,2.322 0.94500011,3.0009999 1.2760001,3.6989999 1.8719999,3.6989999 L3.7140001,3.6989999 2.7870001,2.7750001 4.3270003,2.7750001 5.7240001,4.1719999 4.3270003,5.5669999 2.7870001,5.5669999 3.7140001,4.645 1.8719999,4.645 C0.11300011,4.645 1.1555919E-07,3.2679999 0,2.3559999 1.1555919E-07,1.443 0.11300011,0 1.8719999,0 z";
        }

        #endregion

        #region Properties

        /// <summary>
        /// The option name used here must stay identical to the one given to
        /// GeneratedResourceKeyOption in GenerateNewOptions so both refer to the same option.
        /// </summary>
        public string TargetResourceKey
        {
            get
            {
                return this.CreationParameters.StringOptions["TargetResourceKey"];
            }

            set
            {
                this.CreationParameters.StringOptions["TargetResourceKey"] = value;
            }
        }

        /// <summary>
        /// Stored as a Guid-typed option under the same name the asset picker is created with;
        /// Guid.Empty means no asset has been chosen, as ValidateParameters treats it.
        /// </summary>
        public System.Guid AssetUniqueId
        {
            get
            {
                return this.CreationParameters.ComposedOptions<System.Guid>()["AssetUniqueId"];
            }

            set
            {
                this.CreationParameters.ComposedOptions<System.Guid>()["AssetUniqueId"] = value;
            }
        }

        /// <summary>
        /// Because this is an iterator, the null checks and the asset lookup run only when the
        /// result is first enumerated, not when the method is called. The asset's read statements
        /// come first because the final Store statement refers to the assetContent variable they
        /// fill.
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            if (container == null)
            {
                throw new System.ArgumentNullException("container");
            }

            if (context == null)
            {
                throw new System.ArgumentNullException("context");
            }

            // The asset is looked up in the container passed in, not through this.GetAsset, so an
            // asset missing from that suite stops generation with InvalidOperationException.
            ITestAsset asset = container.GetAsset(AssetUniqueId);
            if (asset == null)
            {
                throw new System.InvalidOperationException(string.Format(CultureInfo.InvariantCulture, "Cannot create load asset action for asset not contained in the test suite  - '{0}'.", AssetUniqueId));
            }

            foreach (var statement in asset.ReadToVariable("assetContent"))
            {
                yield return statement;
            }

            yield return context.TestResources.Store(TargetResourceKey, new CodeVariableReferenceExpression("assetContent"));
        }

        public override IEnumerable<System.Guid> GetUsedAssetUniqueIds()
        {
            yield return AssetUniqueId;
        }

        /// <summary>
        /// Yields nothing while the selected asset cannot be found; otherwise it yields exactly one
        /// resource, typed by the full name of the asset's storage type.
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                var asset = this.GetAsset(this.AssetUniqueId);
                if (asset == null)
                {
                    yield break;
                }

                yield return new TestResource(this, this.TargetResourceKey, asset.StorageType.FullName, "Loaded asset");
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// The picker is limited to the TextFiles and Queries asset groups.
        /// </summary>
        private static IOptionGroup GenerateNewOptions()
        {
            OptionGroup options = new OptionGroup("AssetLoad", "Load asset", "Load an asset to the test resources");
            options.Add(new TestAssetPickerOption("AssetUniqueId", "Text file asset", "The asset containing the content of the file", CoreAssetGroups.TextFiles, CoreAssetGroups.Queries));
            options.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the loaded asset in the test resources", false));
            return options;
        }

        /// <summary>
        /// Both errors can be reported together. The else-if skips the lookup when no asset is
        /// chosen, so an empty selection yields only the "No asset selected" error.
        /// </summary>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
            {
                if (string.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No target resource key selected");
                }

                if (AssetUniqueId == System.Guid.Empty)
                {
                    errors.Add("No asset selected");
                } 
                else if (this.GetAsset(AssetUniqueId) == null)
                {
                    errors.Add("Asset selected could not be found");
                }
            });
        }

        #endregion
    }
}
