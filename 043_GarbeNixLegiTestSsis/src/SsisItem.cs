namespace GarbeNix.LegiTest.Ssis
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.IO.Compression;
    using System.Linq;
    using System.Text;
    using Common.Helper;
    using CarbonFramework;

    /// <summary>
    /// Represents an SsisItem
    /// </summary>
    public class SsisItem
    {
        /// <summary>
        /// Maps object type names to item types
        /// </summary>
        private static readonly Dictionary<string, SsisItemType> ItemTypes = new Dictionary<string, SsisItemType>(StringComparer.OrdinalIgnoreCase)
        {
            { "Microsoft.SqlServer.Dts.Runtime.ConnectionManager", SsisItemType.ConnectionManager },
            { "Microsoft.SqlServer.Dts.Runtime.Connections", SsisItemType.Folder },
            { "Microsoft.SqlServer.Dts.Runtime.DtsEventHandler", SsisItemType.EventHandler },
            { "Microsoft.SqlServer.Dts.Runtime.DtsEventHandlers", SsisItemType.Folder },
            { "Microsoft.SqlServer.Dts.Runtime.Executables", SsisItemType.Folder },
            { "Microsoft.SqlServer.Dts.Runtime.Package", SsisItemType.Package },
            { "Microsoft.SqlServer.Dts.Runtime.Sequence", SsisItemType.Task },
            { "Microsoft.SqlServer.Dts.Runtime.Variable", SsisItemType.Variable },
            { "Microsoft.SqlServer.Dts.Runtime.Variables", SsisItemType.Folder },
        };

        /// <summary>
        /// A private field
        /// </summary>
        private string path;

        /// <summary>
        /// A private field
        /// </summary>
        private string name;

        /// <summary>
        /// A private field
        /// </summary>
        private readonly string typeName;

        /// <summary>
        /// A private field
        /// </summary>
        private string value;

        /// <summary>
        /// A private field
        /// </summary>
        private SsisItem parent;

        /// <summary>
        /// A private field
        /// </summary>
        private IList<SsisItem> children;

        /// <summary>
        /// A private field
        /// </summary>
        private IList<SsisItem> properties;

        /// <summary>
        /// Initializes a new instance of the <see cref="SsisItem"/> class.
        /// </summary>
        /// <param name="name">
        /// The name.
        /// </param>
        /// <param name="path">
        /// The path.
        /// </param>
        /// <param name="typeName">
        /// The type name.
        /// </param>
        /// <param name="itemType">
        /// The item type.
        /// </param>
        private SsisItem(string name, string path, string typeName, SsisItemType itemType)
        {
            // Used only by deserialization. Parent, children, properties and value are filled in
            // afterwards by Read and ReadList.
            this.Name = name;
            this.Path = path;
            this.typeName = typeName;
            this.ItemType = itemType;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SsisItem" /> class.
        /// </summary>
        /// <param name="source">
        /// The source.
        /// </param>
        public SsisItem(ICarbonObject source)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }

            // The RefId becomes the item's path. A package without one gets "\Package". Any other
            // object keeps a null path, so its properties get an empty path from GetPropertyPath.
            if (source.Properties.HasProperty("RefId"))
            {
                this.Path = source.Properties.GetString("RefId");
            }
            else if (source.ObjectType == "Microsoft.SqlServer.Dts.Runtime.Package")
            {
                // just for completeness we add the package \ as RefId for package
                this.Path = "\\Package";
            }

            this.Name = source.ObjectName;
            this.typeName = source.ObjectType;

            SsisItemType value;
            // Object types not in ItemTypes are treated as tasks.
            this.ItemType = ItemTypes.TryGetValue(this.TypeName, out value) ? value : SsisItemType.Task;

            // Children are built recursively and sorted by object name, so the tree order does not
            // depend on the source order.
            List<SsisItem> childObjects = source
                .OrderBy(x => x.ObjectName)
                .Select(x => new SsisItem(x))
                .ToList();

            // Children stays null rather than empty when there are none. ReadList restores the
            // same null for a count of zero.
            if (childObjects.Any())
            {
                this.Children = childObjects;
                this.Children.Each(x => x.Parent = this);
            }

            // This tests the lookup result, not ItemType, so only a listed variable type takes
            // this branch.
            if (value == SsisItemType.Variable)
            {
                // Variables are special snowflakes, only they and connection managers appear to use root level (non-qualified) properties.
                var variableProperties = source.Properties.Where(x => x.PropertyKey != "Value").Select(x => new SsisItem(x, this)).ToList();
                // If DataType is missing, the value is typed as Object.
                int variableType;
                if (!source.Properties.TryGetInt32("DataType", out variableType))
                {
                    variableType = (int)TypeCode.Object;
                }

                // A DataType that is not a valid TypeCode falls back to typeof(object) instead of
                // failing the whole tree build.
                Type underlyingType;
                try
                {
                    underlyingType = ((TypeCode)variableType).ToTypeInstance(false);
                }
                catch (ArgumentOutOfRangeException)
                {
                    underlyingType = typeof(object);
                }

                // The raw Value property was excluded above and is re-added here with the type
                // taken from DataType. A missing value becomes an empty string.
                variableProperties.Add(
                    new SsisItem(
                        new CarbonProperty(
                            "Value",
                            underlyingType,
                            source.Properties.FirstOrDefault(x => x.PropertyKey == "Value")?.Value ?? string.Empty),
                        this));

                // Sort variable properties by name for display - we don't need performance on the client side.
                this.Properties = variableProperties.OrderBy(x1 => x1.Name).ToList();
                return;
            }

            // Properties of non-variable objects are sorted by key, matching how variable
            // properties are sorted.
            this.Properties = source.Properties
                .OrderBy(x => x.PropertyKey)
                .Select(x => new SsisItem(x, this)).ToList();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SsisItem"/> class.
        /// </summary>
        /// <param name="source">
        /// The source.
        /// </param>
        /// <param name="parent">
        /// The parent.
        /// </param>
        private SsisItem(ICarbonProperty source, SsisItem parent)
        {
            this.Name = source.PropertyKey;
            this.typeName = source.TypeName;
            this.Value = source.Value;

            this.ItemType = SsisItemType.Property;
            this.Parent = parent;
            // The parent's Path must already be set here. Both the path and the properties are
            // assigned in the parent's constructor before any properties are built.
            this.Path = GetPropertyPath(parent, this.Name);
        }

        /// <summary>
        /// Gets the path.
        /// </summary>
        public string Path
        {
            get
            {
                return this.path;
            }

            private set
            {
                this.path = value;
            }
        }

        /// <summary>
        /// Gets the name.
        /// </summary>
        public string Name
        {
            get
            {
                return this.name;
            }

            set
            {
                this.name = value;
            }
        }

        /// <summary>
        /// Gets the type name.
        /// </summary>
        public string TypeName
        {
            get
            {
                return this.typeName;
            }
        }

        public string DisplayTypeName
        {
            get
            {
                // Names no longer than "System." are returned unchanged. This also covers null.
                if (this.TypeName == null || this.TypeName.Length <= "System.".Length)
                {
                    return this.TypeName;
                }

                // For example, "System.String" becomes "String", while "Foo.Bar" is left as is.
                return this.TypeName.StartsWith("System.", StringComparison.OrdinalIgnoreCase) ? this.TypeName.Substring("System.".Length) : this.TypeName;
            }
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        public string Value
        {
            get
            {
                return this.value;
            }

            set
            {
                this.value = value;
            }
        }

        /// <summary>
        /// Gets the value extension.
        /// </summary>
        public string ValueExtension
        {
            get
            {
                // A null value shows as ": <null>", so it can be told apart from an empty string,
                // which shows as ": ''" for strings.
                return this.Value == null ? ": <null>" : ": " + this.GetValue();
            }
        }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <returns>A value</returns>
        private string GetValue()
        {
            // Only System.String values are quoted. For example, abc shows as 'abc', while the
            // number 5 stays 5.
            if (string.Equals(this.TypeName, typeof(string).FullName, StringComparison.OrdinalIgnoreCase))
            {
                return "'" + this.Value + "'";
            }

            return this.Value;
        }

        /// <summary>
        /// Gets the type of the item.
        /// </summary>
        /// <value>The type of the item.</value>
        public SsisItemType ItemType { get; }

        /// <summary>
        /// Gets the parent.
        /// </summary>
        public SsisItem Parent
        {
            get
            {
                return this.parent;
            }

            private set
            {
                this.parent = value;
            }
        }

        /// <summary>
        /// Gets the children.
        /// </summary>
        public IList<SsisItem> Children
        {
            get
            {
                return this.children;
            }

            private set
            {
                this.children = value;
            }
        }

        /// <summary>
        /// Gets the properties.
        /// </summary>
        public IList<SsisItem> Properties
        {
            get
            {
                return this.properties;
            }

            private set
            {
                this.properties = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [should be expanded].
        /// </summary>
        /// <value><c>true</c> if [should be expanded]; otherwise, <c>false</c>.</value>
        public bool ShouldBeExpanded { get; set; }

        /// <summary>
        /// Writes this instance to an array as a GZip stream.
        /// </summary>
        /// <returns>A GZip stream</returns>
        public byte[] ToArray()
        {
            using (var memoryStream = new MemoryStream())
            {
                // The GZip stream is opened with leaveOpen so that disposing it writes the gzip
                // footer without closing memoryStream. The ToArray call must come after this
                // block, or the data would be truncated.
                using (var gZipStream = new GZipStream(memoryStream, CompressionMode.Compress, true))
                using (var writer = new BinaryWriter(gZipStream, Encoding.UTF8))
                {
                    this.Write(writer);
                }

                return memoryStream.ToArray();
            }
        }

        /// <summary>
        /// Creates an item from the array.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <returns>An SsisItem</returns>
        /// <exception cref="ArgumentNullException">Array</exception>
        public static SsisItem FromArray(byte[] array)
        {
            if (array == null)
            {
                throw new ArgumentNullException("array");
            }

            // The compression settings and the UTF8 encoding must match ToArray, or Read will
            // misparse the stream.
            using (var memoryStream = new MemoryStream(array))
            using (var gZipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true))
            using (var reader = new BinaryReader(gZipStream, Encoding.UTF8))
            {
                return Read(reader);
            }
        }

        /// <summary>
        /// Writes the specified item.
        /// </summary>
        /// <param name="writer">The writer.</param>
        private void Write(BinaryWriter writer)
        {
            writer.WriteNullableString(this.Name);
            // A property with a value puts "$Value:" plus the value in the path slot instead of
            // its path. The path is rebuilt from the parent on read. A property with a null value
            // writes its path instead, so null and empty values stay distinct.
            if (this.ItemType == SsisItemType.Property && this.Value != null)
            {
                // say that we want to write $Value:{this.Value} to the stream
                writer.WriteNullableString("$Value:" + this.Value);
            }
            else
            {
                writer.WriteNullableString(this.Path);
            }

            // The field order is name, path or value, type name, item type, children, properties.
            // Read must consume the fields in exactly this order.
            writer.WriteNullableString(this.TypeName);
            // The item type is stored as a single byte, so every SsisItemType value must fit in 0
            // to 255.
            writer.Write((byte)this.ItemType);

            WriteList(writer, this.Children);
            WriteList(writer, this.Properties);
        }

        /// <summary>
        /// Writes the list.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="list">The list.</param>
        private static void WriteList(BinaryWriter writer, ICollection<SsisItem> list)
        {
            // A null list is written as a count of 0, the same as an empty list. Both read back as
            // null.
            writer.Write(list != null ? list.Count : 0);

            if (list != null)
            {
                list.Each(x => x.Write(writer));
            }
        }

        /// <summary>
        /// Reads the specified reader.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <returns>An item</returns>
        private static SsisItem Read(BinaryReader reader)
        {
            var name = reader.ReadNullableString();
            var path = reader.ReadNullableString();
            string value = null;
            if (path != null)
            {
                // The prefix "$Value:" is 7 characters. For example, "$Value:42" yields the value
                // "42" and "$Value:" yields an empty string. The path is cleared so ReadList
                // recomputes it.
                if (path.StartsWith("$Value:"))
                {
                    value = path.Length > 7 ? path.Substring(7) : string.Empty;
                    path = string.Empty;
                }
            }

            var typeName = reader.ReadNullableString();
            var itemType = (SsisItemType)reader.ReadByte();

            var ssisItem = new SsisItem(name, path, typeName, itemType);
            // Only properties take the decoded value. Other item types keep a null Value.
            if (itemType == SsisItemType.Property)
            {
                ssisItem.Value = value;
            }

            // Children must be read before Properties, matching the order used in Write.
            ssisItem.Children = ReadList(reader, ssisItem);
            ssisItem.Properties = ReadList(reader, ssisItem);

            return ssisItem;
        }

        /// <summary>
        /// Reads the list of nodes, assuming they come from the property's parent.
        /// </summary>
        /// <param name="reader">The reader.</param>
        /// <param name="parent">The parent.</param>
        /// <returns>A list of <see cref="SsisItem"/>.</returns>
        private static IList<SsisItem> ReadList(BinaryReader reader, SsisItem parent)
        {
            int count = reader.ReadInt32();
            if (count == 0)
            {
                // A count of zero gives null, not an empty list, matching what the constructors
                // produce.
                return null;
            }

            var list = new List<SsisItem>();
            for (int i = 0; i < count; ++i)
            {
                SsisItem item = Read(reader);
                // The parent is set before fixing the path, because GetPropertyPath reads the
                // parent's path.
                item.Parent = parent;
                list.Add(item);

                // Fix up the path of the items created.
                if (item.ItemType == SsisItemType.Property)
                {
                    // Only empty paths are rebuilt. This covers properties stored with a value and
                    // properties whose parent had no path.
                    if (string.IsNullOrEmpty(item.Path))
                    {
                        // We have to refer to the qualified property of a sequence container - XPath doesn't handle root node properties.
                        item.Path = GetPropertyPath(parent, item.Name);
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// Gets the property path.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns>The parent path.</returns>
        private static string GetPropertyPath(SsisItem parent, string propertyName)
        {
            // If the parent has no path, the property should have no path.
            if (parent.Path == null)
            {
                // A parent with a null path gives an empty path, not a null one.
                return string.Empty;
            }

            // We have to refer to the qualified property of a sequence container - XPath doesn't handle root node properties.
            return parent.Path + ".Properties[" + propertyName + "].Value";
        }
    }
}
