/*
 * Serves as the base for test assets whose value is an XML element. The value is stored as a
 * string and turned back into an XElement by generated code that calls XElement.Parse. Subclasses
 * supply the Value property, and this class persists it in three forms: a flagged string in the
 * binary content, a child of a Value element in the metadata, and a string resource under
 * ResourceName.
 */
namespace GarbeNix.LegiTest.Core.Assets
{
    using System;
    using System.CodeDom;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Resources;
    using System.Xml.Linq;
    using Contracts.Core;

    public abstract class XElementAsset : TestAsset
    {
        internal const string ValueElementName = "Value";

        protected XElementAsset(string name, Guid uniqueTypeId, Guid assetGroupId)
            : base(name, uniqueTypeId, assetGroupId)
        {
        }

        public abstract XElement Value { get; protected set; }

        /// <summary>
        /// Gets the underlying runtime type of the test asset.
        /// </summary>
        public override Type StorageType
        {
            get { return typeof (string); }
        }

        public override Type RuntimeType
        {
            get { return typeof (XElement); }
        }

        protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
        {
            return new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof (XElement)), "Parse",
                storageRetriever);
        }

        protected override void ReadAssetContent(Stream stream)
        {
            using (var binaryReader = new BinaryReader(stream))
            {
                // The leading boolean records whether a value was written; when it is false
                // nothing follows and Value keeps its current value.
                if (binaryReader.ReadBoolean())
                    Value = XElement.Parse(binaryReader.ReadString());
            }
        }

        protected override void WriteAssetContent(Stream stream)
        {
            using (var writer = new BinaryWriter(stream))
            {
                // The presence flag comes first so ReadAssetContent knows whether a string
                // follows; a null Value writes only false.
                writer.Write(Value != null);
                if (Value != null)
                    writer.Write(Value.ToString());
            }
        }

        protected override void WriteAssetMetadata(XElement element)
        {
            if (element == null) throw  new ArgumentNullException("element");

            // Nests the element inside a Value wrapper, for example a value of <root/> is written
            // as <Value><root/></Value>; a null Value leaves the wrapper empty.
            element.Add(new XElement(ValueElementName, Value));
        }

        protected override void ReadAssetMetadata(XElement element)
        {
            if (element == null) throw new ArgumentNullException("element");

            var source = element.Elements(ValueElementName).FirstOrDefault();
            // A missing wrapper is an error, unlike an empty wrapper, which is handled on the next
            // line.
            if (source == null)
                throw new InvalidDataException(String.Format(CultureInfo.InvariantCulture, "Could not find {0} element for {1} metadata", ValueElementName, GetType().FullName));
            // Only the first child element is taken; an empty Value wrapper sets Value to null.
            Value = source.Elements().FirstOrDefault();
        }

        /// <summary>
        /// Writes this asset to the specified resource writer, using the specified resource name.
        /// </summary>
        /// <param name="writer">The resource writer.</param>
        /// <exception cref="ArgumentNullException">
        /// The value of <paramref name="writer"/> is <see langword="null"/>.
        /// </exception>
        public sealed override void WriteResource(IResourceWriter writer)
        {
            if (writer == null) throw new ArgumentNullException("writer");

            var value = Value;
            // A null Value adds no resource at all, instead of adding an empty one.
            if (value != null)
                writer.AddResource(ResourceName, value.ToString());
        }
    }
}
