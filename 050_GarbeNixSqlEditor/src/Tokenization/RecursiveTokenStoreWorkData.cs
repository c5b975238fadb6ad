/*
 * Carries the state shared during token work for one caret offset: the snapshot and schema broker,
 * temp table declarations, unresolved columns, and CTE names, references and stores. The batch's
 * pre-parsed tokens and the variable list are built on first access and cached. Variables reads
 * BatchStartTokens, so asking for variables also parses the batch.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.SqlEditor.SchemaHandling;
using ActiproSoftware.Text;
using GarbeNix.SqlEditor.Tokenization.Stores;
using GarbeNix.SqlEditor.Tokenization.Entities;

namespace GarbeNix.SqlEditor.Tokenization
{
    internal class RecursiveTokenStoreWorkData
    {
        /// <summary>
        /// The caret offset, used only to locate the batch when BatchStartTokens is first read.
        /// </summary>
        private readonly int _offset;
        private List<EntityDeclaration> _variableDeclarationList;
        private PreParsedTokenStore _batchStartTokens;

        public RecursiveTokenStoreWorkData(ITextSnapshot snapshot, ISchemaBroker broker, int offset, IEnumerable<TabularEntity> getTableVariableDefinitions)
        {
            // A null snapshot, broker or definitions sequence throws; every collection starts
            // empty except the temp table list.
            if (snapshot == null) throw new ArgumentNullException("snapshot");
            if (broker == null) throw new ArgumentNullException("broker");
            if (getTableVariableDefinitions == null) throw new ArgumentNullException("getTableVariableDefinitions");

            _offset = offset;
            Snapshot = snapshot;
            Broker = broker;
            // The sequence is enumerated once into a new list.
            TempTableDeclarationList = getTableVariableDefinitions.ToList();
            UnresolvedColumns = new List<DataStoreColumn>();

            // CTE names compare ignoring case, so "Cte1" and "CTE1" are one entry.
            CteNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            CteReferences = new List<CteReference>();
            CteStores = new List<RecursiveTokenStore>();
        }

        public PreParsedTokenStore BatchStartTokens
        {
            // Parsed from the snapshot at _offset on first read, then reused for every later read.
            get { return _batchStartTokens ?? (_batchStartTokens = PreParsedTokenStore.GetBatchFromDocumentOffset(Snapshot, _offset)); }
        }

        public ITextSnapshot Snapshot { get; private set; }

        public ISchemaBroker Broker { get; private set; }
      
        public IList<TabularEntity> TempTableDeclarationList { get; private set; }
        
        public IList<DataStoreColumn> UnresolvedColumns { get; private set; }

        public IList<CteReference> CteReferences { get; private set; }

        public ISet<string> CteNames { get; private set; }

        public IList<RecursiveTokenStore> CteStores { get; private set; }

        public IList<EntityDeclaration> Variables
        {
            get { return _variableDeclarationList ?? (_variableDeclarationList = VariableFinder.GetVariableListFromPreParsedTokenStore(Snapshot, Broker, BatchStartTokens)); }
        }
    }
}
