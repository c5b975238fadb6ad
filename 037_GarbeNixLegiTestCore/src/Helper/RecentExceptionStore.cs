using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// The exception types picked most recently, newest first, kept in a text file (one assembly-qualified
    /// type name a line).
    /// </summary>
    public class RecentExceptionStore : IEnumerable<Type>
    {
        private const int MaximumCount = 20;
        private readonly string _filePath;
        private readonly List<Type> _types = new List<Type>();

        public RecentExceptionStore(string filePath)
        {
            _filePath = filePath;
        }

        /// <summary>Moves the type to the front of the list, dropping the oldest beyond the maximum.</summary>
        public void AddToList(Type type)
        {
            if (type == null)
            {
                return;
            }

            _types.Remove(type);
            _types.Insert(0, type);
            if (_types.Count > MaximumCount)
            {
                _types.RemoveRange(MaximumCount, _types.Count - MaximumCount);
            }
        }

        /// <summary>Reads the list from the file; names of types that no longer load are skipped.</summary>
        public void Load()
        {
            _types.Clear();
            if (!File.Exists(_filePath))
            {
                return;
            }

            foreach (var name in File.ReadAllLines(_filePath).Where(x => !string.IsNullOrWhiteSpace(x)))
            {
                var type = Type.GetType(name.Trim(), false);
                if (type != null && !_types.Contains(type))
                {
                    _types.Add(type);
                }
            }
        }

        public void Save()
        {
            var directory = Path.GetDirectoryName(_filePath);
            if (!string.IsNullOrEmpty(directory))
            {
                Directory.CreateDirectory(directory);
            }

            File.WriteAllLines(_filePath, _types.Select(x => x.AssemblyQualifiedName));
        }

        public IEnumerator<Type> GetEnumerator()
        {
            return _types.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
