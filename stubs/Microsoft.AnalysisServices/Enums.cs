// Stands in for the enumerations
// of Analysis Services AMO (Microsoft.AnalysisServices): the members that the SSAS providers' extractors read.

namespace Microsoft.AnalysisServices
{
    public enum ActionInvocation
    {
    }

    public enum ActionTargetType
    {
    }

    public enum ActionType
    {
    }

    public enum ActiveState
    {
    }

    public enum AggregationFunction
    {
    }

    public enum AggregationUsage
    {
    }

    public enum Alignment
    {
    }

    public enum AttributeBindingType
    {
    }

    public enum Cardinality
    {
    }

    public enum ContextualNameRule
    {
    }

    public enum CrossFilterDirection
    {
    }

    public enum DataAggregationMode
    {
    }

    public enum DataEmbeddingStyle
    {
    }

    public enum DefaultAggregateFunction
    {
    }

    public enum DefinitionType
    {
    }

    public enum DimensionStorageMode
    {
    }

    public enum DimensionType
    {
    }

    public enum DirectQueryMode
    {
    }

    public enum ErrorOption
    {
    }

    public enum FiscalYearName
    {
    }

    public enum HierarchyUniqueNameStyle
    {
    }

    public enum ImpersonationInfoSecurity
    {
    }

    public enum ImpersonationMode
    {
    }

    public enum KeyErrorAction
    {
    }

    public enum KeyErrorLimitAction
    {
    }

    public enum MdxMissingMemberMode
    {
    }

    public enum MeasureDataType
    {
    }

    public enum MeasureGroupType
    {
    }

    public enum MemberUniqueNameStyle
    {
    }

    public enum OptimizationType
    {
    }

    public enum Optionality
    {
    }

    public enum OverrideBehavior
    {
    }

    public enum PersistenceType
    {
    }

    public enum ProactiveCachingAggregationStorage
    {
    }

    public enum ProactiveCachingOnlineMode
    {
    }

    public enum ProcessingGroup
    {
    }

    public enum ProcessingMode
    {
    }

    public enum ProcessingRecommendation
    {
    }

    public enum ProcessingState
    {
    }

    public enum ReadAccess
    {
    }

    public enum ReadDefinitionAccess
    {
    }

    public enum RefreshPolicy
    {
    }

    public enum RelationshipType
    {
    }

    public enum ReportingWeekToMonthPattern
    {
    }

    public enum ScriptCacheProcessingMode
    {
    }

    public enum ScriptErrorHandlingMode
    {
    }

    public enum ServerEdition
    {
    }

    public enum ServerMode
    {
    }

    public enum ServerPropertyCategory
    {
    }

    public enum SortDirection
    {
    }

    public enum StorageMode
    {
    }

    public enum TraceColumn
    {
    }

    public enum TraceEventClass
    {
    }

    public enum UnknownMemberBehavior
    {
    }

    public enum WriteAccess
    {
    }
}
