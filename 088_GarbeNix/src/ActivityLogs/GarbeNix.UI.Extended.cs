/*
 * Describes plugin assemblies as XML records, keeps a saved list of recently opened files, and
 * defines the ribbon item classes that UI extensions build buttons and drop-downs from. A catalog
 * item is either built from file facts or read back from an element shaped like the one its own
 * ToElement writes, so the reading and writing code must change together. The recent list listens
 * on the global event router for file-access events and rewrites its XML file after each addition
 * or removal. Ribbon classes build up in layers: a key and title, then order and enabled state,
 * then a large and small image pair that is disposed with the item. Image changes post a ribbon
 * status event on the same router. The define keeps the conditional SuppressMessage attributes
 * below in the compiled output.
 */
#define CODE_ANALYSIS

using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Helper;

namespace ActivityLogs
{
    /// <summary>
    /// Record of one plugin assembly: its file name, size, last modification time, license type
    /// name and the type names found in it, convertible to and from an AvailableDll element.
    /// </summary>
    internal class PluginCatalogItem
    {
        private string assemblyFileName;
        private string licenseTypeName;
        private System.Collections.Generic.List<string> typeNames;
        /// <summary>
        /// Only null is refused for the license type name, so an empty one is accepted. The file
        /// name must contain at least one non-blank character.
        /// </summary>
        public PluginCatalogItem(
        string assemblyFileName,
        long fileSize,
        System.DateTime lastModificationTime,
        string licenseTypeName)
        {
            if (licenseTypeName == null)
            {
                throw new System.ArgumentNullException("licenseTypeName");
            }

            if (string.IsNullOrWhiteSpace(assemblyFileName))
            {
                throw new System.ArgumentNullException("assemblyFileName");
            }

            // The list starts empty, so ToElement still writes a TypeNames node for an item with
            // no types.
            this.TypeNames = new System.Collections.Generic.List<string>();
            this.LicenseTypeName = licenseTypeName;
            this.FileSize = fileSize;
            this.LastModificationTime = lastModificationTime;
            this.AssemblyFileName = assemblyFileName;
        }
        /// <summary>
        /// These suppressions cover the attribute and node names quoted inside the exception
        /// messages below, which the spelling rule would otherwise flag. Localizable(false) marks
        /// those messages as not for translation.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.
        SuppressMessage(
        "Microsoft.Naming",
        "CA2204:Literals should be spelled correctly",
        MessageId = "lastModificationTime",
        Justification = "Spelling is correct")]

        [System.Diagnostics.CodeAnalysis.
        SuppressMessage(
        "Microsoft.Naming",
        "CA2204:Literals should be spelled correctly",
        MessageId = "fileSize",
        Justification = "Spelling is correct")]

        [System.Diagnostics.CodeAnalysis.
        SuppressMessage(
        "Microsoft.Naming",
        "CA2204:Literals should be spelled correctly",
        MessageId = "licenseTypeName",
        Justification = "Spelling is correct")]

        [System.ComponentModel.Localizable(false)]

        [System.Diagnostics.CodeAnalysis.
        SuppressMessage(
        "Microsoft.Naming",
        "CA2204:Literals should be spelled correctly",
        MessageId = "TypeNames",
        Justification = "Spelling is correct")]

        [System.Diagnostics.CodeAnalysis.
        SuppressMessage(
        "Microsoft.Naming",
        "CA2204:Literals should be spelled correctly",
        MessageId = "PluginCatalogItem",
        Justification = "Spelling is correct")]

