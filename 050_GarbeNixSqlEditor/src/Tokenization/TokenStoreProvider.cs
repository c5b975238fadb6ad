/*
 * Hands out token stores for a cursor offset, taken either from an editor's current snapshot or
 * from one fixed snapshot, and builds them through two SnapshotCache instances. GetTokenStore
 * yields a RecursiveTokenStore initialized with the schema broker. CursorToBatchStartTokens yields
 * a pre-parsed store from the batch-start factory.
 */
using System;
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.Helper;
using GarbeNix.SqlEditor.SchemaHandling;

namespace GarbeNix.SqlEditor.Tokenization
{
    internal class TokenStoreProvider : ITokenStoreProvider
    {
        private readonly Func<ITextSnapshot> _snapshot;
        private readonly ISchemaBroker _broker;

        private readonly SnapshotCache<RecursiveTokenStore> _cachedStore;

        private readonly SnapshotCache<PreParsedTokenStore> _preParsedBatchStartStoreCache =
            new SnapshotCache<PreParsedTokenStore>(_createPreParsedBatchStartStore);

        public TokenStoreProvider(ISqlEditor editor)
        {
            if (editor == null)
                throw new ArgumentNullException("editor");
            // The snapshot is read on every request, so later calls see the editor's latest
            // snapshot rather than the one present at construction.
            _snapshot = () => editor.CurrentSnapshot;
            _broker = editor.Broker;

            // This cache is set in the constructor because CreateTokenStore is an instance method,
            // which a field initializer may not reference. The batch-start cache can be created
            // inline because its factory is static.
            _cachedStore = new SnapshotCache<RecursiveTokenStore>(CreateTokenStore);
        }

        public TokenStoreProvider(ITextSnapshot snapshot, ISchemaBroker broker)
        {
            if (snapshot == null)
                throw new ArgumentNullException("snapshot");

            if (broker == null)
                throw new ArgumentNullException("broker");

            _snapshot = () => snapshot;
            _broker = broker;
            _cachedStore = new SnapshotCache<RecursiveTokenStore>(CreateTokenStore);
        }

        public RecursiveTokenStore GetTokenStore(int offset)
        {
            return _cachedStore.GetData(_snapshot(), offset);
        }

        private static PreParsedTokenStore _createPreParsedBatchStartStore(ITextSnapshot snapshot, int caretOffset)
        {
            return PreParsedTokenStoreFactory.CreatePreParsedBatchStartStore(snapshot, caretOffset);
        }

        public PreParsedTokenStore CursorToBatchStartTokens(int offset)
        {
            return _preParsedBatchStartStoreCache.GetData(_snapshot(), offset);
        }

        private RecursiveTokenStore CreateTokenStore(ITextSnapshot snapshot, int offset)
        {
            var store = new PreParsedTokenStore(CursorReferencedTokenStoreFactory.Create(snapshot, offset));
            // An empty store starts its range at 0; otherwise the range starts at the first token.
            // For example, a first token at offset 120 and a cursor at 180 give the range 120 to
            // 180.
            var start = store.Count > 0 ? store[0].Range.StartOffset : 0;

            var recursiveTokenStore = new RecursiveTokenStore(store, null, new TextRange(start, offset));
            recursiveTokenStore.InitializeDataStorageObjects(_broker,offset,snapshot);
            return recursiveTokenStore;
        }
    }
}
