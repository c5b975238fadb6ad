/*
 * Base class for SSIS test steps that act on package properties. It stores a resource key and a
 * list of property access items in its creation parameters. Through the resource key, it finds the
 * package resource emitted by an earlier test element. If that emitting element implements
 * IPackageStructureProvider, requests for structure, last-refresh time and metadata refresh are
 * forwarded to it. Validation checks that the key names an available resource and that at least
 * one property item exists. RevalidateAccessItems marks each item invalid whose path does not
 * appear in the current package structure.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Ssis.Properties;
using GarbeNix.Common.Options;

namespace GarbeNix.LegiTest.Ssis
{
    public abstract class PropertiesAction : TestStepAction, IPackageStructureProvider
    {
        /// <summary>
        /// A null or empty defaultName throws ArgumentNullException; otherwise it becomes the
        /// initial Name, and the step is placed in the SSIS test category.
        /// </summary>
        protected PropertiesAction(Guid uniqueTypeId, IOptionGroup optionGroup, string defaultName)
            : base(uniqueTypeId, optionGroup)
        {
            if (String.IsNullOrEmpty(defaultName))
            {
                throw new ArgumentNullException("defaultName");
            }

            Name = defaultName;
            TestCategory = SsisTestCategory.Instance;
        }

        protected sealed override GarbeNix.Common.Wrappers.IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(
                errors =>
                {
                    // Resource checks run only when the step belongs to a test or group, since
                    // otherwise there are no available resources to look the key up in. The check
                    // on Properties runs in both cases.
                    if (OwningTest != null || OwningGroup != null)
                    {
                        List<ITestResource> testResources = GetAvailableTestResources().ToList();

                        if (String.IsNullOrEmpty(PackageHolderKey))
                        {
                            errors.Add("No resource key specified for the package");
                        }
                        else if (!testResources.Any(x => x.ResourceKey == PackageHolderKey))
                        {
                            errors.Add("Resource for the package not created by any previous test actions");
                        }
                    }

                    if (Properties == null || Properties.Count == 0)
                    {
                        errors.Add("No property operations specified");
                    }
                });
        }

        /// <summary>
        /// Stored under the "PackageHolderKey" entry of the string option group in
        /// CreationParameters, so it is kept with the rest of the step's parameters.
        /// </summary>
        public string PackageHolderKey
        {
            get { return CreationParameters.ComposedOptions<string>()["PackageHolderKey"]; }
            set { CreationParameters.ComposedOptions<string>()["PackageHolderKey"] = value; }
        }

        public IList<PropertyAccessItem> Properties
        {
            get
            {
                return CreationParameters.ComposedOptions<IList<PropertyAccessItem>>()["Properties"];
            }
        }

        public SsisItem Structure
        {
            get
            {
                IPackageStructureProvider provider = GetPackageStructureProvider();
                return provider == null ? null : provider.Structure;
            }
        }

        /// <summary>
        /// Returns null when the step is not attached to a test or group, or when no available
        /// resource has a matching key. If a matching resource's emitting element does not
        /// implement IPackageStructureProvider, the cast also yields null. The first matching
        /// resource wins.
        /// </summary>
        protected IPackageStructureProvider GetPackageStructureProvider()
        {
            if (OwningTest == null && OwningGroup == null)
            {
                return null;
            }

            string resourceKey = PackageHolderKey;

            ITestResource testResource = GetAvailableTestResources().FirstOrDefault(x => x.ResourceKey == resourceKey);
            if (testResource == null)
            {
                return null;
            }
            return testResource.EmittingElement as IPackageStructureProvider;
        }

        public DateTime? LastRefreshed
        {
            get
            {
                IPackageStructureProvider provider = GetPackageStructureProvider();
                return provider == null ? null : provider.LastRefreshed;
            }
        }

        public void RefreshMetadata()
        {
            IPackageStructureProvider provider = GetPackageStructureProvider();
            if(provider == null)
                return;
            
            provider.RefreshMetadata();
        }

        /// <summary>
        /// The step reports no asset ids.
        /// </summary>
        public sealed override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        /// <summary>
        /// Without a structure, every access item is marked invalid. Otherwise, property paths are
        /// gathered from the whole flattened item tree, skipping items without properties and
        /// skipping blank paths. An item stays valid only when its path is in that set. The set
        /// compares with OrdinalIgnoreCase, so a path stored as "A" matches a structure path "a".
        /// </summary>
        public void RevalidateAccessItems()
        {
            SsisItem rootNode = Structure;
            if (rootNode == null)
            {
                this.Properties.Each(x => x.IsInvalid = true);
                return;
            }


            var ssisItems = rootNode.Flatten(x => x.Children).ToList();
            HashSet<string> usedPaths = new HashSet<string>(
                ssisItems
                    .Where(x => x.Properties != null)
                    .SelectMany(x => x.Properties)
                    .Select(x => x.Path)
                    .Where(y => !String.IsNullOrWhiteSpace(y)),
                StringComparer.OrdinalIgnoreCase);

            this.Properties.Each(x => x.IsInvalid = !usedPaths.Contains(x.Path));
        }
    }
}
