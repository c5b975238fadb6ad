// Stands in for the enumerations
// of Analysis Services Tabular Object Model (Microsoft.AnalysisServices.Tabular): the members that the SSAS providers' extractors read.

namespace Microsoft.AnalysisServices.Tabular
{
    public enum AggregateFunction
    {
    }

    public enum Alignment
    {
    }

    public enum ColumnType
    {
    }

    public enum CrossFilteringBehavior
    {
    }

    public enum DataSourceType
    {
    }

    public enum DataType
    {
    }

    public enum DataViewType
    {
    }

    public enum DatasourceIsolation
    {
    }

    public enum DateTimeRelationshipBehavior
    {
    }

    public enum ExpressionKind
    {
    }

    public enum ImpersonationMode
    {
    }

    public enum ModeType
    {
    }

    public enum ObjectState
    {
    }

    public enum ObjectType
    {
        Model,
        DataSource,
        Table,
        Column,
        Measure,
        Hierarchy,
        Level,
        Partition,
        Perspective,
        Relationship,
        Role,
        RoleMembership,
        TablePermission,
        ColumnPermission,
        Culture,
        LinguisticMetadata,
        Annotation,
        KPI,
        PerspectiveTable,
        PerspectiveColumn,
        PerspectiveHierarchy,
        PerspectiveMeasure,
        ObjectTranslation,
        Variation,
        Expression,
        DetailRowsDefinition,
        AttributeHierarchy,
    }

    public enum PartitionSourceType
    {
    }

    public enum RelationshipEndCardinality
    {
    }

    public enum RelationshipType
    {
    }

    public enum RoleMemberType
    {
    }
}
