/*
 * Recovers the collection behind an ItemsControl, either as a plain IList or as a typed
 * ObservableCollection. Both methods first try ItemsSource itself. If it is a ListCollectionView,
 * they fall back to the collection that view wraps. A null or non-matching source gives null.
 */
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Windows.Controls;
using System.Windows.Data;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Class ItemsControlExtensions
    /// </summary>
    public static class ItemsControlExtensions
    {
        /// <summary>Gets the source list.</summary>
        /// <param name="targetControl">The target control.</param>
        /// <returns>IList.</returns>
        /// <exception cref="System.ArgumentNullException">targetControl</exception>
        public static IList GetSourceList(this ItemsControl targetControl)
        {
            if (targetControl == null)
            {
                throw new ArgumentNullException("targetControl");
            }

            // A source that is already a list is returned as it is.
            var sourceCollection = targetControl.ItemsSource as IList;
            if (sourceCollection != null)
            {
                return sourceCollection;
            }

            var listCollectionView = targetControl.ItemsSource as ListCollectionView;
            if (listCollectionView != null)
            {
                // Only a ListCollectionView is unwrapped. Any other view type, or a wrapped
                // collection that is not an IList, gives null.
                sourceCollection = listCollectionView.SourceCollection as IList;
            }

            return sourceCollection;
        }

        /// <summary>Gets the source observable collection.</summary>
        /// <typeparam name="T">The type of collection items</typeparam>
        /// <param name="targetControl">The target control.</param>
        /// <returns>An ObservableCollection&lt;T&gt; or null if the collection cannot be retrieved</returns>
        /// <exception cref="System.ArgumentNullException">targetControl</exception>
        public static ObservableCollection<T> GetSourceCollection<T>(this ItemsControl targetControl)
        {
            if (targetControl == null)
            {
                throw new ArgumentNullException("targetControl");
            }

            // The cast checks the item type exactly, so an ObservableCollection of another item
            // type, or a plain list, gives null here.
            var sourceCollection = targetControl.ItemsSource as ObservableCollection<T>;
            if (sourceCollection != null)
            {
                return sourceCollection;
            }

            var listCollectionView = targetControl.ItemsSource as ListCollectionView;
            if (listCollectionView != null)
            {
                sourceCollection = listCollectionView.SourceCollection as ObservableCollection<T>;
            }

            return sourceCollection;
        }
    }
}
