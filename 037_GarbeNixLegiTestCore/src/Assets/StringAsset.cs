/*
 * Base for assets whose data is one string, which the subclass keeps behind Value. The same string
 * is written three ways: as a presence flag plus text in binary content, as a Value child element
 * in XML metadata, and as a named resource. The binary and XML read paths restore it through the
 * protected Value setter. Value is also the only property offered for parameterization, and
 * generated code reaches it through GetParameterExpression.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Globalization;
using System.IO;
using System.Linq.Expressions;
using System.Resources;
using System.Xml.Linq;
using GarbeNix.LegiTest.Core.Helper;
using System.Linq;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Core.Assets
{
    public abstract class StringAsset : TestAsset
    {
        internal const string ValueElementName = "Value";

        protected StringAsset(string name, Guid uniqueTypeId, Guid assetGroupId)
            : base(name, uniqueTypeId, assetGroupId)
        {
        }

        /// <summary>
        /// Subclasses supply the storage, and the read methods below assign through the protected
        /// setter.
        /// </summary>
        public abstract string Value { get; protected set; }

        public override Type StorageType
        {
            get { return typeof(string); }
        }

        public override Type RuntimeType
        {
            get { return typeof(string); }
        }

        protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
        {
            // The lambda identifies the Value property for GetParameterExpression, which receives
            // it together with the storage retriever expression.
            Expression<Func<string>> exp = () => this.Value;
            return this.GetParameterExpression(exp, storageRetriever);
        }

        /// <exception cref="ArgumentNullException"><paramref name="stream"/> is null.</exception>
        /// <exception cref="ObjectDisposedException"><paramref name="stream"/> is closed.</exception>
        protected override void ReadAssetContent(Stream stream)
        {
            // Disposing the BinaryReader also closes the supplied stream. A false flag means no
            // value was written, and Value keeps what it had.
            using (BinaryReader reader = new BinaryReader(stream))
            {
                if (reader.ReadBoolean())
                {
                    this.Value = reader.ReadString();
                }
            }
        }

        /// <exception cref="ArgumentNullException"><paramref name="stream"/> is null.</exception>
        /// <exception cref="ObjectDisposedException"><paramref name="stream"/> is closed.</exception>
        protected override void WriteAssetContent(Stream stream)
        {
            using (BinaryWriter writer = new BinaryWriter(stream))
            {
                // The leading flag distinguishes null from empty: null writes only false, while an
                // empty string writes true followed by a zero-length string.
                writer.Write(Value != null);
                if (Value != null)
                {
                    writer.Write(Value);
                }
            }
        }

        /// <exception cref="ArgumentNullException"><paramref name="element"/> is null.</exception>
        protected override void WriteAssetMetadata(XElement element)
        {
            if (element == null) throw new ArgumentNullException("element");
            // A null Value gives an empty element, which ReadAssetMetadata reads back as an empty
            // string, so null does not survive this path.
            element.Add(new XElement(ValueElementName, Value));
 
        }

        /// <exception cref="ArgumentNullException"><paramref name="element"/> is null.</exception>
        /// <exception cref="InvalidDataException">A valid element is missing.</exception>
        protected override void ReadAssetMetadata(XElement element)
        {
            if (element == null) throw new ArgumentNullException("element");
            // Only the first Value child is read, and a missing one throws InvalidDataException
            // instead of leaving Value as it was.
            XElement valueElement = element.Elements(ValueElementName).FirstOrDefault();
            if (valueElement == null)
            {
                throw new InvalidDataException(String.Format(CultureInfo.InvariantCulture, "Could not find {0} element for {1} metadata", ValueElementName, GetType().FullName));
            }
            Value = valueElement.Value;
        }

        public sealed override void WriteResource(IResourceWriter writer)
        {
            if (writer == null) throw new ArgumentNullException("writer");
            string value = Value;
            // A null value adds no resource entry, whereas an empty string is still added.
            if (value != null)
            {
                writer.AddResource(ResourceName, value);
            }
        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // Names Value as the only parameterizable property, which is the property
                // QueryAsset validation looks up through the parameter provider.
                yield return PropertyHelper.GetPropertyName(() => this.Value);
            }
        }
    }
}
