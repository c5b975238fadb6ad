/*
 * Lets the user pick new containers for an asset in a checkbox tree of the test suite, then moves
 * and copies the asset to match. MoveAsset builds the tree, marks the asset's current container,
 * shows the dialog and passes the checked containers to HandleAssetMove. HandleAssetMove keeps the
 * asset where it is or moves it to one root container. It copies it into every other selected
 * container and duplicates the suite's parameter mappings for each copy.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Media;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.UI.VisualStudioExtensibility.Helper;

namespace GarbeNix.LegiTest.Core.Refactoring
{
    /// <summary>
    /// Handles showing UI for assests and setting them to the new location
    /// </summary>
    public static class AssetMover
    {
        public static void MoveAsset(ITestAsset asset, ITestSuite testSuite)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            if (testSuite == null)
            {
                throw new ArgumentNullException("testSuite");
            }

            // Without a current container nothing can be marked in the tree or moved, so the
            // method returns before any UI is shown.
            if (asset.OwningCollection == null || asset.OwningCollection.OwningContainer == null)
            {
                return;
            }

            var ourTestSuite = new TreeItem(testSuite, false, false);

            var ourTestSuiteContainer = asset.OwningCollection.OwningContainer;
            // The whole tree is flattened so the current container is found at any depth; it
            // starts checked and gets a status icon and text marking it as the current location.
            ourTestSuite.Flatten(x => x.Children)
                        .Where(x => x.Item == ourTestSuiteContainer)
                        .Each(x =>
                        {
                                  x.IsChecked = true;
                                  x.StatusIcon = Geometry.Parse("M45.570068359375,16.919921875L27.47998046875,35.02001953125 18.4200439453125,25.9599609375 12.4000244140625,32 27.47998046875,47.0899658203125 51.6099853515625,22.9599609375z M32,0C49.6700439453125,0 64,14.3399658203125 64,32 64,49.669921875 49.6700439453125,64 32,64 14.340087890625,64 0,49.669921875 0,32 0,14.3399658203125 14.340087890625,0 32,0z");
                                  x.StatusText = Properties.Strings.AssetMover_MoveAsset_This_is_where_the_asset_is_currently_defined;
                        });

            var prompt = string.Format(CultureInfo.CurrentCulture,
                                       Properties.Strings.AssetMover_MoveAsset_Select_the_new_locations_for_the_asset,
                                       asset.Name);

            var dialog = new TreeItemSelectorDialog(new[] { ourTestSuite },
                                                    Properties.Strings.AssetMover_MoveAsset_Move_Asset,
                                                    prompt,
                                                    true,
                                                    true);

            var dialogResult = WindowHelper.ShowVsDialog(dialog);
            // A null or false dialog result, such as a cancel, leaves the asset unchanged.
            if (dialogResult.HasValue && dialogResult.Value)
            {
                // Only checked items whose item is an asset container are kept; other checked
                // nodes are dropped.
                var selectedContainers = dialog.CheckedItems
                                               .Select(x => x.Item)
                                               .OfType<ITestAssetContainer>()
                                               .ToList();

                HandleAssetMove(asset, selectedContainers, testSuite);
            }
        }

        /// <summary>
        /// Handles moving the asset to the proper levels
        /// </summary>
        private static void HandleAssetMove(ITestAsset asset, ICollection<ITestAssetContainer> selectedContainers, ITestSuite testSuite)
        {
            var assetContainer = asset.OwningCollection.OwningContainer;

            ITestAssetContainer rootAssetContainer = null;
            var newLocations = new List<ITestAssetContainer>();

            // The current container stays selected, keep the asset there
            // and copy it to the other selected containers
            if (selectedContainers.Contains(assetContainer))
            {
                // rootAssetContainer stays null on this path, so the asset is not moved, only
                // copied.
                newLocations.AddRange(selectedContainers.Where(x => x != assetContainer));
            }
            // New location is on an ancestor container
            else
            {
                ITestAssetContainer ancesterNewLocation = null;
                var currentContainer = asset.OwningCollection.OwningContainer.Parent as ITestAssetContainer;
                // The walk goes up to the top and overwrites the match each time, so the highest
                // checked ancestor wins: with container C under P under Q and both P and Q
                // checked, Q becomes the root.
                while (currentContainer != null)
                {
                    if (selectedContainers.Contains(currentContainer))
                    {
                        ancesterNewLocation = currentContainer;
                    }
                    currentContainer = currentContainer.Parent as ITestAssetContainer;
                }
                // If no ancestor is checked, the first selected container becomes the root.
                rootAssetContainer = ancesterNewLocation ?? selectedContainers.First();
                newLocations.AddRange(selectedContainers.Where(x => x != rootAssetContainer));
            }

            // Just do a move if the root container has changed
            if (rootAssetContainer != null)
            {
                asset.MoveTo(rootAssetContainer.Assets);
            }

            // ToList takes a snapshot of the mappings first, because the loop below adds to this
            // same Mappings collection while reading them.
            var assetParameterMappings = testSuite.Parameters.Mappings.Where(x => x.TargetElementId == asset.UniqueId).ToList();
            
            // Now, for each new container we need to handle the proper asset stuffs
            foreach (var newLocation in newLocations)
            {
                // Each copy gets its own empty id map, and the copy's own UniqueId is then used as
                // the target of the duplicated mappings.
                var newAsset = asset.CopyTo(newLocation.Assets, new Dictionary<Guid, Guid>());
                
                foreach (var mapping in assetParameterMappings)
                {
                    testSuite.Parameters.Mappings.Add(new TestSuiteParameterMapping
                                                      {
                                                              ParameterName = mapping.ParameterName,
                                                              TargetElementId = newAsset.UniqueId,
                                                              TargetPropertyName = mapping.TargetPropertyName
                                                      });
                }
            }
        }
    }
}
