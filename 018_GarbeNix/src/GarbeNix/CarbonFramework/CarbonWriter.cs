/*
 * Serializes a carbon object tree, or a patch tree, into a binary format whose strings are
 * de-duplicated into one table. Each write first walks all descendants through BuildFrom to
 * collect every name, type, property and reference string, assigning indices in first-seen order.
 * It then writes a four-byte marker, the string table, and the objects depth-first, storing each
 * string as its table index or -1 for null. The static Convert methods wrap this in a
 * GZip-compressed memory stream and return the bytes. The table is rebuilt on every write call and
 * must be filled before any index is looked up.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using GarbeNix.Common.Helper;
using GarbeNix.Common.SoftSecure.Client;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a class responsible for writing binary representations of the carbon framework type tree as well as patch containers.
    /// </summary>
    public class CarbonWriter : IDisposable
    {
        /// <summary>
        /// Next index to hand out; it always equals _stringValues.Count, so each string's index is
        /// its position in the written table.
        /// </summary>
        private int _lastIssued;
        private BinaryWriter _stream;
        private readonly List<string> _stringValues = new List<string>();
        /// <summary>
        /// Maps each collected string to its index for GetIndex, while _stringValues keeps the
        /// order in which the table is written.
        /// </summary>
        private readonly Dictionary<string, int> _stringToIntDictionary = new Dictionary<string, int>();

        /// <param name="stream">The underlying stream where the information is to be written.</param>
        /// <exception cref="ArgumentNullException"><paramref name="stream"/> is a null valid reference (Nothing in Visual Basic).</exception>
        public CarbonWriter(Stream stream)
        {
            if (stream == null)
            {
                throw new ArgumentNullException("stream");
            }

            // The licence check runs before the stream is wrapped, so if it throws, the caller's
            // stream is never wrapped or disposed here.
            ClientLicenseManager.ThrowIfNoApplicationCodeLicensed(true);

            // Strings written through this BinaryWriter are UTF-8 with a length prefix; disposing
            // the BinaryWriter also disposes the given stream.
            _stream = new BinaryWriter(stream, Encoding.UTF8);
        }

        /// <summary>
        /// Dispose(false) releases nothing, so the finalizer does not touch the BinaryWriter.
        /// </summary>
        ~CarbonWriter()
        {
            Dispose(false);
        }

        #region Static methods

        /// <summary>
        /// Serializes the specified <see cref="CarbonPatchContainer"/> into a byte array.
        /// </summary>
        /// <param name="patch">The patch container with which to generate the de-duped data.</param>
        /// <exception cref="ArgumentNullException"><paramref name="patch"/> is a null reference.</exception>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        public static byte[] ConvertPatch(CarbonPatchContainer patch)
        {
            using (var memory = new MemoryStream())
            {
                // leaveOpen is true so memory survives the GZip stream's disposal; disposing the
                // writer closes the GZip stream and flushes its final block, which is why ToArray
                // runs only after the inner using blocks end.
                using (var gzipStream = new GZipStream(memory, CompressionMode.Compress, true))
                {
                    using (var converter = new CarbonWriter(gzipStream))
                    {
                        converter.WritePatch(patch);
                    }
                }

                return memory.ToArray();
            }
        }

        /// <summary>
        /// Serializes the specified <see cref="ICarbonObject"/> into a byte array.
        /// </summary>
        /// <param name="object">The <see cref="ICarbonObject"/> with which to generate the de-duped data.</param>
        /// <exception cref="ArgumentNullException"><paramref name="object"/> is a null reference.</exception>
        /// <exception cref="InvalidOperationException">Could not find root element for the provided object.</exception>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times", Justification = "False positive.")]
        public static byte[] ConvertTree(ICarbonObject @object)
        {
            using (var memory = new MemoryStream())
            {
                using (var gzipStream = new GZipStream(memory, CompressionMode.Compress, true))
                {
                    using (var converter = new CarbonWriter(gzipStream))
                    {
                        converter.WriteTree(@object);
                    }
                }

                return memory.ToArray();
            }
        }

        #endregion

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <param name="container">The patch container to save.</param>
        /// <exception cref="ArgumentNullException"><paramref name="container"/> is a null valid reference (Nothing in Visual Basic).</exception>
        public void WritePatch(CarbonPatchContainer container)
        {
            if (container == null)
            {
                throw new ArgumentNullException("container");
            }

            //first build our string dictionary
            BuildFrom(container.Patch);

            _stream.Write((byte)'C');
            _stream.Write((byte)'T');
            _stream.Write((byte)'B');
            _stream.Write((byte)'P');

            // Layout after the 'CTBP' marker: string count, each string, the source and target
            // checksums, then the patch objects. A reader must follow this order, which differs
            // from the tree layout, where the checksum comes before the string table.
            _stream.Write(_stringValues.Count);
            _stringValues.Each(_stream.Write);

            _stream.Write(container.SourceTreeChecksum);
            _stream.Write(container.TargetTreeChecksum);

            WritePatchObject(container.Patch);
        }

        /// <param name="object">The carbon framework object to write.</param>
        /// <exception cref="ArgumentNullException"><paramref name="object"/> is a null valid reference (Nothing in Visual Basic).</exception>
        /// <exception cref="InvalidOperationException">Could not find root element for the provided object.</exception>
        public void WriteTree(ICarbonObject @object)
        {
            if (@object == null)
            {
                throw new ArgumentNullException("object");
            }

            // The root is needed only for its provider set id, written below; it is looked up
            // before any byte is written, so a failure leaves the stream empty.
            ICarbonObjectRoot root = @object.FindRoot();
            if (root == null)
            {
                throw new InvalidOperationException("Could not find root element for the provided object.");
            }

            // GetIndex throws for any non-null string BuildFrom did not collect, so the object's
            // own name and type must be among those gathered from GetAllDescendents.
            BuildFrom(@object);

            _stream.Write((byte)'C');
            _stream.Write((byte)'T');
            _stream.Write((byte)'B');
            _stream.Write((byte)'S');

            _stream.Write(@object.CalculateChecksum());

            _stream.Write(_stringValues.Count);
            _stringValues.Each(_stream.Write);

            _stream.Write(GetIndex(@object.ObjectName));
            _stream.Write(GetIndex(@object.ObjectType));
            // The Guid is written as a length-prefixed 36-character string in the hyphenated 'D'
            // form, not as raw bytes.
            _stream.Write(root.OriginalProviderSetUniqueId.ToString("D"));

            // From here the top object is written as WriteChildObject writes a child; the checksum
            // and provider id above are its only extra fields.
            WritePropertySet(@object.Properties);
            WriteReferenceSet(@object);

            WriteObjectChildren(@object);
        }

        /// <param name="disposing">If set to <c>true</c> then run clean-up logic for releasing managed resources.</param>
        protected virtual void Dispose(bool disposing)
        {
            // Clearing _stream makes a second Dispose call a no-op.
            if (disposing && _stream != null)
            {
                _stream.Dispose();
                _stream = null;
            }
        }

        /// <summary>
        /// Null is skipped, since GetIndex writes -1 for it, and a repeated string keeps its first
        /// index. Example: adding "A", "B", "A" gives A=0 and B=1 in a table of two entries.
        /// </summary>
        private void Add(string value)
        {
            if (value == null)
            {
                return;
            }

            if (!_stringToIntDictionary.ContainsKey(value))
            {
                _stringToIntDictionary.Add(value, _lastIssued);
                _stringValues.Add(value);
                _lastIssued++;
            }
        }

        private void BuildFrom(ICarbonObject root)
        {
            // Both collections and the counter are reset together so indices restart at 0 on every
            // write.
            _stringToIntDictionary.Clear();
            _stringValues.Clear();
            _lastIssued = 0;

            foreach (ICarbonObject current in root.GetAllDescendents())
            {
                Add(current.ObjectName);
                Add(current.ObjectType);

                foreach (ICarbonProperty property in current.Properties)
                {
                    Add(property.PropertyKey);
                    Add(property.TypeName);
                    Add(property.Value);
                }

                foreach (ICarbonObjectReference reference in current.References)
                {
                    Add(reference.ReferenceKey);
                    Add(reference.Path);
                    Add(reference.ReferenceType);
                }
            }
        }

        private void BuildFrom(CarbonPatchObject patch)
        {
            _stringToIntDictionary.Clear();
            _stringValues.Clear();
            _lastIssued = 0;

            foreach (CarbonPatchObject current in patch.GetAllDescendents())
            {
                Add(current.ObjectName);
                Add(current.ObjectType);

                // Properties and references are each collected when non-null;
                // WritePatchReferenceSet must then find each reference string in the table, or it
                // throws.
                if (current.Properties != null)
                {
                    foreach (CarbonPatchProperty property in current.Properties)
                    {
                        Add(property.PropertyKey);
                        Add(property.TypeName);
                        Add(property.Value);
                    }
                }

                if (current.References != null)
                {
                    foreach (CarbonPatchReference reference in current.References)
                    {
                        Add(reference.ReferenceKey);
                        Add(reference.Path);
                        Add(reference.ReferenceType);
                    }
                }
            }
        }

        /// <summary>
        /// The indexer throws KeyNotFoundException for a non-null string that BuildFrom did not
        /// collect.
        /// </summary>
        private int GetIndex(string value)
        {
            if (value == null)
            {
                return -1;
            }

            return _stringToIntDictionary[value];
        }

        /// <summary>
        /// A child record carries no checksum or provider id: name index, type index, properties,
        /// references, then the child count and the children.
        /// </summary>
        private void WriteChildObject(ICarbonObject @object)
        {
            _stream.Write(GetIndex(@object.ObjectName));
            _stream.Write(GetIndex(@object.ObjectType));

            WritePropertySet(@object.Properties);
            WriteReferenceSet(@object);

            WriteObjectChildren(@object);
        }

        /// <summary>
        /// The object itself is the collection of its children; the count comes first so a reader
        /// knows how many records follow, and recursion through WriteChildObject writes each parent
        /// before its children.
        /// </summary>
        private void WriteObjectChildren(ICollection<ICarbonObject> @object)
        {
            _stream.Write(@object.Count);
            @object.Each(WriteChildObject);
        }

        private void WritePatchObject(CarbonPatchObject @object)
        {
            _stream.Write(GetIndex(@object.ObjectName));
            _stream.Write(GetIndex(@object.ObjectType));
            // A patch record is name, type, a one-byte action, properties, references, child count
            // and children; because the action is cast to byte, only values 0 to 255 are written
            // unchanged.
            _stream.Write((byte)@object.Action);

            WritePatchPropertySet(@object.Properties);
            WritePatchReferenceSet(@object.References);

            _stream.Write(@object.Count);
            @object.Each(WritePatchObject);
        }

        private void WritePatchProperty(CarbonPatchProperty property)
        {
            _stream.Write(GetIndex(property.PropertyKey));
            _stream.Write(GetIndex(property.TypeName));
            _stream.Write(GetIndex(property.Value));
            // Same three indices as a tree property, followed by the one-byte action.
            _stream.Write((byte)property.Action);
        }

        private void WritePatchPropertySet(ICollection<CarbonPatchProperty> properties)
        {
            if (properties != null)
            {
                _stream.Write(properties.Count);
                properties.Each(WritePatchProperty);
            }
            else
            {
                // A null collection is written as count 0, so a reader cannot tell it from an
                // empty one.
                _stream.Write(0);
            }
        }

        private void WritePatchReference(CarbonPatchReference property)
        {
            _stream.Write(GetIndex(property.ReferenceKey));
            _stream.Write(GetIndex(property.Path));
            _stream.Write(GetIndex(property.ReferenceType));
            _stream.Write((byte)property.Action);
        }

        private void WritePatchReferenceSet(ICollection<CarbonPatchReference> references)
        {
            if (references != null)
            {
                _stream.Write(references.Count);
                references.Each(WritePatchReference);
            }
            else
            {
                _stream.Write(0);
            }
        }

        private void WriteProperty(ICarbonProperty property)
        {
            _stream.Write(GetIndex(property.PropertyKey));
            _stream.Write(GetIndex(property.TypeName));
            _stream.Write(GetIndex(property.Value));
        }

        private void WritePropertySet(ICarbonPropertySet properties)
        {
            _stream.Write(properties.Count);
            properties.Each(WriteProperty);
        }

        private void WriteReference(ICarbonObjectReference reference)
        {
            _stream.Write(GetIndex(reference.ReferenceKey));
            _stream.Write(GetIndex(reference.Path));
            _stream.Write(GetIndex(reference.ReferenceType));
        }

        private void WriteReferenceSet(ICarbonObject parent)
        {
            // References is enumerated twice, once by Count() and once for writing, so it must
            // yield the same items both times for the count to match the records.
            _stream.Write(parent.References.Count());
            parent.References.Each(WriteReference);
        }
    }
}
