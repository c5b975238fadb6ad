// Stands in for the typed child collections (Add, Find, FindByName, indexers, Count, enumeration)
// of Analysis Services AMO (Microsoft.AnalysisServices): the members that the SSAS providers' extractors read.
using System;

namespace Microsoft.AnalysisServices
{
    public class AccountCollection : ModelComponentCollection<Account>
    {
        public AccountCollection(ModelComponent parent) : base(parent) { }
    }

    public class ActionCollection : ModelComponentCollection<Action>
    {
        public ActionCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationAttributeCollection : ModelComponentCollection<AggregationAttribute>
    {
        public AggregationAttributeCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationCollection : ModelComponentCollection<Aggregation>
    {
        public AggregationCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationDesignAttributeCollection : ModelComponentCollection<AggregationDesignAttribute>
    {
        public AggregationDesignAttributeCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationDesignCollection : ModelComponentCollection<AggregationDesign>
    {
        public AggregationDesignCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationDesignDimensionCollection : ModelComponentCollection<AggregationDesignDimension>
    {
        public AggregationDesignDimensionCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationDimensionCollection : ModelComponentCollection<AggregationDimension>
    {
        public AggregationDimensionCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationInstanceAttributeCollection : ModelComponentCollection<AggregationInstanceAttribute>
    {
        public AggregationInstanceAttributeCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationInstanceCollection : ModelComponentCollection<AggregationInstance>
    {
        public AggregationInstanceCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationInstanceDimensionCollection : ModelComponentCollection<AggregationInstanceDimension>
    {
        public AggregationInstanceDimensionCollection(ModelComponent parent) : base(parent) { }
    }

    public class AggregationInstanceMeasureCollection : ModelComponentCollection<AggregationInstanceMeasure>
    {
        public AggregationInstanceMeasureCollection(ModelComponent parent) : base(parent) { }
    }

    public class AlgorithmParameterCollection : ModelComponentCollection<AlgorithmParameter>
    {
        public AlgorithmParameterCollection(ModelComponent parent) : base(parent) { }
    }

    public class AssemblyCollection : ModelComponentCollection<ModelComponent>
    {
        public AssemblyCollection(ModelComponent parent) : base(parent) { }
    }

    public class AttributePermissionCollection : ModelComponentCollection<AttributePermission>
    {
        public AttributePermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class AttributeRelationshipCollection : ModelComponentCollection<AttributeRelationship>
    {
        public AttributeRelationshipCollection(ModelComponent parent) : base(parent) { }
    }

    public class AttributeTranslationCollection : ModelComponentCollection<AttributeTranslation>
    {
        public AttributeTranslationCollection(ModelComponent parent) : base(parent) { }
    }

    public class CalculationPropertyCollection : ModelComponentCollection<CalculationProperty>
    {
        public CalculationPropertyCollection(ModelComponent parent) : base(parent) { }
    }

    public class CellPermissionCollection : ModelComponentCollection<CellPermission>
    {
        public CellPermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class CommandCollection : ModelComponentCollection<Command>
    {
        public CommandCollection(ModelComponent parent) : base(parent) { }
    }

    public class CubeAttributeCollection : ModelComponentCollection<CubeAttribute>
    {
        public CubeAttributeCollection(ModelComponent parent) : base(parent) { }
    }

    public class CubeCollection : ModelComponentCollection<Cube>
    {
        public CubeCollection(ModelComponent parent) : base(parent) { }
    }

    public class CubeDimensionCollection : ModelComponentCollection<CubeDimension>
    {
        public CubeDimensionCollection(ModelComponent parent) : base(parent) { }
    }

    public class CubeDimensionPermissionCollection : ModelComponentCollection<CubeDimensionPermission>
    {
        public CubeDimensionPermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class CubeHierarchyCollection : ModelComponentCollection<CubeHierarchy>
    {
        public CubeHierarchyCollection(ModelComponent parent) : base(parent) { }
    }

    public class CubePermissionCollection : ModelComponentCollection<CubePermission>
    {
        public CubePermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class DataItemCollection : ModelComponentCollection<DataItem>
    {
        public DataItemCollection(ModelComponent parent) : base(parent) { }
    }

    public class DataSourceCollection : ModelComponentCollection<DataSource>
    {
        public DataSourceCollection(ModelComponent parent) : base(parent) { }
    }

    public class DataSourcePermissionCollection : ModelComponentCollection<DataSourcePermission>
    {
        public DataSourcePermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class DataSourceViewCollection : ModelComponentCollection<DataSourceView>
    {
        public DataSourceViewCollection(ModelComponent parent) : base(parent) { }
    }

    public class DatabaseCollection : ModelComponentCollection<Database>
    {
        public DatabaseCollection(ModelComponent parent) : base(parent) { }
    }

    public class DatabasePermissionCollection : ModelComponentCollection<DatabasePermission>
    {
        public DatabasePermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class DimensionAttributeCollection : ModelComponentCollection<DimensionAttribute>
    {
        public DimensionAttributeCollection(ModelComponent parent) : base(parent) { }
    }

    public class DimensionCollection : ModelComponentCollection<Dimension>
    {
        public DimensionCollection(ModelComponent parent) : base(parent) { }
    }

    public class DimensionPermissionCollection : ModelComponentCollection<DimensionPermission>
    {
        public DimensionPermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class DismissedValidationResultCollection : ModelComponentCollection<ModelComponent>
    {
        public DismissedValidationResultCollection(ModelComponent parent) : base(parent) { }
    }

    public class DismissedValidationRuleCollection : ModelComponentCollection<ModelComponent>
    {
        public DismissedValidationRuleCollection(ModelComponent parent) : base(parent) { }
    }

    public class ExternalRoleMemberCollection : ModelComponentCollection<ExternalRoleMember>
    {
        public ExternalRoleMemberCollection(ModelComponent parent) : base(parent) { }
    }

    public class GroupCollection : ModelComponentCollection<Group>
    {
        public GroupCollection(ModelComponent parent) : base(parent) { }
    }

    public class HierarchyCollection : ModelComponentCollection<Hierarchy>
    {
        public HierarchyCollection(ModelComponent parent) : base(parent) { }
    }

    public class IncrementalProcessingNotificationCollection : ModelComponentCollection<IncrementalProcessingNotification>
    {
        public IncrementalProcessingNotificationCollection(ModelComponent parent) : base(parent) { }
    }

    public class KpiCollection : ModelComponentCollection<Kpi>
    {
        public KpiCollection(ModelComponent parent) : base(parent) { }
    }

    public class LevelCollection : ModelComponentCollection<Level>
    {
        public LevelCollection(ModelComponent parent) : base(parent) { }
    }

    public class MdxScriptCollection : ModelComponentCollection<MdxScript>
    {
        public MdxScriptCollection(ModelComponent parent) : base(parent) { }
    }

    public class MeasureCollection : ModelComponentCollection<Measure>
    {
        public MeasureCollection(ModelComponent parent) : base(parent) { }
    }

    public class MeasureGroupCollection : ModelComponentCollection<MeasureGroup>
    {
        public MeasureGroupCollection(ModelComponent parent) : base(parent) { }
    }

    public class MeasureGroupDimensionCollection : ModelComponentCollection<MeasureGroupDimension>
    {
        public MeasureGroupDimensionCollection(ModelComponent parent) : base(parent) { }
    }

    public class MiningModelCollection : ModelComponentCollection<MiningModel>
    {
        public MiningModelCollection(ModelComponent parent) : base(parent) { }
    }

    public class MiningModelColumnCollection : ModelComponentCollection<MiningModelColumn>
    {
        public MiningModelColumnCollection(ModelComponent parent) : base(parent) { }
    }

    public class MiningModelPermissionCollection : ModelComponentCollection<MiningModelPermission>
    {
        public MiningModelPermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class MiningStructureCollection : ModelComponentCollection<MiningStructure>
    {
        public MiningStructureCollection(ModelComponent parent) : base(parent) { }
    }

    public class MiningStructureColumnCollection : ModelComponentCollection<MiningStructureColumn>
    {
        public MiningStructureColumnCollection(ModelComponent parent) : base(parent) { }
    }

    public class MiningStructurePermissionCollection : ModelComponentCollection<MiningStructurePermission>
    {
        public MiningStructurePermissionCollection(ModelComponent parent) : base(parent) { }
    }

    public class PartitionCollection : ModelComponentCollection<Partition>
    {
        public PartitionCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveActionCollection : ModelComponentCollection<PerspectiveAction>
    {
        public PerspectiveActionCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveAttributeCollection : ModelComponentCollection<PerspectiveAttribute>
    {
        public PerspectiveAttributeCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveCalculationCollection : ModelComponentCollection<PerspectiveCalculation>
    {
        public PerspectiveCalculationCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveCollection : ModelComponentCollection<Perspective>
    {
        public PerspectiveCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveDimensionCollection : ModelComponentCollection<PerspectiveDimension>
    {
        public PerspectiveDimensionCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveHierarchyCollection : ModelComponentCollection<PerspectiveHierarchy>
    {
        public PerspectiveHierarchyCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveKpiCollection : ModelComponentCollection<PerspectiveKpi>
    {
        public PerspectiveKpiCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveMeasureCollection : ModelComponentCollection<PerspectiveMeasure>
    {
        public PerspectiveMeasureCollection(ModelComponent parent) : base(parent) { }
    }

    public class PerspectiveMeasureGroupCollection : ModelComponentCollection<PerspectiveMeasureGroup>
    {
        public PerspectiveMeasureGroupCollection(ModelComponent parent) : base(parent) { }
    }

    public class QueryNotificationCollection : ModelComponentCollection<QueryNotification>
    {
        public QueryNotificationCollection(ModelComponent parent) : base(parent) { }
    }

    public class RelationshipCollection : ModelComponentCollection<Relationship>
    {
        public RelationshipCollection(ModelComponent parent) : base(parent) { }
    }

    public class RelationshipEndAttributeCollection : ModelComponentCollection<RelationshipEndAttribute>
    {
        public RelationshipEndAttributeCollection(ModelComponent parent) : base(parent) { }
    }

    public class RoleCollection : ModelComponentCollection<Role>
    {
        public RoleCollection(ModelComponent parent) : base(parent) { }
    }

    public class RoleMemberCollection : ModelComponentCollection<RoleMember>
    {
        public RoleMemberCollection(ModelComponent parent) : base(parent) { }
    }

    public class ServerPropertyCollection : ModelComponentCollection<ServerProperty>
    {
        public ServerPropertyCollection(ModelComponent parent) : base(parent) { }
    }

    public class TableNotificationCollection : ModelComponentCollection<TableNotification>
    {
        public TableNotificationCollection(ModelComponent parent) : base(parent) { }
    }

    public class TraceCollection : ModelComponentCollection<Trace>
    {
        public TraceCollection(ModelComponent parent) : base(parent) { }
    }

    public class TraceEventCollection : ModelComponentCollection<TraceEvent>
    {
        public TraceEventCollection(ModelComponent parent) : base(parent) { }
    }

    public class TranslationCollection : ModelComponentCollection<Translation>
    {
        public TranslationCollection(ModelComponent parent) : base(parent) { }
    }
}
