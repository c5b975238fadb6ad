// Stand-in for Chilkat.Zip and Chilkat.ZipEntry: builds, writes, opens, checks and extracts .zip archives
// through SharpZipLib (deflate, ZipCrypto and AES passwords).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using ICSharpCode.SharpZipLib.Zip;
using SzEntry = ICSharpCode.SharpZipLib.Zip.ZipEntry;

namespace Chilkat
{
    public class Zip : ChilkatBase
    {
        private readonly List<ZipEntry> _entries = new List<ZipEntry>();
        private string _zipPath;
        private ZipFile _openedZip;
        private int _level = 6;

        public int OemCodePage { get; set; }
        public string TempDir { get; set; } = Path.GetTempPath();
        public bool AutoTemp { get; set; }

        /// <summary>0 = ZipCrypto when a password is set; 4 = WinZip AES with EncryptKeyLength bits.</summary>
        public int Encryption { get; set; }
        /// <summary>AES key length in bits when Encryption is 4: 128, or 256 (192 is written as 256).</summary>
        public int EncryptKeyLength { get; set; } = 128;
        public bool PasswordProtect { get; set; }
        public string DecryptPassword { get; set; }
        public bool OverwriteExisting { get; set; } = true;

        private string _password;

        public int NumEntries => _entries.Count;

        public void SetPassword(string password) => _password = password;

        public void SetCompressionLevel(int level) => _level = Math.Max(0, Math.Min(9, level));

        internal ZipFile OpenedZip => _openedZip;

        private StringCodec Codec => OemCodePage > 0 ? StringCodec.FromCodePage(OemCodePage) : StringCodec.Default;

        /// <summary>Starts a new, empty archive that WriteZipAndClose will write to zipPath.</summary>
        public bool NewZip(string zipPath)
        {
            CloseZip();
            _zipPath = zipPath;
            string dir = Path.GetDirectoryName(Path.GetFullPath(zipPath));
            if (!Directory.Exists(dir))
                return Fail("NewZip", "The directory " + dir + " does not exist");
            return Succeed("NewZip");
        }

        private static void SplitPattern(string pattern, out string dir, out string mask)
        {
            int cut = Math.Max(pattern.LastIndexOf('\\'), pattern.LastIndexOf('/'));
            dir = cut < 0 ? "." : pattern.Substring(0, cut);
            mask = cut < 0 ? pattern : pattern.Substring(cut + 1);
            if (dir.Length == 0)
                dir = Path.GetPathRoot(pattern);
        }

        /// <summary>Adds the files that match "dir\mask", with their paths relative to dir; subfolders when recurse.</summary>
        public bool AppendFiles(string filePattern, bool recurse)
        {
            SplitPattern(filePattern, out string dir, out string mask);
            if (!Directory.Exists(dir))
                return Fail("AppendFiles", "The directory " + dir + " does not exist");
            var option = recurse ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;
            string root = Path.GetFullPath(dir).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            foreach (string file in Directory.GetFiles(dir, string.IsNullOrEmpty(mask) ? "*" : mask, option).OrderBy(f => f, StringComparer.Ordinal))
            {
                string relative = Path.GetFullPath(file).Substring(root.Length);
                _entries.Add(ZipEntry.FromFile(this, file, relative));
            }
            return Succeed("AppendFiles");
        }

        /// <summary>Adds one file, or a folder with everything below it, under its own name.</summary>
        public bool AppendOneFileOrDir(string fileOrDirPath, bool saveExtraPath)
        {
            string path = fileOrDirPath.TrimEnd('\\', '/');
            if (File.Exists(path))
            {
                string name = saveExtraPath ? path.TrimStart('\\', '/') : Path.GetFileName(path);
                _entries.Add(ZipEntry.FromFile(this, path, name));
                return Succeed("AppendOneFileOrDir");
            }
            if (Directory.Exists(path))
            {
                string full = Path.GetFullPath(path);
                string baseName = saveExtraPath ? full.TrimStart(Path.DirectorySeparatorChar) : Path.GetFileName(full);
                foreach (string file in Directory.GetFiles(full, "*", SearchOption.AllDirectories).OrderBy(f => f, StringComparer.Ordinal))
                    _entries.Add(ZipEntry.FromFile(this, file, baseName + "/" + file.Substring(full.Length + 1)));
                return Succeed("AppendOneFileOrDir");
            }
            return Fail("AppendOneFileOrDir", fileOrDirPath + " does not exist");
        }

        /// <summary>Adds an entry whose content is the given bytes.</summary>
        public ZipEntry AppendData(string fileName, byte[] data)
        {
            var entry = ZipEntry.FromData(this, fileName, data ?? new byte[0]);
            _entries.Add(entry);
            Succeed("AppendData");
            return entry;
        }

        public bool WriteZipAndClose()
        {
            if (string.IsNullOrEmpty(_zipPath))
                return Fail("WriteZipAndClose", "No zip file was started with NewZip");
            try
            {
                string temp = _zipPath + ".tmp";
                using (var output = File.Create(temp))
                    WriteArchive(output);
                CloseZip();
                if (File.Exists(_zipPath))
                    File.Delete(_zipPath);
                File.Move(temp, _zipPath);
                _entries.Clear();
                return Succeed("WriteZipAndClose");
            }
            catch (Exception ex)
            {
                return Fail("WriteZipAndClose", ex);
            }
        }

        public byte[] WriteToMemory()
        {
            try
            {
                using (var output = new MemoryStream())
                {
                    WriteArchive(output);
                    Succeed("WriteToMemory");
                    return output.ToArray();
                }
            }
            catch (Exception ex)
            {
                Fail("WriteToMemory", ex);
                return null;
            }
        }

