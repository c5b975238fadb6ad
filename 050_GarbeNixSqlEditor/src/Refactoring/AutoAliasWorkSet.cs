/*
 * Carries the aliased data store, the alias, the shared fix-up list and the text change into
 * AutoAliasHandler's static pre-recurse handler as the Recursor tag. That handler appends its
 * replacements to FixupList, which is the same list the caller later applies.
 */
namespace GarbeNix.SqlEditor.Refactoring {
    using GarbeNix.Common.Collections.Generic;
    using GarbeNix.SqlEditor.Tokenization.Stores;
    using ActiproSoftware.Text;
    using GarbeNix.SqlEditor.Refactoring.ChangeHandling;

    internal class AutoAliasWorkSet {
        public AutoAliasWorkSet(DataStore store, string alias, PairedList<TextSnapshotRange, string> fixupList, RefactoringTextChange change) {
            Store = store;
            Alias = alias;
            FixupList = fixupList;
            Change = change;
        }

        public DataStore Store { get; private set; }
        public string Alias { get; private set; }
        public PairedList<TextSnapshotRange, string> FixupList { get; private set; }
        public RefactoringTextChange Change { get; private set; }
    }
}
