// Stand-in for Chilkat.Gzip, Chilkat.Bz2 and Chilkat.UnixCompress: single-file gzip (.gz), bzip2 (.bz2) and
// Unix compress (.Z) through SharpZipLib; the .Z (LZW) writer is written here, as SharpZipLib only reads .Z.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using ICSharpCode.SharpZipLib.BZip2;
using ICSharpCode.SharpZipLib.GZip;
using ICSharpCode.SharpZipLib.Lzw;

namespace Chilkat
{
    public class Gzip : ChilkatBase
    {
        /// <summary>The file name stored in the last examined or written gzip header.</summary>
        public string Filename { get; set; } = string.Empty;

        public bool CompressFile(string inFilename, string destPath)
        {
            try
            {
                using (var input = File.OpenRead(inFilename))
                using (var output = new GZipOutputStream(File.Create(destPath)))
                {
                    output.FileName = Path.GetFileName(inFilename);
                    input.CopyTo(output);
                }
                Filename = Path.GetFileName(inFilename);
                return Succeed("CompressFile");
            }
            catch (Exception ex)
            {
                return Fail("CompressFile", ex);
            }
        }

        public bool UncompressFile(string inFilename, string destPath)
        {
            try
            {
                using (var input = new GZipInputStream(File.OpenRead(inFilename)))
                using (var output = File.Create(destPath))
                    input.CopyTo(output);
                return Succeed("UncompressFile");
            }
            catch (Exception ex)
            {
                return Fail("UncompressFile", ex);
            }
        }

        /// <summary>Reads the gzip header: Filename gets the stored name, or the file's name without ".gz" when none is stored.</summary>
        public bool ExamineFile(string inGzFilename)
        {
            try
            {
                using (var input = new BinaryReader(File.OpenRead(inGzFilename)))
                {
                    if (input.ReadByte() != 0x1F || input.ReadByte() != 0x8B)
                        return Fail("ExamineFile", inGzFilename + " is not a gzip file");
                    input.ReadByte();
                    int flags = input.ReadByte();
                    input.ReadBytes(6);
                    if ((flags & 0x04) != 0)
                        input.ReadBytes(input.ReadUInt16());
                    string name = null;
                    if ((flags & 0x08) != 0)
                    {
                        var bytes = new List<byte>();
                        byte b;
                        while ((b = input.ReadByte()) != 0)
                            bytes.Add(b);
                        name = Encoding.GetEncoding(28591).GetString(bytes.ToArray());
                    }
                    Filename = string.IsNullOrEmpty(name)
                        ? (Path.GetExtension(inGzFilename).Equals(".gz", StringComparison.OrdinalIgnoreCase)
                            ? Path.GetFileNameWithoutExtension(inGzFilename) : Path.GetFileName(inGzFilename))
                        : name;
                }
                return Succeed("ExamineFile");
            }
            catch (Exception ex)
            {
                return Fail("ExamineFile", ex);
            }
        }
    }

    public class Bz2 : ChilkatBase
    {
        public bool CompressFile(string inFilename, string toPath)
        {
            try
            {
                using (var input = File.OpenRead(inFilename))
                using (var output = File.Create(toPath))
                    BZip2.Compress(input, output, false, 9);
                return Succeed("CompressFile");
            }
            catch (Exception ex)
            {
                return Fail("CompressFile", ex);
            }
        }

        public bool UncompressFile(string inFilename, string toPath)
        {
            try
            {
                using (var input = File.OpenRead(inFilename))
                using (var output = File.Create(toPath))
                    BZip2.Decompress(input, output, false);
                return Succeed("UncompressFile");
            }
            catch (Exception ex)
            {
                return Fail("UncompressFile", ex);
            }
        }
    }

    public class UnixCompress : ChilkatBase
    {
        private const int MaxBits = 16;

        public bool CompressFile(string inFilename, string destPath)
        {
            try
            {
                using (var input = new BufferedStream(File.OpenRead(inFilename)))
                using (var output = new BufferedStream(File.Create(destPath)))
                    LzwCompress(input, output);
                return Succeed("CompressFile");
            }
            catch (Exception ex)
            {
                return Fail("CompressFile", ex);
            }
        }

        /// <summary>An empty destPath writes next to the source, under its name without ".Z".</summary>
        public bool UncompressFile(string inFilename, string destPath)
        {
            try
            {
                if (string.IsNullOrEmpty(destPath))
                {
                    string name = Path.GetExtension(inFilename).Equals(".z", StringComparison.OrdinalIgnoreCase)
                        ? Path.GetFileNameWithoutExtension(inFilename) : Path.GetFileName(inFilename) + ".out";
                    destPath = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(inFilename)), name);
                }
                using (var input = new LzwInputStream(File.OpenRead(inFilename)))
                using (var output = File.Create(destPath))
                    input.CopyTo(output);
                return Succeed("UncompressFile");
            }
            catch (Exception ex)
            {
                return Fail("UncompressFile", ex);
            }
        }

        /// <summary>compress(1) format: block mode, up to 16-bit codes, codes packed in groups of eight.</summary>
        private static void LzwCompress(Stream input, Stream output)
        {
            output.WriteByte(0x1F);
            output.WriteByte(0x9D);
            output.WriteByte(0x80 | MaxBits);

            var writer = new CodeWriter(output);
            int first = input.ReadByte();
            if (first < 0)
            {
                writer.Flush();
                return;
            }
            const int maxMaxCode = 1 << MaxBits;
            var table = new Dictionary<int, int>();
            int freeEnt = 257;
            int ent = first;
            int c;
            while ((c = input.ReadByte()) >= 0)
            {
                int key = (ent << 8) | c;
                if (table.TryGetValue(key, out int code))
                {
                    ent = code;
                    continue;
                }
                writer.Output(ent, freeEnt);
                ent = c;
                if (freeEnt < maxMaxCode)
                    table[key] = freeEnt++;
            }
            writer.Output(ent, freeEnt);
            writer.Flush();
        }

        private sealed class CodeWriter
        {
            private readonly Stream _output;
            private readonly byte[] _buffer = new byte[MaxBits];
            private int _bits = 9;
            private int _maxCode = (1 << 9) - 1;
            private int _offset;

            public CodeWriter(Stream output) => _output = output;

            public void Output(int code, int freeEnt)
            {
                int bitPos = _offset;
                for (int i = 0; i < _bits; i++, bitPos++)
                {
                    if ((code >> i & 1) != 0)
                        _buffer[bitPos >> 3] |= (byte)(1 << (bitPos & 7));
                }
                _offset += _bits;
                if (_offset == _bits << 3)
                {
                    _output.Write(_buffer, 0, _bits);
                    Array.Clear(_buffer, 0, _buffer.Length);
                    _offset = 0;
                }
                if (freeEnt > _maxCode)
                {
                    if (_offset > 0)
                    {
                        _output.Write(_buffer, 0, _bits);
                        Array.Clear(_buffer, 0, _buffer.Length);
                    }
                    _offset = 0;
                    _bits++;
                    _maxCode = _bits == MaxBits ? 1 << MaxBits : (1 << _bits) - 1;
                }
            }

            public void Flush()
            {
                if (_offset > 0)
                    _output.Write(_buffer, 0, (_offset + 7) / 8);
                _output.Flush();
            }
        }
    }
}