        /// <summary>Self-extracting executables need the maker's native extractor stub, which this stand-in has not got.</summary>
        public bool WriteExe(string exePath) =>
            Fail("WriteExe", "Self-extracting executables cannot be created: no extractor stub is available");

        private void WriteArchive(Stream output)
        {
            using (var zip = new ZipOutputStream(output, Codec) { IsStreamOwner = false })
            {
                zip.SetLevel(_level);
                bool encrypt = PasswordProtect && !string.IsNullOrEmpty(_password);
                if (encrypt)
                    zip.Password = _password;
                var buffer = new byte[81920];
                foreach (var entry in _entries)
                {
                    var target = new SzEntry(SzEntry.CleanName(entry.FileName)) { DateTime = entry.FileDateTime };
                    if (encrypt && Encryption == 4)
                        target.AESKeySize = EncryptKeyLength == 128 ? 128 : 256;
                    zip.PutNextEntry(target);
                    using (var source = entry.OpenSource())
                    {
                        int read;
                        while ((read = source.Read(buffer, 0, buffer.Length)) > 0)
                            zip.Write(buffer, 0, read);
                    }
                    zip.CloseEntry();
                }
                zip.Finish();
            }
        }

        /// <summary>Opens an existing archive; its entries become available through GetEntryByIndex.</summary>
        public bool OpenZip(string zipPath)
        {
            CloseZip();
            try
            {
                _openedZip = new ZipFile(File.OpenRead(zipPath), false, Codec);
                _zipPath = zipPath;
                for (int i = 0; i < _openedZip.Count; i++)
                    _entries.Add(ZipEntry.FromArchive(this, _openedZip[i]));
                return Succeed("OpenZip");
            }
            catch (Exception ex)
            {
                CloseZip();
                return Fail("OpenZip", ex);
            }
        }

        public ZipEntry GetEntryByIndex(int index) => index >= 0 && index < _entries.Count ? _entries[index] : null;

        /// <summary>True when every encrypted entry of the opened archive reads back with DecryptPassword.</summary>
        public bool VerifyPassword()
        {
            if (_openedZip == null)
                return Fail("VerifyPassword", "No zip is open");
            _openedZip.Password = DecryptPassword;
            try
            {
                var buffer = new byte[81920];
                foreach (SzEntry entry in _openedZip)
                {
                    if (!entry.IsFile || !entry.IsCrypted)
                        continue;
                    using (var stream = _openedZip.GetInputStream(entry))
                        while (stream.Read(buffer, 0, buffer.Length) > 0) { }
                }
                return Succeed("VerifyPassword");
            }
            catch (Exception ex)
            {
                return Fail("VerifyPassword", ex);
            }
        }

        internal bool ExtractEntry(ZipEntry entry, string directory)
        {
            try
            {
                string root = Path.GetFullPath(directory).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
                string relative = entry.FileName.Replace('\\', '/').Replace('/', Path.DirectorySeparatorChar);
                string target = Path.GetFullPath(Path.Combine(root, relative));
                if (!target.StartsWith(root, StringComparison.Ordinal))
                    return Fail("Extract", "The entry " + entry.FileName + " points outside " + directory);
                if (entry.IsDirectory)
                {
                    Directory.CreateDirectory(target);
                    return Succeed("Extract");
                }
                if (File.Exists(target) && !OverwriteExisting)
                    return Fail("Extract", target + " already exists");
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                using (var source = entry.OpenSource())
                using (var output = File.Create(target))
                    source.CopyTo(output);
                File.SetLastWriteTime(target, entry.FileDateTime);
                return Succeed("Extract");
            }
            catch (Exception ex)
            {
                return Fail("Extract", ex);
            }
        }

        internal Stream OpenArchiveEntry(SzEntry entry)
        {
            _openedZip.Password = string.IsNullOrEmpty(DecryptPassword) ? null : DecryptPassword;
            return _openedZip.GetInputStream(entry);
        }

        public void CloseZip()
        {
            _entries.Clear();
            if (_openedZip != null)
            {
                _openedZip.Close();
                _openedZip = null;
            }
        }

        public override void Dispose() => CloseZip();
    }

    public class ZipEntry
    {
        private Zip _owner;
        private string _sourceFile;
        private byte[] _data;
        private SzEntry _archiveEntry;

        public string FileName { get; set; }
        public DateTime FileDateTime { get; set; } = DateTime.Now;
        public bool IsDirectory => _archiveEntry != null && _archiveEntry.IsDirectory;

        internal static ZipEntry FromFile(Zip owner, string path, string name) =>
            new ZipEntry { _owner = owner, _sourceFile = path, FileName = name.Replace('\\', '/'), FileDateTime = File.GetLastWriteTime(path) };

        internal static ZipEntry FromData(Zip owner, string name, byte[] data) =>
            new ZipEntry { _owner = owner, _data = data, FileName = name.Replace('\\', '/') };

        internal static ZipEntry FromArchive(Zip owner, SzEntry entry) =>
            new ZipEntry { _owner = owner, _archiveEntry = entry, FileName = entry.Name, FileDateTime = entry.DateTime };

        internal Stream OpenSource()
        {
            if (_sourceFile != null)
                return File.OpenRead(_sourceFile);
            if (_data != null)
                return new MemoryStream(_data, false);
            return _owner.OpenArchiveEntry(_archiveEntry);
        }

        /// <summary>Writes this entry below dirPath, keeping its relative path.</summary>
        public bool Extract(string dirPath) => _owner.ExtractEntry(this, dirPath);
    }
}
