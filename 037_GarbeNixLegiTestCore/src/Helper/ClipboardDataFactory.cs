namespace GarbeNix.LegiTest.Core.Helper
{
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Windows;
    using Contracts.Core;
    using GarbeNix.Common.Helper;
    using Schema;
    using Telerik.Windows.Controls.Primitives;

    /// <summary>
    /// Used to create a <see cref="ClipboardData"/> object out of selected test step actions, assertions or assets.
    /// </summary>
    public static class ClipboardDataFactory
    {
        /// <summary>
        /// Sets an instance of the <see cref="ClipboardData"/> for use with cutting/copying the selected items.
        /// </summary>
        /// <param name="source">The control containing the selected items.</param>
        /// <param name="owningSuite">The owning suite of the items.</param>
        /// <param name="isForCopy">A flag used to indicate CUT/COPY</param>
        public static void CreateData(ItemsControlSelector source, ITestSuite owningSuite, bool isForCopy)
        {
            if (source == null)
            {
                return;
            }      

            // Action lists are tried first, then assertions, then assets; the first type whose
            // source collection is found and has selected items wins, so at most one kind of item
            // is placed on the clipboard.
            if (CutCopyElements<ITestStepAction>(source, items => new ClipboardData(items, owningSuite, isForCopy)))
            {
                return;
            }

            if (CutCopyElements<ITestAssertion>(source, items => new ClipboardData(items, owningSuite, isForCopy)))
            {
                return;
            }

            // Assets go through their own factory because their content files must be written to
            // disk before the clipboard data is built.
            CutCopyElements<ITestAsset>(source, items => CreateClipBoardDataForTestIsolationAssets(items, owningSuite, isForCopy));
        }

        /// <summary>
        /// Create a <see cref="ClipboardData"/> object for Test Isolation Assets that are for cutting or pasting.
        /// </summary>
        /// <param name="items">The items being copies or cutted.</param>
        /// <param name="owningSuite">The owering suite for the items.</param>
        /// <param name="isForCopy">A flag used to determine if these assets are to be copied or cutted.</param>
        /// <returns>An instance of the <see cref="ClipboardData"/>.</returns>
        private static ClipboardData CreateClipBoardDataForTestIsolationAssets(ICollection<ITestAsset> items, ITestSuite owningSuite, bool isForCopy)
        {
            // Content is written before the cut lock is set and before the data is serialized, so
            // the clipboard XML refers to a file that is already on disk.
            items.Each(WriteAssetContent);

            if (!isForCopy) 
            {
                // Only a cut locks the content files, since the cut assets are about to be removed
                // from their collection and their files must survive until they are pasted.
                items.Each(asset => asset.LockContentFile = true);
            }

            return new ClipboardData(items, owningSuite, isForCopy);
        }

        /// <summary>
        /// Write the contents of the supplied <see cref="ITestAsset"/> file
        /// if <see cref="ITestAsset.IsContentLoaded"/> is <see langword="true"/> or the asset file doesn't exist.
        /// </summary>
        /// <param name="asset">The asset to write the content for if necessary.</param>
        private static void WriteAssetContent(ITestAsset asset)
        {
            if (asset == null)
            {
                return;
            }
            
            ITestAssetCollection collection = asset.OwningCollection;
            if (collection == null)
            {
                return;
            }

            string fileName = collection.GetAssetFileName(asset);
            // The write is skipped only when nothing is loaded in memory and the file already
            // exists; loaded content is always written again so that unsaved edits are carried
            // along.
            if (!asset.IsContentLoaded && File.Exists(fileName))
            {
                return;
            }

            collection.WriteContentFor(asset);
        }

        /// <summary>
        /// Puts the selected items of the supplied source on the clipboard and removes them from the source when cutting.
        /// </summary>
        /// <typeparam name="T">The type of items to cut from in the supplied source.</typeparam>
        /// <param name="listBox">The list box containing items to cut.</param>
        /// <param name="clipboardDataFactory">The factory to use to cur list box items</param>
        /// <returns>A value indicating whether the operation succeeded, or if it failed.</returns>
        private static bool CutCopyElements<T>(ItemsControlSelector listBox, System.Func<ICollection<T>, ClipboardData> clipboardDataFactory)
        {
            // A null source means the control is not bound to a collection of T, which lets the
            // caller move on and try the next item type.
            var source = listBox.GetSourceCollection<T>();
            if (source == null)
            {
                return false;
            }
            
            // OfType drops selected items of any other type, so a mixed selection keeps only the
            // items of type T.
            var itemsToCut =
                listBox.SelectedItems
                    .OfType<T>()
                    .ToList();

            // An empty selection also returns false, so CreateData moves on to the next type even
            // when this source collection exists.
            if (!itemsToCut.Any())
            {
                return false;
            }

            var data = clipboardDataFactory(itemsToCut);
            // The data is stored in the clipboard format named after the ClipboardData type, as
            // its XML text.
            Clipboard.SetData(typeof(ClipboardData).Name, data.ToXElement().ToString());

            if (!data.IsForCopy)
            {
                // Items are removed only after the clipboard has been set, so a cut never loses
                // items without putting them on the clipboard first. The list is a copy, so
                // removing from the source does not disturb the loop.
                itemsToCut.Each(x => source.Remove(x));
            }
            
            return true;
        }
    }
}
