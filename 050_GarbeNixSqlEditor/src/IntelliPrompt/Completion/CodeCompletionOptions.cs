/*
 * Carries the user-adjustable settings for completion and related editor analysis as plain get/set
 * properties. The constructor switches most features on and sets the two numeric defaults. The
 * seven flags it leaves alone, AlwaysQualifyColumns through SuggestKeywordsWhileTyping, keep the
 * bool default of false. A property added without a constructor line is therefore off by default.
 */
using GarbeNix.SqlEditor.Options;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    public class CodeCompletionOptions
    {
        public CodeCompletionOptions()
        {
            // Both numeric defaults are set in this constructor: 8 for SchemaCachingHoursLimit and
            // 450 for AutoQueryAnalysisDelayMilliseconds. Neither setter checks range, so zero or
            // negative values are stored as given.
            SchemaCachingHoursLimit = 8;
            SchemaCachingEnabled = true;
            AutoLoadDatabaseContents = true;
            AutoLoadLinkedServerContents = true;
            UseColumnNameBasedForeignKeyMatching = true;
            EnableRegionFolding = true;
            UseSynonymResolution = true;
            AutoQueryAnalysisDelayMilliseconds = 450;
            AutoRunQueryAnalysis = true;
            DefinitionCachingEnabled = true;
            CachingEnabled = true;
            ShowOnlyKeyExpansionsIfPresent = true;
            // Each options object gets its own RefactoringOptions, so two instances share
            // refactoring settings only if a caller assigns the same object. The setter also
            // accepts null.
            RefactoringOptions = new RefactoringOptions();
            QuickInfoEnabled = true;
            InsertIntoExpandColumnLists = true;
            UseClrMemberReflection = true;
            FunctionParameterAccelerationEnabled = true;
            AutoShowAutoLists = true;
            AutoShowMemberLists = true;
            AutoShowVariableLists = true;
            AutoShowParameterInfo = true;
            ColumnHeritageMarkersEnabled = true;
        }

        public bool AlwaysQualifyColumns { get; set; }
        public bool InsertIntoKeepIdentity { get; set; }
        public bool UseNolockForSelects { get; set; }
        public bool NolockBeforeCursor { get; set; }
        public bool ShowAllItemsForWordCompletion { get; set; }
        public bool OnlyDelimitWhenNecessary { get; set; }
        public bool SuggestKeywordsWhileTyping { get; set; }
        public bool ColumnHeritageMarkersEnabled { get; set; }
        public bool AutoShowParameterInfo { get; set; }
        public bool AutoShowVariableLists { get; set; }
        public bool AutoShowMemberLists { get; set; }
        public bool AutoShowAutoLists { get; set; }
        public bool FunctionParameterAccelerationEnabled { get; set; }
        public bool UseClrMemberReflection { get; set; }
        public bool InsertIntoExpandColumnLists { get; set; }
        public bool QuickInfoEnabled { get; set; }
        public RefactoringOptions RefactoringOptions { get; set; }
        public bool ShowOnlyKeyExpansionsIfPresent { get; set; }
        public bool CachingEnabled { get; set; }
        public bool DefinitionCachingEnabled { get; set; }
        public bool AutoRunQueryAnalysis { get; set; }
        public int AutoQueryAnalysisDelayMilliseconds { get; set; }
        public bool UseSynonymResolution { get; set; }
        public bool EnableRegionFolding { get; set; }
        public bool UseColumnNameBasedForeignKeyMatching { get; set; }
        public bool AutoLoadLinkedServerContents { get; set; }
        public bool AutoLoadDatabaseContents { get; set; }
        public bool SchemaCachingEnabled { get; set; }
        public int SchemaCachingHoursLimit { get; set; }
    }
}
