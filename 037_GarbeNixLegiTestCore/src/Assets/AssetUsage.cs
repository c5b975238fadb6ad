/*
 * Records that an asset is used, keeping only ids: the element and its owning test, or, for a step
 * action with no test, its owning group, plus the asset id.
 */
namespace GarbeNix.LegiTest.Core.Assets
{
    using GarbeNix.LegiTest.Contracts.Core;
    using System;

    public class AssetUsage : IAssetUsage
    {
        public AssetUsage(ITestElement element, Guid assetUniqueId)
        {
            if(element == null)
            {
                throw new ArgumentNullException("element");
            }

            this.ElementUniqueId = element.UniqueId;
            // An element with no owning test gets Guid.Empty here, which sends it into the group
            // lookup below.
            this.TestUniqueId = element.OwningTest?.UniqueId ?? Guid.Empty;

            if(this.TestUniqueId == Guid.Empty)
            {
                ITestStepAction testStepAction = element as ITestStepAction; // Step Actions in setup/teardown phase.
                if(testStepAction != null)
                {
                    // Only a step action with an owning group but no test takes the group's id;
                    // every other case leaves TestGroupUniqueId as Guid.Empty.
                    this.TestGroupUniqueId = testStepAction.OwningTest == null && testStepAction.OwningGroup != null ? testStepAction.OwningGroup.UniqueId : Guid.Empty;
                }
            }

            this.AssetUniqueId = assetUniqueId;
        }

        /// <summary>
        /// Test-level usage, so ElementUniqueId and TestGroupUniqueId stay Guid.Empty.
        /// </summary>
        public AssetUsage(ITest test, Guid assetUniqueId)
        {
            if (test == null)
            {
                throw new ArgumentNullException("test");
            }

            this.TestUniqueId = test.UniqueId;
            this.AssetUniqueId = assetUniqueId;
        }

        public Guid ElementUniqueId { get; }

        public Guid TestUniqueId { get; }

        public Guid TestGroupUniqueId { get; }

        public Guid AssetUniqueId { get; }
    }
}
