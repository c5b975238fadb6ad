using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using System.Text;
using GarbeNix.Common.Collections.Generic;

namespace GarbeNix.CarbonFramework
{
  /// <summary>
  /// Reads the binary Carbon tree format from a stream.
  /// </summary>
  public class CarbonReader
    :
      IDisposable
  {
    /// <summary>
    /// When true, every object's properties are compressed right after they are read and before its
    /// references and children are read.
    /// </summary>
    private readonly bool _readCompressedPropertySets;

    private BinaryReader _reader;

    /// <summary>
    /// Initializes a new instance of the CarbonReader class.
    /// </summary>
    /// <param name="stream">The stream that will provide the binary source.</param>
    public CarbonReader(Stream stream)
      : this (stream, true)
    {
    }

    /// <summary>
    /// String table for the stream currently being read; it is cleared at the start of each
    /// top-level read, and every name, type and property value is an index into it.
    /// </summary>
    private readonly List<string> _strings = new List<string>();

    /// <summary>
    /// Initializes a new instance of the CarbonReader class.
    /// </summary>
    /// <param name="stream">The stream that will provide the binary source.</param>
    /// <param name="readCompressedPropertySets">A boolean value indicating whether properties
    /// within read tree should be compressed using the common compressed property set implementation.</param>
    public CarbonReader(Stream stream, bool readCompressedPropertySets)
    {
      this._readCompressedPropertySets = readCompressedPropertySets;
      if (stream == null) throw new ArgumentNullException("stream");
      // The BinaryReader owns the stream, so disposing this reader also closes the given stream.
      _reader = new BinaryReader(stream, System.Text.Encoding.UTF8);
    }

    /// <summary>
    /// Finalizes an instance of the CarbonReader class.
    /// </summary>
    ~CarbonReader()
    {
      this.Dispose(false);
    }

    /// <summary>
    /// Converts an array of bytes representing a stored tree to a <see cref="CarbonPatchContainer">CarbonPatchContainer</see>.
    /// </summary>
    /// <param name="storedPatch">The buffer.</param>
    /// <returns>A <see cref="CarbonPatchContainer">CarbonPatchContainer</see> containing the data
    /// from the supplied buffer.</returns>
    [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times",
      Justification = "False positive.")]
    public static CarbonPatchContainer ConvertPatch(byte[] storedPatch)
    {
      // leaveOpen is true on the GZipStream, so the MemoryStream is released only by its own using
      // block.
      using (var memoryStream = new MemoryStream(storedPatch))
      using (var gzipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true))
        using (var reader = new CarbonReader(gzipStream))
          return reader.ReadPatch();
    }

    /// <summary>
    /// Converts an array of bytes representing a stored tree to a <see cref="ICarbonObjectRoot">ICarbonObjectRoot</see>.
    /// </summary>
    /// <param name="storedTree">The buffer.</param>
    /// <returns>A <see cref="ICarbonObjectRoot">ICarbonObjectRoot</see> containing the data
    /// from the supplied buffer.</returns>
    [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times",
      Justification = "False positive.")]
    public static ICarbonObjectRoot ConvertTree(byte[] storedTree)
    {
      return ConvertTree(storedTree, true);
    }

    /// <summary>
    /// Converts an array of bytes representing a stored tree to a <see cref="ICarbonObjectRoot">ICarbonObjectRoot</see>.
    /// </summary>
    /// <param name="storedTree">The buffer.</param>
    /// <param name="readCompressedPropertySets">A boolean value indicating whether properties
    /// within read tree should be compressed using the common compressed property set implementation.</param>
    /// <returns>A <see cref="ICarbonObjectRoot">ICarbonObjectRoot</see> containing the data
    /// from the supplied buffer.</returns>
    [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times",
      Justification = "False positive.")]
    public static ICarbonObjectRoot ConvertTree(byte[] storedTree, bool readCompressedPropertySets)
    {
      using (var memoryStream = new MemoryStream(storedTree))
      using (var gzipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true))
        using (var reader = new CarbonReader(gzipStream, readCompressedPropertySets))
          return reader.ReadTree();
    }

    /// <summary>
    /// Returns a <see cref="CarbonBrowseObject">CarbonBrowseObject</see> populated with data
    /// from the supplied buffer.
    /// </summary>
    /// <param name="storedTree">The buffer.</param>
    /// <returns>A <see cref="CarbonBrowseObject">CarbonBrowseObject</see>
    /// populated with data from the supplied buffer.</returns>
    [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times",
      Justification = "KeepOpen is true.")]
    public static CarbonBrowseObject ConvertTreeForBrowsing(byte[] storedTree)
    {
      using (var memoryStream = new MemoryStream(storedTree))
      using (var gzipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true))
        using (var reader = new CarbonReader(gzipStream))
          return reader.ReadTreeForBrowsing();
    }

    /// <summary>
    /// Returns a new provider unique identifier that is the unique identifier of the
    /// <see cref="ICarbonProviderSet">ICarbonProviderSet</see> instance that create the tree.
    /// </summary>
    /// <param name="storedTree">The buffer.</param>
    /// <returns>A new provider unique identifier that is the unique identifier of the
    /// <see cref="ICarbonProviderSet">ICarbonProviderSet</see> instance that create the tree.</returns>
    [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times",
      Justification = "False positive.")]
    public static Guid ExtractProviderUniqueId(byte[] storedTree)
    {
      using (var memoryStream = new MemoryStream(storedTree))
      using (var gzipStream = new GZipStream(memoryStream, CompressionMode.Decompress, true))
        using (var reader = new CarbonReader(gzipStream, true))
          return reader.ExtractProviderUniqueId();
    }

    /// <summary>
    /// Releases all resources being used by this instance of the CarbonReader class.
    /// </summary>
    public void Dispose()
    {
      this.Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Returns a new provider unique identifier that is the unique identifier of the
    /// <see cref="ICarbonProviderSet">ICarbonProviderSet</see> instance that create the tree.
    /// </summary>
    /// <returns>A new provider unique identifier that is the unique identifier of the
    /// <see cref="ICarbonProviderSet">ICarbonProviderSet</see> instance that create the tree.</returns>
    public Guid ExtractProviderUniqueId()
    {
      this.CheckSignatureByte(0x43);
      this.CheckSignatureByte(0x54);
      this.CheckSignatureByte(0x42);
      this.CheckSignatureByte(0x53);
      // The tree checksum is skipped. This layout must stay in step with the header order read by
      // ReadTree.
      _reader.ReadInt64();

      int count = ReadCount();

      for (int i = 0; i < count; i++)
        _reader.ReadString();

      // Skips the name and type string indexes so that the provider identifier string can be read
      // next.
      _reader.ReadInt32();
      _reader.ReadInt32();

      // ParseExact with "D" requires the hyphenated 36-character form and throws FormatException
      // on any other form.
      return Guid.ParseExact(_reader.ReadString(), "D");
    }

    /// <summary>
    /// Reads the Carbon patch from the underlying stream.
    /// </summary>
    /// <returns>The <see cref="CarbonPatchContainer">CarbonPatchContainer</see> instance instantiated
    /// from the underlying stream.</returns>
    public CarbonPatchContainer ReadPatch()
    {
      this.CheckSignatureByte(0x43);
      this.CheckSignatureByte(0x54);
      this.CheckSignatureByte(0x42);
      // The fourth signature byte is what separates a patch from a tree, whose stores end in 0x53
      // instead.
      this.CheckSignatureByte(0x50);

      int count = ReadCount();
      _strings.Clear();

      for (int i = 0; i < count; i++)
        _strings.Add(_reader.ReadString());

      // Unlike a tree, a patch stores its creation value and checksum after the string table. The
      // checksum is passed on as stored and is not verified here.
      long created = _reader.ReadInt64();
      long checksum = _reader.ReadInt64();

      return new CarbonPatchContainer(ReadPatchObject(), created, checksum);
    }

    /// <summary>
    /// Reads the Carbon tree from the underlying stream.
    /// </summary>
    /// <returns>The <see cref="ICarbonObjectRoot">ICarbonObjectRoot</see> instance instantiated
    /// from the underlying stream.</returns>
    public ICarbonObjectRoot ReadTree()
    {
      this.CheckSignatureByte(0x43);
      this.CheckSignatureByte(0x54);
      this.CheckSignatureByte(0x42);
      this.CheckSignatureByte(0x53);

      // Stored before the body but compared only after the whole tree is built, so corruption is
      // reported only after the full read.
      long expectedChecksum = _reader.ReadInt64();

      int count = ReadCount();
      _strings.Clear();

      for (int i = 0; i < count; i++)
        _strings.Add(_reader.ReadString());

      var name = LookupString(_reader.ReadInt32());
      var type = LookupString(_reader.ReadInt32());
      string providerUniqueId = _reader.ReadString();

      ICarbonObjectRoot root = new CarbonObjectRoot(name, type, Guid.ParseExact(providerUniqueId, "D"));
      ReadPropertySet(root.Properties);
      // Compression happens before the checksum is taken, so CalculateChecksum sees the compressed
      // property sets.
      if (_readCompressedPropertySets) root.CompressProperties();
      ReadReferenceSet(root);
      ReadObjectChildren(root);

      if (root.CalculateChecksum() != expectedChecksum) throw new InvalidDataException("Carbon Tree did not have the expected checksum.");

      return root;
    }

    /// <summary>
    /// Reads a <see cref="CarbonBrowseObject">CarbonBrowseObject</see> from reader.
    /// </summary>
    /// <returns>The browse object.</returns>
    public CarbonBrowseObject ReadTreeForBrowsing()
    {
      this.CheckSignatureByte(0x43);
      this.CheckSignatureByte(0x54);
      this.CheckSignatureByte(0x42);
      this.CheckSignatureByte(0x53);

      // The checksum is skipped, because a browse object keeps no properties and so cannot be
      // verified.
      _reader.ReadInt64();

      int count = ReadCount();
      _strings.Clear();

      for (int i = 0; i < count; i++)
        _strings.Add(_reader.ReadString());

      string name = LookupString(_reader.ReadInt32());
      string type = LookupString(_reader.ReadInt32());
      // Read only to advance past the identifier; its value is not used for browsing.
      _reader.ReadString();

      var browseObject = new CarbonBrowseObject(name, type);
      ReadPastPropertySet();
      ReadPastReferenceSet();
      ReadObjectChildrenForBrowse(browseObject);

      // Only the root is sorted here; ReadBrowseObject sorts each child level as it is read.
      browseObject.Sort();

      return browseObject;
    }

    /// <summary>
    /// Performs the actual disposal of resources held by this instance.
    /// </summary>
    /// <param name="disposing">Whether resources are being disposed as a result of
    /// <see cref="M:GarbeNix.CarbonFramework.CarbonReader.Dispose()">Dispose()</see> or from <see cref="M:GarbeNix.CarbonFramework.CarbonReader.Finalize()">Finalize()</see>.
    /// If resources are being cleaned up as a result of a call to Dispose()
    /// then it is safe to release managed resources.  Managed resource should not
    /// be cleaned up if this code is executing as a result of the finalizer firing.</param>
    protected virtual void Dispose(bool disposing)
    {
      // The finalizer path does nothing, because the BinaryReader is a managed object that has its
      // own cleanup.
      if (disposing && _reader != null)
      {
        _reader.Dispose();
        _reader = null;
      }
    }

    private string LookupString(int index)
    {
      // Any negative index maps to null, so -1 encodes a null string. Only indexes past the end of
      // the table are rejected.
      if (index >= _strings.Count)
        throw new InvalidDataException("Carbon Tree binary store contained an invalid string index.");
      if (index >= 0) return _strings[index];
      return null;
    }

    private int ReadCount()
    {
      int count = _reader.ReadInt32();
      // A negative count is rejected early instead of silently skipping the loop, which would
      // desynchronize the stream.
      if (count < 0)
        throw new InvalidDataException("Carbon Tree binary store contained an invalid count.");
      return count;
    }

    private ICarbonObject ReadObject()
    {
      string name = LookupString(_reader.ReadInt32());
      string type = LookupString(_reader.ReadInt32());
      ICarbonObject carbonObject = new CarbonObject(name, type);
      ReadPropertySet(carbonObject.Properties);
      if (_readCompressedPropertySets) carbonObject.CompressProperties();
      ReadReferenceSet(carbonObject);
      ReadObjectChildren(carbonObject);

      return carbonObject;
    }

    private CarbonBrowseObject ReadBrowseObject()
    {
      string name = LookupString(_reader.ReadInt32());
      string type = LookupString(_reader.ReadInt32());
      CarbonBrowseObject browseObject = new CarbonBrowseObject(name, type);

      ReadPastPropertySet();
      ReadPastReferenceSet();
      ReadObjectChildrenForBrowse(browseObject);

      browseObject.Sort();

      return browseObject;
    }

    /// <summary>
    /// Recursion depth follows the tree depth in the stream, so a very deep tree can overflow the
    /// stack.
    /// </summary>
    private void ReadObjectChildren(ICollection<ICarbonObject> parent)
    {
      int count = ReadCount();

      for (int i = 0; i < count; i++)
        parent.Add(ReadObject());
    }

    private void ReadObjectChildrenForBrowse(ICollection<CarbonBrowseObject> parent)
    {
      int count = ReadCount();

      for (int i = 0; i < count; i++)
        parent.Add(ReadBrowseObject());
    }

    private void ReadPastPropertySet()
    {
      int count = ReadCount();
      for (int i = 0; i < count; i++)
      {
        // Three Int32 values per entry match the three string indexes that ReadProperty consumes.
        // The sizes must stay in step with that layout.
        _reader.ReadInt32();
        _reader.ReadInt32();
        _reader.ReadInt32();
      }
    }

    private void ReadPastReferenceSet()
    {
      int count = ReadCount();
      for (int i = 0; i < count; i++)
      {
        // Skips the same three string indexes per entry that ReadReference consumes.
        _reader.ReadInt32();
        _reader.ReadInt32();
        _reader.ReadInt32();
      }
    }

    private CarbonPatchObject ReadPatchObject()
    {
      var name = LookupString(_reader.ReadInt32());
      var type = LookupString(_reader.ReadInt32());
      // A single byte is cast to CarbonPatchAction without a range check, so undefined values pass
      // through unchanged.
      var action = (CarbonPatchAction)_reader.ReadByte();

      var patchObject = new CarbonPatchObject(name, type, action);
      ReadPatchPropertySet(patchObject.Properties);
      ReadPatchReferenceSet(patchObject.References);

      int count = ReadCount();

      for (int i = 0; i < count; i++)
        patchObject.Add(ReadPatchObject());

      return patchObject;
    }

    private CarbonPatchProperty ReadPatchProperty()
    {
      var first = LookupString(_reader.ReadInt32());
      var second = LookupString(_reader.ReadInt32());
      var third = LookupString(_reader.ReadInt32());
      var action = (CarbonPatchAction)_reader.ReadByte();

      return new CarbonPatchProperty(first, second, third, action);
    }

    private void ReadPatchPropertySet(ICollection<CarbonPatchProperty> properties)
    {
      int count = ReadCount();

      for (int i = 0; i < count; i++)
        properties.Add(ReadPatchProperty());
    }

    private CarbonPatchReference ReadPatchReference()
    {
      var first = LookupString(_reader.ReadInt32());
      var second = LookupString(_reader.ReadInt32());
      var third = LookupString(_reader.ReadInt32());
      var action = (CarbonPatchAction)_reader.ReadByte();

      return new CarbonPatchReference(first, second, third, action);
    }

    private void ReadPatchReferenceSet(ICollection<CarbonPatchReference> references)
    {
      int count = ReadCount();

      for (int i = 0; i < count; i++)
        references.Add(ReadPatchReference());
    }

    private ICarbonProperty ReadProperty()
    {
      var first = LookupString(_reader.ReadInt32());
      var second = LookupString(_reader.ReadInt32());
      var third = LookupString(_reader.ReadInt32());

      return new CarbonProperty(first, second, third);
    }

    private void ReadPropertySet(ICarbonPropertySet properties)
    {
      int count = ReadCount();

      for (int i = 0; i < count; i++)
        properties.Set(ReadProperty());
    }

    private ICarbonObjectReference ReadReference()
    {
      var first = LookupString(_reader.ReadInt32());
      var second = LookupString(_reader.ReadInt32());
      var third = LookupString(_reader.ReadInt32());

      return new CarbonObjectReference(first, second, third);
    }

    private void ReadReferenceSet(ICarbonObject parent)
    {
      int count = ReadCount();

      for (int i = 0; i < count; i++)
        parent.AddReference(ReadReference());
    }

    private void CheckSignatureByte(byte value)
    {
      if (_reader.ReadByte() != value)
        throw new InvalidDataException("Carbon Tree binary store did not have a valid signature.");
    }
  }
}
