using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    /// A collection of test assets.
    /// </summary>
    public class TestAssetCollection : ITestAssetCollection
    {
        #region Private Fields

        internal const string ElementName = "TestAssetCollection";
        internal const string AssetsElementName = "TestAssets";
        private readonly ITestAssetContainer _owningContainer;
        private readonly Dictionary<Guid, ITestAsset> _assets = new Dictionary<Guid, ITestAsset>();
        private string _assetPath;

        #endregion


        #region Constructor

        /// <summary>
        /// Creates a new <see cref="TestAssetCollection"/> instance.
        /// </summary>
        /// <param name="owningContainer"></param>
        public TestAssetCollection(ITestAssetContainer owningContainer)
        {
            _owningContainer = owningContainer;
        }

        #endregion


        public void MigrateTo(string newAssetPath, Dictionary<Guid, Guid> uniqueIdMappings)
        {
            if (uniqueIdMappings == null)
            {
                throw new ArgumentNullException("uniqueIdMappings");
            }
            if (string.IsNullOrEmpty(newAssetPath))
            {
                throw new ArgumentNullException("newAssetPath");
            }

            // The folder must exist before File.Copy below, which does not create folders.
            if (!Directory.Exists(newAssetPath))
            {
                Directory.CreateDirectory(newAssetPath);
            }

            // The list is a snapshot taken before the loop, because each pass removes and re-adds
            // dictionary entries, which would break a live enumeration of the values.
            foreach (var asset in this.ToList())
            {
                // The old file name is taken before the id changes, and it is based on the current
                // AssetPath, not the new path.
                var oldPath = GetAssetFileName(asset, AssetPath);
                var uniqueId = asset.UniqueId;
                asset.ChangeUniqueId(uniqueIdMappings);
                // The entry is removed under the id read before ChangeUniqueId and stored again
                // under the new one, so the dictionary keys keep matching each asset's UniqueId.
                _assets.Remove(uniqueId);
                _assets[asset.UniqueId] = asset;

                // Assets with no content file are still re-keyed; only the copy is skipped. Files
                // are copied rather than moved, so the old folder keeps its files, and an existing
                // target file is overwritten.
                if (File.Exists(oldPath))
                {
                    var newPath = GetAssetFileName(asset, newAssetPath);
                    File.Copy(oldPath, newPath, true);
                    
                }
                
            }
        }

        #region Public Methods

        /// <summary>
        /// This is fired whenever the collection changes.
        /// </summary>
        public event EventHandler<EventArgs> CollectionChanged;

        /// <summary>
        /// Gets the elements that are eligible to be associated with the
        /// assets in this collection
        /// </summary>
        /// <returns></returns>
        public IEnumerable<ITestElement> GetEligibleElements()
        {
            return OwningContainer.GetAllElements();
        }

        #endregion


        #region IEnumerable Implementation

        /// <summary>
        /// Gets an <see cref="IEnumerator{T}"/> over all managed test assets.
        /// </summary>
        /// <returns></returns>
        public IEnumerator<ITestAsset> GetEnumerator()
        {
            return _assets.Values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
		
        #endregion


        #region ITestAssetCollection Implementation

        /// <summary>
        /// Adds the specified assets to this collection and sets their owner to
        /// this collection.
        /// </summary>
        /// <param name="assets"></param>
        public void Add(params ITestAsset[] assets)
        {
            if (assets == null)
            {
                throw new ArgumentNullException("assets");
            }

            // Each asset is keyed by its UniqueId, so an asset whose id is already present
            // replaces the earlier entry instead of adding a duplicate.
            assets.Each(
                x =>
                {
                    _assets[x.UniqueId] = x;
                    x.OwningCollection = this;
                    // The name is made unique against a set that already holds this asset, and
                    // against the assets added before it in the same call.
                    x.AssignUniqueName(_assets.Values);
                });
            // This raises the event once per call, however many assets were passed, including when
            // the array is empty.
            CollectionChanged.Raise(this);
        }

        /// <summary>
        /// Gets a <see cref="ITestAsset"/> by its unique id. Returns null,
        /// if the asset is not found.
        /// </summary>
        /// <param name="uniqueId"></param>
        /// <returns></returns>
        public ITestAsset Get(Guid uniqueId)
        {
            ITestAsset asset;
            return _assets.TryGetValue(uniqueId, out asset) ? asset : null;
        }
		
        /// <summary>
        /// Gets the object that is going to own this collection.
        /// </summary>
        public ITestAssetContainer OwningContainer
        {
            get
            {
                return _owningContainer;
            }
        }

        /// <summary>
        /// Gets or sets the path where the assets of this collection may
        /// or should get stored.
        /// </summary>
        public string AssetPath
        {
            get
            {
                return _assetPath;
            }
            set
            {
                _assetPath = value;
            }
        }
		
        /// <summary>
        /// Gets the file name that the specified <see cref="ITestAsset"/> would
        /// get written to by the <see cref="ITestAssetCollection"/>. The file name
        /// is placed in the directory given by <see cref="AssetPath"/>.
        /// </summary>
        /// <param name="asset"></param>
        /// <returns></returns>
        public string GetAssetFileName(ITestAsset asset)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            return GetAssetFileName(asset, AssetPath);
        }


        public string GetAssetFileName(ITestAsset asset, string assetPath)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            // With no AssetPath, the name is rooted at the current drive, e.g. a ResourceName of
            // "Data" becomes "\Data.assetContent".
            var path = string.IsNullOrEmpty(assetPath) ? @"\" : assetPath;
            // A trailing backslash is added only when missing, so "C:\a" and "C:\a\" both give
            // "C:\a\Data.assetContent".
            if (path.EndsWith(@"\", StringComparison.Ordinal) == false)
            {
                path = path + @"\";
            }
            return path + asset.ResourceName + ".assetContent";
            
        }
		
        /// <summary>
        /// Gets if a valid asset target path has been assigned so that
        /// assets could get loaded from.
        /// </summary>
        public bool CanLoadAssets
        {
            get
            {
                return string.IsNullOrWhiteSpace(AssetPath) == false;
            }
        }
		
        /// <summary>
        /// Reads the content for the specified <see cref="ITestAsset"/> instance
        /// from storage.
        /// </summary>
        /// <param name="asset"></param>
        public void ReadContentFor(ITestAsset asset)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            var assetFileName = GetAssetFileName(asset);
            // A missing content file is not an error; the asset keeps whatever content it already
            // held.
            if (File.Exists(assetFileName))
            {
                using (var fs = new FileStream(assetFileName, FileMode.Open, FileAccess.Read, FileShare.Read))
                {
                    asset.ReadContent(fs);
                }
            }
        }
		
        /// <summary>
        /// Writes the content for the specified <see cref="ITestAsset"/> instance
        /// to storage.
        /// </summary>
        /// <param name="asset"></param>
        public void WriteContentFor(ITestAsset asset)
        {
            if (asset == null)
            {
                throw new ArgumentNullException("asset");
            }

            var assetFile = GetAssetFileName(asset);
            // FileMode.Create truncates an existing file, so the parent folder is the only thing
            // that has to be prepared first.
            GarbeNix.Common.Helper.FileHelper.EnsureDirectoryExistsForFile(assetFile);

            using (var fs = new FileStream(assetFile, FileMode.Create, FileAccess.Write, FileShare.None))
            {
                asset.WriteContent(fs);
            }
        }
		
        /// <summary>
        /// Writes this <see cref="TestAssetCollection"/> object to an <see cref="XElement"/>.
        /// </summary>
        /// <returns></returns>
        public XElement ToXElement()
        {
            var assets = _assets.Values.ToList();

            return new XElement(
                ElementName,
                assets.ToXElement(AssetsElementName));
        }
		
        /// <summary>
        /// Reads the properties of this <see cref="TestAssetCollection"/> object
        /// from the specified <see cref="XElement"/>.
        /// </summary>
        /// <param name="element"></param>
        public void FromXElement(XElement element)
        {
            var assets = new List<ITestAsset>();
            element.DeserializeChildElements(AssetsElementName, assets,
                                             x => InstantiableComponentFactory.CreateAssetFor(x));

            // Unlike Add, loading neither renames assets nor raises CollectionChanged, and assets
            // already in the collection stay unless one shares an id with an asset read here.
            assets.Each(
                x =>
                {
                    _assets[x.UniqueId] = x;
                    x.OwningCollection = this;
                });
        }
		
        /// <summary>
        /// Adds the specified asset to this collection and sets its owner to
        /// this collection.
        /// </summary>
        /// <param name="item"></param>
        public void Add(ITestAsset item)
        {
            // The params overload already raises CollectionChanged, so this overload raises it
            // twice for one item.
            Add(new[] { item });
            CollectionChanged.Raise(this);
        }

        /// <summary>
        /// Clears the collection. All test assets are removed from this 
        /// collection.
        /// </summary>
        public void Clear()
        {
            // Owners are cleared before the dictionary is emptied, because after Clear no asset
            // can be reached to reset it.
            _assets.Values.Each(x => x.OwningCollection = null);
            _assets.Clear();
            CollectionChanged.Raise(this);
        }

        /// <summary>
        /// Gets if a given <see cref="ITestAsset"/> is in this collection.
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        public bool Contains(ITestAsset item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }
            return _assets.ContainsKey(item.UniqueId);
        }
		
        /// <summary>
        /// Copies all elements in this collection to the specified array starting
        /// at the specified index in the target array.
        /// </summary>
        /// <param name="array"></param>
        /// <param name="arrayIndex"></param>
        public void CopyTo(ITestAsset[] array, int arrayIndex)
        {
            // A copied list is used because the dictionary's value collection fixes no order, and
            // the copy gives one snapshot to write into the array.
            _assets.Values.ToList().CopyTo(array, arrayIndex);
        }
		
        /// <summary>
        /// Removes a given <see cref="ITestAsset"/> from this collection.
        /// NOTE: This will not be removed from the physical storage.
        /// </summary>
        /// <param name="item"></param>
        /// <returns></returns>
        public bool Remove(ITestAsset item)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            // Lookup is by UniqueId only, so a different instance with the same id removes the
            // stored asset, while OwningCollection is cleared on the passed item.
            var removed = _assets.Remove(item.UniqueId);
            if (removed)
            {
                item.OwningCollection = null;
                CollectionChanged.Raise(this);
            }

            return removed;
        }
		
        /// <summary>
        /// Gets the number of items in this collection.
        /// </summary>
        public int Count
        {
            get
            {
                return _assets.Count;
            }
        }
		
        /// <summary>
        /// Gets if this is a read-only collection or if write operations are supported.
        /// </summary>
        public bool IsReadOnly
        {
            get { return false; }
        }

        #endregion
    }
}