        public PluginCatalogItem(System.Xml.Linq.XElement element)
        {
            if (element == null)
            {
                throw new System.ArgumentNullException("element");
            }

            // Every attribute is required. When a store or parse call reports false, construction
            // stops with an InvalidDataException naming that attribute, so no partly filled item
            // comes out. The order of the checks only decides which missing attribute is reported
            // first.
            if (!element.StoreChildAttribute(
            "fileName", x => this.AssemblyFileName = x))
            {
                throw new System.IO.InvalidDataException(
                "fileName attribute was not found while loading a PluginCatalogItem");
            }

            // The time and size go through parsers, so a value that is present but cannot be
            // parsed fails the same way as a missing one.
            if (!
            element.ParseChildAttribute(
            "lastModificationTime", XAttributeParsers.DateTime(x => this.LastModificationTime = x)))
            {
                throw new System.
                IO.InvalidDataException(
                "lastModificationTime attribute was not found or was not valid while loading a PluginCatalogItem");
            }

            if (!
            element.ParseChildAttribute(
            "fileSize", XAttributeParsers.Int64(x => this.FileSize = x)))
            {
                throw new System.
                IO.InvalidDataException(
                "fileSize attribute was not found or was not valid while loading a PluginCatalogItem");
            }

            if (!
            element.StoreChildAttribute(
            "licenseTypeName", x => this.LicenseTypeName = x))
            {
                throw new System.
                IO.InvalidDataException(
                "licenseTypeName attribute was not found or was not valid while loading a PluginCatalogItem");
            }

            // Only the first TypeNames child is read, and any later ones are ignored.
            var typeNames = element.Elements("TypeNames").FirstOrDefault();
            if (typeNames == null)
            {
                throw new System.
                IO.InvalidDataException(
                "TypeNames node was not found while loading a PluginCatalogItem");
            }

            // Type names are the decoded local names of the child elements, not their text. An
            // empty TypeNames node gives an empty list, while a missing node is rejected above.
            this.TypeNames =
            typeNames.Elements().Select(node => System.Xml.XmlConvert.DecodeName(node.Name.LocalName)).ToList();
        }

        public string AssemblyFileName
        {
            get
            {
                return this.assemblyFileName;
            }

            private set
            {
                this.assemblyFileName = value;
            }
        }

        public long FileSize
        {
            get;
            private set;
        }

        public System.DateTime LastModificationTime
        {
            get;
            private set;
        }

        public string LicenseTypeName
        {
            get
            {
                return this.licenseTypeName;
            }

            private set
            {
                this.licenseTypeName = value;
            }
        }

        /// <summary>
        /// Only the reference is private. Any holder can still change the list's contents through
        /// this getter, while the reading constructor replaces the list outright.
        /// </summary>
        public System.Collections.Generic.List<string> TypeNames
        {
            get
            {
                return this.typeNames;
            }

            private set
            {
                this.typeNames = value;
            }
        }

        /// <summary>
        /// Equality compares size, modification time, file name and license type name. The
        /// TypeNames list is not compared, so two items that describe the same file but list
        /// different types are equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            PluginCatalogItem file =
            obj as PluginCatalogItem;

            if (file == null)
            {
                return false;
            }

            return this.FileSize == file.FileSize &&
            this.LastModificationTime == file.LastModificationTime &&
            this.AssemblyFileName == file.AssemblyFileName &&
            this.LicenseTypeName == file.LicenseTypeName;
        }

        /// <summary>
        /// The hash combines a subset of the fields that Equals compares and leaves out the license
        /// type name, so equal items always produce equal hashes.
        /// </summary>
        public override int GetHashCode()
        {
            return this.AssemblyFileName.GetHashCode() ^
            this.LastModificationTime.GetHashCode() ^
            this.FileSize.GetHashCode();
        }

        /// <summary>
        /// Writes the same attribute names and TypeNames child that the XML constructor reads. The
        /// reader never checks the element name AvailableDll, so any element carrying these
        /// attributes will load.
        /// </summary>
        [System.ComponentModel.Localizable(false)]
        public System.Xml.Linq.XElement ToElement()
        {
            return new System.Xml.Linq.XElement (
            "AvailableDll",
                this.AssemblyFileName.ToXAttribute("fileName"),
                this.LastModificationTime.ToXAttribute("lastModificationTime"),
                this.FileSize.ToXAttribute("fileSize"),
                this.LicenseTypeName.ToXAttribute("licenseTypeName"),
                this.CreateTypeNamesElement());
        }

        private System.Xml.Linq.XElement CreateTypeNamesElement()
        {
            var output =
                new System.Xml.Linq.XElement("TypeNames");
                // Each type name becomes an element name, encoded so that a nested type's '+' or
                // a generic's '`' still forms a valid XML name. The reading constructor decodes
                // these local names back into the list.
                this.TypeNames.Each(x => output.Add(new System.Xml.Linq.XElement(System.Xml.XmlConvert.EncodeLocalName(x))));
            return output;
        }
    }
}
namespace GarbeNix.UI.Extensibility {

