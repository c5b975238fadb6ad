/*
 * Memoizes the latest result of a reader function, keyed by snapshot version number and caret
 * offset, and calls the reader again only when either key changes or nothing is cached.
 */
using System;
using ActiproSoftware.Text;

namespace GarbeNix.SqlEditor.Helper
{
    internal class SnapshotCache<T> where T : class
    {
        private readonly Func<ITextSnapshot, int, T> _reader;
        private T _data;
        private int _caretOffset = -1;
        private int _snapshotVersion = -1;

        public SnapshotCache(Func<ITextSnapshot, int, T> reader)
        {
            _reader = reader;
        }

        public T GetData(ITextSnapshot snapshot, int caretOffset)
        {
            // A null result never counts as cached, so a reader that returns null runs again on
            // every call.
            if (_data != null && caretOffset == _caretOffset && snapshot.Version.Number == _snapshotVersion)
                return _data;

            _data = _reader(snapshot, caretOffset);
            _caretOffset = caretOffset;
            _snapshotVersion = snapshot.Version.Number;

            return _data;
        }
    }
}
