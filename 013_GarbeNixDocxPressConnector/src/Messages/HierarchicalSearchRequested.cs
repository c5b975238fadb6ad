/*
 * Message carrying the search terms for a hierarchical search; the constructor rejects null, so
 * receivers can enumerate SearchTerms without a null check.
 */
using System;
using System.Collections.Generic;

using GarbeNix.DocxPressConnector.TransferObjects;

namespace GarbeNix.DocxPressConnector.Messages
{
    public class HierarchicalSearchRequested
    {
        public HierarchicalSearchRequested(IEnumerable<SearchTermModel> searchTerms)
        {
            if (searchTerms == null)
            {
                throw new ArgumentNullException("searchTerms");
            }

            this.SearchTerms = searchTerms;
        }

        public IEnumerable<SearchTermModel> SearchTerms { get; private set; }
    }
}