    /// <summary>
    /// Recent-file list stored as file elements with a name attribute. It is loaded at construction
    /// and saved whenever a file-access event adds an entry or Remove drops one.
    /// </summary>
    public class RecentFileList:
    GarbeNix.Common.Collections.Generic.RecentList<string>
    {
        /// <summary>
        /// Used by the parameterless constructor and appended to the storage path.
        /// </summary>
        private const string DefaultFileName =
        "RecentFiles.xml";

        private readonly string filePath;

        /// <summary>
        /// The handler delegate is kept in a field, so the list keeps a reference to the exact
        /// delegate it passed to the router.
        /// </summary>
        private readonly
        System.Action<
        GarbeNix.UI.Events.Global.FileAccessed>
        fileAccessedHandler;

        public RecentFileList()
            : this(DefaultFileName)
        {
        }

        [
            System.Diagnostics.CodeAnalysis.
            SuppressMessage(
            "Microsoft.Design",
            "CA1031:DoNotCatchGeneralExceptionTypes",
            Justification = "The point here is to catch all errors.")
            ]
        public RecentFileList(string fileName)
            : base(CreateElement, ReadName)
        {
            // No separator is inserted, so the file lands inside the storage directory only when
            // that path already ends with one.
            this.filePath =
            GarbeNix.Common.Helper.CoreStorageProvider.Path + fileName;

            // Events without a name are ignored. A named file is added and the list is saved at
            // once. An IOException while saving is swallowed, which leaves the entry in memory
            // without it being written; other exception types are not caught here.
            this.fileAccessedHandler = (GarbeNix.UI.Events.Global.FileAccessed file) =>
            {
                if (file.Name != null)
                {
                    this.AddToList(file.Name);

                    try
                    {
                        this.SaveContentTo(this.filePath);
                    }
                    catch (System.IO.IOException)
                    {
                    }
                }
            };

            GarbeNix.UI.Events.GlobalEventRouter.SubscribeTo(
            this.fileAccessedHandler);

            // The directory is created before the existence check, so the directory is in place
            // before the handler's later saves, which do not create it themselves.
            this.filePath.EnsureDirectoryExistsForFile();
            if (System.IO.File.Exists(this.filePath))
            {
                // Any failure while loading, not only I/O, empties the list instead of failing
                // construction. The damaged file stays on disk until the next save overwrites it.
                try
                {
                    this.LoadContentFrom(
                    this.filePath);
                }
                catch
                {
                    this.Clear();
                }
            }
        }

        /// <summary>
        /// The entry is removed in memory first, then the directory is recreated if needed and the
        /// file rewritten. An IOException leaves the removal in memory only.
        /// </summary>
        public void Remove(string listEntry)
        {
            base.Remove(listEntry);
            try
            {
                this.filePath.EnsureDirectoryExistsForFile();
                this.SaveContentTo(this.filePath);
            }
            catch (System.IO.IOException)
            {
            }
        }

        /// <summary>
        /// Reads an entry back from a file element. An element without a name attribute yields null
        /// rather than throwing.
        /// </summary>
        private static string ReadName(System.Xml.Linq.XElement element)
        {
            var output = element.Attribute("name");
            if (output == null)
            {
                return null;
            }
            return output.Value;
        }

        /// <summary>
        /// Inverse of ReadName: each entry becomes a file element with the entry held in its name
        /// attribute.
        /// </summary>
        private static System.Xml.Linq.XElement CreateElement(string entry)
        {
            return new System.Xml.Linq.XElement("file", entry.ToXAttribute("name"));
        }
    }

    /// <summary>
    /// Ribbon button that carries the user action to run when pressed, on top of the image item's
    /// key, title, order and images.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.
    SuppressMessage(
    "Microsoft.Design",
    "CA1063:ImplementIDisposableCorrectly",
    Justification = "The base class implements IDisposable, IDisposable is not explicity declared on this class.")
    ]
    public class RibbonButton: RibbonImageItem,
    GarbeNix.UI.Extensibility.Interfaces.IRibbonButton
    {
        private GarbeNix.UI.Extensibility.Interfaces.
        IUserAction pressedAction;

        /// <summary>
        /// With only a large image, the base class derives the small one by scaling it to 16 by 16.
        /// </summary>
        public RibbonButton(
        [System.ComponentModel.Localizable(false)]
        string key,
        string title,
        int order,
        System.Drawing.Image largeImage,
        GarbeNix.UI.Extensibility.Interfaces.IUserAction pressedAction)
            : base(key, title, order, largeImage)
        {
            this.PressedAction = pressedAction;
        }

        public RibbonButton(
        string key,
        string title,
        int order,
        System.Drawing.Image largeImage,
        System.Drawing.Image smallImage,
        GarbeNix.UI.Extensibility.Interfaces.IUserAction pressedAction)
            : base(key, title, order, largeImage, smallImage)
        {
            this.PressedAction = pressedAction;
        }

        public GarbeNix.UI.Extensibility.Interfaces.IUserAction PressedAction
        {
            get
            {
                return this.pressedAction;
            }

            private set
            {
                this.pressedAction = value;
            }
        }
    }

    /// <summary>
    /// Adds a display order and an enabled flag to a keyed item. Order is fixed at construction,
    /// while Enabled stays writable and starts as true.
    /// </summary>
    public abstract class RibbonControlItem : RibbonItem,
    GarbeNix.UI.Extensibility.Interfaces.IRibbonControlItem
    {
        protected RibbonControlItem(string key, string title, int order)
            : base(key, title)
        {
            this.Order = order;
            this.Enabled = true;
        }

        public bool Enabled
        {
            get;
            set;
        }

        public int Order
        {
            get;
            private set;
        }
    }

    /// <summary>
    /// Drop-down button without a title, since the base receives an empty string. Its tool tip
    /// text, selected key and state-change callback describe it instead.
    /// </summary>
    public class RibbonDropDownButton : RibbonControlItem,
    GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownButton
    {
        private GarbeNix.UI.Extensibility.Interfaces.
        IRibbonItemCollection<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownItem>
        items;

        private string selectedItemKey;

        private System.Action<GarbeNix.UI.Extensibility.Interfaces.
        IRibbonDropDownItem>
        stateChangeAction;

        private string toolTipText;

        public RibbonDropDownButton(
            string key,
            int order,
            string toolTipText,
            string selectedItemKey,
            System.Collections.Generic.IEnumerable<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownItem>
                items,
            System.Action<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownItem> stateChangeAction)
            : base(key, string.Empty, order)
        {
            // The given sequence is wrapped in a new item collection. The selected key is stored
            // as given and is never checked against the keys in that collection.
            this.Items = new RibbonItemCollection<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownItem>(items);
            this.StateChangeAction = stateChangeAction;
            this.ToolTipText = toolTipText;
            this.SelectedItemKey = selectedItemKey;
        }

        public GarbeNix.UI.Extensibility.Interfaces.
        IRibbonItemCollection<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownItem>
        Items
        {
            get
            {
                return this.items;
            }

            private set
            {
                this.items = value;
            }
        }

        /// <summary>
        /// Writable so the selection can change after construction. Setting it runs no callback and
        /// raises no event.
        /// </summary>
        public string SelectedItemKey
        {
            get
            {
                return this.selectedItemKey;
            }

            set
            {
                this.selectedItemKey = value;
            }
        }

        public System.Action<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownItem> StateChangeAction
        {
            get
            {
                return this.stateChangeAction;
            }

            private set
            {
                this.stateChangeAction = value;
            }
        }

        public string ToolTipText
        {
            get
            {
                return this.toolTipText;
            }

            private set
            {
                this.toolTipText = value;
            }
        }
    }

    /// <summary>
    /// Drop-down whose entries come from calling the retriever function rather than from a fixed
    /// list. The constructors only store the function and never call it.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.
    SuppressMessage(
    "Microsoft.Design",
    "CA1063:ImplementIDisposableCorrectly",
    Justification = "The base class implements IDisposable, IDisposable is not explicity declared on this class.")
    ]
    public class RibbonDropDownCommandButton : RibbonImageItem,
    GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandButton
    {
        private System.Func<GarbeNix.UI.Extensibility.Interfaces.
        IRibbonItemCollection<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem>>
        retrieveItems;

        private string toolTipText;

        /// <summary>
        /// Derives the small image by scaling the large one to 16 by 16, or uses null when no large
        /// image is given, then delegates to the full constructor.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.
        SuppressMessage(
        "Microsoft.Design",
        "CA1006:DoNotNestGenericTypesInMemberSignatures",
        Justification = "As it should be.")
        ]
        public RibbonDropDownCommandButton(
            [System.ComponentModel.Localizable(false)]
            string key,
            string title,
            int order,
            System.Func<GarbeNix.UI.Extensibility.Interfaces.
                IRibbonItemCollection<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem>>
                itemRetriever,
            string toolTipText,
            System.Drawing.Image largeImage)
            : this(
                key,
                title,
                order,
                itemRetriever,
                toolTipText,
                largeImage,
                largeImage != null ? largeImage.ScaleTo(new System.Drawing.Size(16, 16)) : null)
        {
        }

        [System.Diagnostics.CodeAnalysis.
        SuppressMessage(
        "Microsoft.Design",
        "CA1006:DoNotNestGenericTypesInMemberSignatures",
        Justification = "As it should be.")
        ]
        public RibbonDropDownCommandButton(
            string key,
            string title,
            int order,
            System.Func<GarbeNix.UI.Extensibility.Interfaces.
                IRibbonItemCollection<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem>>
                itemRetriever,
            string toolTipText,
            System.Drawing.Image largeImage,
            System.Drawing.Image smallImage)
            : base(key, title, order, largeImage, smallImage)
        {
            this.ToolTipText = toolTipText;
            this.RetrieveItems = itemRetriever;
        }

        public System.Func<GarbeNix.UI.Extensibility.Interfaces.
        IRibbonItemCollection<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem>>
        RetrieveItems
        {
            get
            {
                return this.retrieveItems;
            }

            private set
            {
                this.retrieveItems = value;
            }
        }

        public string ToolTipText
        {
            get
            {
                return this.toolTipText;
            }

            private set
            {
                this.toolTipText = value;
            }
        }
    }

    /// <summary>
    /// Command entry that runs its Execute action and can also hold nested command items. Every
    /// collection member forwards to a private list, so it behaves like a writable list that allows
    /// duplicates and null entries.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.
    SuppressMessage(
    "Microsoft.Design",
    "CA1063:ImplementIDisposableCorrectly",
    Justification = "The base class implements IDisposable, IDisposable is not explicity declared on this class.")
    ]
    public class RibbonDropDownCommandItem : RibbonImageItem,
    GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem,
    System.Collections.Generic.ICollection<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem>
    {
        private System.Action execute;

        public RibbonDropDownCommandItem(
            [System.ComponentModel.Localizable(false)]
            string key,
            string title,
            int order,
            System.Action execute,
            System.Drawing.Image largeImage)
            : this(key, title, order, execute, largeImage,
                    largeImage != null ? largeImage.ScaleTo(new System.Drawing.Size(16, 16)) : null)
        {
        }

        /// <summary>
        /// Field initializers run before any base constructor. This list therefore exists whichever
        /// constructor is used, including the one that chains through this(...).
        /// </summary>
        private readonly System.Collections.Generic.
        List<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem>
        childItems =
        new System.Collections.Generic.List<GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem>();

        public RibbonDropDownCommandItem(
        string key,
        string title,
        int order,
        System.Action execute,
        System.Drawing.Image largeImage,
        System.Drawing.Image smallImage)
            : base(key, title, order, largeImage, smallImage)
        {
            this.Execute = execute;
        }

        public int Count
        {
            get
            {
                return this.childItems.Count;
            }
        }

        public System.Action Execute
        {
            get
            {
                return this.execute;
            }

            private set
            {
                this.execute = value;
            }
        }

        /// <summary>
        /// The collection is always writable: Add, Remove and Clear change the child list directly.
        /// </summary>
        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        public void Add(GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem item)
        {
            this.childItems.Add(item);
        }

        public void Clear()
        {
            this.childItems.Clear();
        }

        public bool Contains(GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem item)
        {
            return this.childItems.Contains(item);
        }

        public void CopyTo(GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem[] array, int arrayIndex)
        {
            this.childItems.CopyTo(array, arrayIndex);
        }

        public System.Collections.Generic.IEnumerator<GarbeNix.UI.Extensibility.Interfaces.
            IRibbonDropDownCommandItem> GetEnumerator()
        {
            return this.childItems.GetEnumerator();
        }

        /// <summary>
        /// Non-generic enumeration reuses the generic enumerator over the child list.
        /// </summary>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        public bool Remove(GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownCommandItem item)
        {
            return this.childItems.Remove(item);
        }
    }

    /// <summary>
    /// Image item for use inside a drop-down button, adding no state of its own.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.
    SuppressMessage(
    "Microsoft.Design",
    "CA1063:ImplementIDisposableCorrectly",
    Justification = "The base class implements IDisposable, IDisposable is not explicity declared on this class.")
    ]
    public class RibbonDropDownItem : RibbonImageItem,
    GarbeNix.UI.Extensibility.Interfaces.IRibbonDropDownItem
    {
        public RibbonDropDownItem(string key, string title, int order, System.Drawing.Image largeImage)
            : base(key, title, order, largeImage)
        {
        }

        public RibbonDropDownItem(
        string key,
        string title,
        int order,
        System.Drawing.Image largeImage,
        System.Drawing.Image smallImage)
            : base(key, title, order, largeImage, smallImage)
        {
        }
    }

    /// <summary>
    /// Base class for items that show images. It holds a large and a small image and disposes both,
    /// either through Dispose or from its finalizer.
    /// </summary>
    public abstract class RibbonImageItem : RibbonControlItem,
    GarbeNix.UI.Extensibility.Interfaces.IRibbonImageItem, System.IDisposable
    {
        private System.Drawing.Image largeImage;
        private System.Drawing.Image smallImage;

        /// <summary>
        /// When only a large image is given, the small one is a 16 by 16 scaled copy. A null large
        /// image gives a null small image.
        /// </summary>
        protected RibbonImageItem(string key, string title, int order, System.Drawing.Image largeImage)
            : this(key, title, order, largeImage, largeImage != null ? largeImage.ScaleTo(new System.Drawing.Size(16, 16)) : null)
        {
        }

        protected RibbonImageItem(
        string key, string title, int order, System.Drawing.Image largeImage, System.Drawing.Image smallImage)
            : base(key, title, order)
        {
            this.LargeImage = largeImage;
            this.SmallImage = smallImage;
        }

        /// <summary>
        /// The finalizer passes false, yet Dispose(bool) frees the images either way.
        /// </summary>
        ~RibbonImageItem()
        {
            this.Dispose(false);
        }

        public System.Drawing.Image LargeImage
        {
            get
            {
                return this.largeImage;
            }

            private set
            {
                this.largeImage = value;
            }
        }

        public System.Drawing.Image SmallImage
        {
            get
            {
                return this.smallImage;
            }

            private set
            {
                this.smallImage = value;
            }
        }

        /// <summary>
        /// Uses the same 16 by 16 derivation as the single-image constructor.
        /// </summary>
        public void ChangeImages(System.Drawing.Image largeImage)
        {
            this.ChangeImages(largeImage, largeImage != null ? largeImage.ScaleTo(new System.Drawing.Size(16, 16)) : null);
        }

        /// <summary>
        /// Both images are swapped, then a RibbonStatusUpdated event is posted on the global
        /// router. The event carries no reference to this item, so listeners cannot tell which item
        /// changed.
        /// </summary>
        public void ChangeImages(System.Drawing.Image largeImage, System.Drawing.Image smallImage)
        {
            this.LargeImage = largeImage;
            this.SmallImage = smallImage;

            GarbeNix.UI.Events.GlobalEventRouter.
            PostEvent(new GarbeNix.UI.Events.Global.RibbonStatusUpdated());
        }

        /// <summary>
        /// Suppressing finalization after an explicit dispose keeps the finalizer from repeating
        /// the same cleanup.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Each image is disposed once and then set to null, so repeated calls do nothing. The
        /// disposed images are the ones passed in by the caller, so they must not be used after the
        /// item is disposed.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (this.SmallImage != null)
            {
                this.SmallImage.Dispose();
                this.SmallImage = null;
            }

            if (this.LargeImage != null)
            {
                this.LargeImage.Dispose();
                this.LargeImage = null;
            }
        }
    }

    /// <summary>
    /// Root of the ribbon hierarchy: a key and title set once at construction and never validated.
    /// Later layers add order, enabled state and images.
    /// </summary>
    public abstract class RibbonItem : GarbeNix.UI.Extensibility.Interfaces.IRibbonItem
    {
        private string key;
        private string title;

        protected RibbonItem(string key, string title)
        {
            this.Key = key;
            this.Title = title;
        }

        public string Key
        {
            get
            {
                return this.key;
            }

            private set
            {
                this.key = value;
            }
        }

        public string Title
        {
            get
            {
                return this.title;
            }

            private set
            {
                this.title = value;
            }
        }
    }

}
