// Stands in for the object model classes (named objects and their properties, parents and child collections)
// of Analysis Services Tabular Object Model (Microsoft.AnalysisServices.Tabular): the members that the SSAS providers' extractors read.
using System;
using System.Linq;

namespace Microsoft.AnalysisServices.Tabular
{
    public class Annotation : NamedMetadataObject
    {
        public DateTime ModifiedTime { get; set; }
        public string Value { get; set; }
    }

    public class AttributeHierarchy : MetadataObject
    {
        private AttributeHierarchyAnnotationCollection _annotations;
        public AttributeHierarchyAnnotationCollection Annotations => _annotations ?? (_annotations = new AttributeHierarchyAnnotationCollection(this));
        private Column _column;
        public Column Column { get => _column ?? FindAncestor<Column>(); set => _column = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        public DateTime RefreshedTime { get; set; }
        public ObjectState State { get; set; }
    }

    public class CalculatedColumn : Column
    {
        public string Expression { get; set; }
        public bool IsDataTypeInferred { get; set; }
    }

    public class CalculatedPartitionSource : PartitionSource
    {
        public string Expression { get; set; }
    }

    public class CalculatedTableColumn : Column
    {
        private Column _columnOrigin;
        public Column ColumnOrigin { get => _columnOrigin; set => _columnOrigin = Adopt(value); }
        public bool IsDataTypeInferred { get; set; }
        public bool IsNameInferred { get; set; }
        public string SourceColumn { get; set; }
    }

    public class Column : NamedMetadataObject
    {
        public Alignment Alignment { get; set; }
        private ColumnAnnotationCollection _annotations;
        public ColumnAnnotationCollection Annotations => _annotations ?? (_annotations = new ColumnAnnotationCollection(this));
        private AttributeHierarchy _attributeHierarchy;
        public AttributeHierarchy AttributeHierarchy { get => _attributeHierarchy; set => _attributeHierarchy = Adopt(value); }
        public string DataCategory { get; set; }
        public DataType DataType { get; set; }
        public string Description { get; set; }
        public int DisplayOrdinal { get; set; }
        public string ErrorMessage { get; set; }
        public string FormatString { get; set; }
        public bool IsAvailableInMDX { get; set; }
        public bool IsDefaultImage { get; set; }
        public bool IsDefaultLabel { get; set; }
        public bool IsHidden { get; set; }
        public bool IsKey { get; set; }
        public bool IsNullable { get; set; }
        public bool IsUnique { get; set; }
        public bool KeepUniqueRows { get; set; }
        public DateTime ModifiedTime { get; set; }
        public DateTime RefreshedTime { get; set; }
        private Column _sortByColumn;
        public Column SortByColumn { get => _sortByColumn; set => _sortByColumn = Adopt(value); }
        public string SourceProviderType { get; set; }
        public ObjectState State { get; set; }
        public DateTime StructureModifiedTime { get; set; }
        public AggregateFunction SummarizeBy { get; set; }
        private Table _table;
        public Table Table { get => _table ?? FindAncestor<Table>(); set => _table = Adopt(value); }
        public int TableDetailPosition { get; set; }
        public ColumnType Type { get; set; }
    }

    public class ColumnPermission : NamedMetadataObject
    {
        private ColumnPermissionAnnotationCollection _annotations;
        public ColumnPermissionAnnotationCollection Annotations => _annotations ?? (_annotations = new ColumnPermissionAnnotationCollection(this));
        private Column _column;
        public Column Column { get => _column ?? FindAncestor<Column>(); set => _column = Adopt(value); }
        public string MetadataPermission { get; set; }
        private Model _model;
        public Model Model { get => _model ?? FindAncestor<Model>(); set => _model = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        private TablePermission _tablePermission;
        public TablePermission TablePermission { get => _tablePermission ?? FindAncestor<TablePermission>(); set => _tablePermission = Adopt(value); }
    }

    public class Culture : NamedMetadataObject
    {
        private CultureAnnotationCollection _annotations;
        public CultureAnnotationCollection Annotations => _annotations ?? (_annotations = new CultureAnnotationCollection(this));
        private LinguisticMetadata _linguisticMetadata;
        public LinguisticMetadata LinguisticMetadata { get => _linguisticMetadata; set => _linguisticMetadata = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        private ObjectTranslationCollection _objectTranslations;
        public ObjectTranslationCollection ObjectTranslations => _objectTranslations ?? (_objectTranslations = new ObjectTranslationCollection(this));
        public DateTime StructureModifiedTime { get; set; }
    }

    public class DataColumn : Column
    {
        public string SourceColumn { get; set; }
    }

    public class DataSource : NamedMetadataObject
    {
        private DataSourceAnnotationCollection _annotations;
        public DataSourceAnnotationCollection Annotations => _annotations ?? (_annotations = new DataSourceAnnotationCollection(this));
        public string Description { get; set; }
        public DateTime ModifiedTime { get; set; }
        public DataSourceType Type { get; set; }
    }

    public class DetailRowsDefinition : MetadataObject
    {
        public string ErrorMessage { get; set; }
        public string Expression { get; set; }
        private Model _model;
        public Model Model { get => _model ?? FindAncestor<Model>(); set => _model = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        private MetadataObject _object;
        public MetadataObject Object { get => _object; set => _object = Adopt(value); }
        public ObjectState State { get; set; }
    }

    public class ExternalModelRoleMember : ModelRoleMember
    {
        public string IdentityProvider { get; set; }
        public RoleMemberType MemberType { get; set; }
    }

    public class Hierarchy : NamedMetadataObject
    {
        private HierarchyAnnotationCollection _annotations;
        public HierarchyAnnotationCollection Annotations => _annotations ?? (_annotations = new HierarchyAnnotationCollection(this));
        public string Description { get; set; }
        public bool IsHidden { get; set; }
        private LevelCollection _levels;
        public LevelCollection Levels => _levels ?? (_levels = new LevelCollection(this));
        public DateTime ModifiedTime { get; set; }
        public DateTime RefreshedTime { get; set; }
        public ObjectState State { get; set; }
        public DateTime StructureModifiedTime { get; set; }
        private Table _table;
        public Table Table { get => _table ?? FindAncestor<Table>(); set => _table = Adopt(value); }
    }

    public class KPI : MetadataObject
    {
        private KPIAnnotationCollection _annotations;
        public KPIAnnotationCollection Annotations => _annotations ?? (_annotations = new KPIAnnotationCollection(this));
        public string Description { get; set; }
        private Measure _measure;
        public Measure Measure { get => _measure ?? FindAncestor<Measure>(); set => _measure = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        public string StatusDescription { get; set; }
        public string StatusExpression { get; set; }
        public string StatusGraphic { get; set; }
        public string TargetDescription { get; set; }
        public string TargetExpression { get; set; }
        public string TargetFormatString { get; set; }
        public string TrendDescription { get; set; }
        public string TrendExpression { get; set; }
        public string TrendGraphic { get; set; }
    }

    public class Level : NamedMetadataObject
    {
        private LevelAnnotationCollection _annotations;
        public LevelAnnotationCollection Annotations => _annotations ?? (_annotations = new LevelAnnotationCollection(this));
        private Column _column;
        public Column Column { get => _column ?? FindAncestor<Column>(); set => _column = Adopt(value); }
        public string Description { get; set; }
        private Hierarchy _hierarchy;
        public Hierarchy Hierarchy { get => _hierarchy ?? FindAncestor<Hierarchy>(); set => _hierarchy = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        public int Ordinal { get; set; }
    }

    public class LinguisticMetadata : MetadataObject
    {
        private LinguisticMetadataAnnotationCollection _annotations;
        public LinguisticMetadataAnnotationCollection Annotations => _annotations ?? (_annotations = new LinguisticMetadataAnnotationCollection(this));
        public string Content { get; set; }
        private Culture _culture;
        public Culture Culture { get => _culture ?? FindAncestor<Culture>(); set => _culture = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
    }

    public class Measure : NamedMetadataObject
    {
        private MeasureAnnotationCollection _annotations;
        public MeasureAnnotationCollection Annotations => _annotations ?? (_annotations = new MeasureAnnotationCollection(this));
        public string DataType { get; set; }
        public string Description { get; set; }
        public string ErrorMessage { get; set; }
        public string Expression { get; set; }
        public string FormatString { get; set; }
        public bool IsHidden { get; set; }
        public bool IsSimpleMeasure { get; set; }
        private KPI _kPI;
        public KPI KPI { get => _kPI; set => _kPI = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        public string State { get; set; }
        public DateTime StructureModifiedTime { get; set; }
        private Table _table;
        public Table Table { get => _table ?? FindAncestor<Table>(); set => _table = Adopt(value); }
    }

    public class Model : NamedMetadataObject
    {
        private ModelAnnotationCollection _annotations;
        public ModelAnnotationCollection Annotations => _annotations ?? (_annotations = new ModelAnnotationCollection(this));
        public string Collation { get; set; }
        public string Culture { get; set; }
        private CultureCollection _cultures;
        public CultureCollection Cultures => _cultures ?? (_cultures = new CultureCollection(this));
        private DataSourceCollection _dataSources;
        public DataSourceCollection DataSources => _dataSources ?? (_dataSources = new DataSourceCollection(this));
        public global::Microsoft.AnalysisServices.Core.Database Database { get; set; }
        public string DefaultDataView { get; set; }
        public string DefaultMode { get; set; }
        public string Description { get; set; }
        public bool HasLocalChanges { get; set; }
        public DateTime ModifiedTime { get; set; }
        private PerspectiveCollection _perspectives;
        public PerspectiveCollection Perspectives => _perspectives ?? (_perspectives = new PerspectiveCollection(this));
        private RelationshipCollection _relationships;
        public RelationshipCollection Relationships => _relationships ?? (_relationships = new RelationshipCollection(this));
        private ModelRoleCollection _roles;
        public ModelRoleCollection Roles => _roles ?? (_roles = new ModelRoleCollection(this));
        public string StorageLocation { get; set; }
        public DateTime StructureModifiedTime { get; set; }
        private TableCollection _tables;
        public TableCollection Tables => _tables ?? (_tables = new TableCollection(this));
    }

    public class ModelRole : NamedMetadataObject
    {
        public string Description { get; set; }
        private ModelRoleMemberCollection _members;
        public ModelRoleMemberCollection Members => _members ?? (_members = new ModelRoleMemberCollection(this));
        public string ModelPermission { get; set; }
        public DateTime ModifiedTime { get; set; }
        private TablePermissionCollection _tablePermissions;
        public TablePermissionCollection TablePermissions => _tablePermissions ?? (_tablePermissions = new TablePermissionCollection(this));
    }

    public class ModelRoleMember : NamedMetadataObject
    {
        public string MemberID { get; set; }
        public string MemberName { get; set; }
        public DateTime ModifiedTime { get; set; }
        private ModelRole _role;
        public ModelRole Role { get => _role ?? FindAncestor<ModelRole>(); set => _role = Adopt(value); }
    }

    public class NamedExpression : NamedMetadataObject
    {
        private NamedExpressionAnnotationCollection _annotations;
        public NamedExpressionAnnotationCollection Annotations => _annotations ?? (_annotations = new NamedExpressionAnnotationCollection(this));
        public string Description { get; set; }
        public string Expression { get; set; }
        public ExpressionKind Kind { get; set; }
        private Model _model;
        public Model Model { get => _model ?? FindAncestor<Model>(); set => _model = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
    }

    public class ObjectTranslation : MetadataObject
    {
        public DateTime ModifiedTime { get; set; }
        private MetadataObject _object;
        public MetadataObject Object { get => _object; set => _object = Adopt(value); }
        public string Property { get; set; }
        public string Value { get; set; }
    }

    public class Partition : NamedMetadataObject
    {
        private PartitionAnnotationCollection _annotations;
        public PartitionAnnotationCollection Annotations => _annotations ?? (_annotations = new PartitionAnnotationCollection(this));
        public DataViewType DataView { get; set; }
        public string Description { get; set; }
        public string ErrorMessage { get; set; }
        public ModeType Mode { get; set; }
        public DateTime ModifiedTime { get; set; }
        public DateTime RefreshedTime { get; set; }
        private PartitionSource _source;
        public PartitionSource Source { get => _source; set => _source = Adopt(value); }
        public PartitionSourceType SourceType { get; set; }
        public ObjectState State { get; set; }
        private Table _table;
        public Table Table { get => _table ?? FindAncestor<Table>(); set => _table = Adopt(value); }
    }

    public class PartitionSource : MetadataObject
    {
        private Partition _partition;
        public Partition Partition { get => _partition ?? FindAncestor<Partition>(); set => _partition = Adopt(value); }
    }

    public class Perspective : NamedMetadataObject
    {
        private PerspectiveAnnotationCollection _annotations;
        public PerspectiveAnnotationCollection Annotations => _annotations ?? (_annotations = new PerspectiveAnnotationCollection(this));
        public string Description { get; set; }
        public DateTime ModifiedTime { get; set; }
        private PerspectiveTableCollection _perspectiveTables;
        public PerspectiveTableCollection PerspectiveTables => _perspectiveTables ?? (_perspectiveTables = new PerspectiveTableCollection(this));
    }

    public class PerspectiveColumn : NamedMetadataObject
    {
        private PerspectiveColumnAnnotationCollection _annotations;
        public PerspectiveColumnAnnotationCollection Annotations => _annotations ?? (_annotations = new PerspectiveColumnAnnotationCollection(this));
        private Column _column;
        public Column Column { get => _column ?? FindAncestor<Column>(); set => _column = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        private PerspectiveTable _perspectiveTable;
        public PerspectiveTable PerspectiveTable { get => _perspectiveTable ?? FindAncestor<PerspectiveTable>(); set => _perspectiveTable = Adopt(value); }
    }

    public class PerspectiveHierarchy : NamedMetadataObject
    {
        private PerspectiveHierarchyAnnotationCollection _annotations;
        public PerspectiveHierarchyAnnotationCollection Annotations => _annotations ?? (_annotations = new PerspectiveHierarchyAnnotationCollection(this));
        private Hierarchy _hierarchy;
        public Hierarchy Hierarchy { get => _hierarchy ?? FindAncestor<Hierarchy>(); set => _hierarchy = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        private PerspectiveTable _perspectiveTable;
        public PerspectiveTable PerspectiveTable { get => _perspectiveTable ?? FindAncestor<PerspectiveTable>(); set => _perspectiveTable = Adopt(value); }
    }

    public class PerspectiveMeasure : NamedMetadataObject
    {
        private PerspectiveMeasureAnnotationCollection _annotations;
        public PerspectiveMeasureAnnotationCollection Annotations => _annotations ?? (_annotations = new PerspectiveMeasureAnnotationCollection(this));
        private Measure _measure;
        public Measure Measure { get => _measure ?? FindAncestor<Measure>(); set => _measure = Adopt(value); }
        public DateTime ModifiedTime { get; set; }
        private PerspectiveTable _perspectiveTable;
        public PerspectiveTable PerspectiveTable { get => _perspectiveTable ?? FindAncestor<PerspectiveTable>(); set => _perspectiveTable = Adopt(value); }
    }

    public class PerspectiveTable : NamedMetadataObject
    {
        private PerspectiveTableAnnotationCollection _annotations;
        public PerspectiveTableAnnotationCollection Annotations => _annotations ?? (_annotations = new PerspectiveTableAnnotationCollection(this));
        public bool IncludeAll { get; set; }
        public DateTime ModifiedTime { get; set; }
        private Perspective _perspective;
        public Perspective Perspective { get => _perspective ?? FindAncestor<Perspective>(); set => _perspective = Adopt(value); }
        private PerspectiveColumnCollection _perspectiveColumns;
        public PerspectiveColumnCollection PerspectiveColumns => _perspectiveColumns ?? (_perspectiveColumns = new PerspectiveColumnCollection(this));
        private PerspectiveHierarchyCollection _perspectiveHierarchies;
        public PerspectiveHierarchyCollection PerspectiveHierarchies => _perspectiveHierarchies ?? (_perspectiveHierarchies = new PerspectiveHierarchyCollection(this));
        private PerspectiveMeasureCollection _perspectiveMeasures;
        public PerspectiveMeasureCollection PerspectiveMeasures => _perspectiveMeasures ?? (_perspectiveMeasures = new PerspectiveMeasureCollection(this));
        private Table _table;
        public Table Table { get => _table ?? FindAncestor<Table>(); set => _table = Adopt(value); }
    }

    public class ProviderDataSource : DataSource
    {
        public string Account { get; set; }
        public string ConnectionString { get; set; }
        public ImpersonationMode ImpersonationMode { get; set; }
        public DatasourceIsolation Isolation { get; set; }
        public int MaxConnections { get; set; }
        public string Password { get; set; }
        public string Provider { get; set; }
        public int Timeout { get; set; }
    }

    public class QueryPartitionSource : PartitionSource
    {
        private DataSource _dataSource;
        public DataSource DataSource { get => _dataSource; set => _dataSource = Adopt(value); }
        public string Query { get; set; }
    }

    public class Relationship : NamedMetadataObject
    {
        private RelationshipAnnotationCollection _annotations;
        public RelationshipAnnotationCollection Annotations => _annotations ?? (_annotations = new RelationshipAnnotationCollection(this));
        public CrossFilteringBehavior CrossFilteringBehavior { get; set; }
        private Table _fromTable;
        public Table FromTable { get => _fromTable ?? (this as SingleColumnRelationship)?.FromColumn?.Table; set => _fromTable = value; }
        public bool IsActive { get; set; }
        public DateTimeRelationshipBehavior JoinOnDateBehavior { get; set; }
        public DateTime ModifiedTime { get; set; }
        public DateTime RefreshedTime { get; set; }
        public bool RelyOnReferentialIntegrity { get; set; }
        public ObjectState State { get; set; }
        private Table _toTable;
        public Table ToTable { get => _toTable ?? (this as SingleColumnRelationship)?.ToColumn?.Table; set => _toTable = value; }
        public RelationshipType Type { get; set; }
    }

    public class RowNumberColumn : Column
    {
    }

    public class SingleColumnRelationship : Relationship
    {
        public RelationshipEndCardinality FromCardinality { get; set; }
        private Column _fromColumn;
        public Column FromColumn { get => _fromColumn; set => _fromColumn = Adopt(value); }
        public RelationshipEndCardinality ToCardinality { get; set; }
        private Column _toColumn;
        public Column ToColumn { get => _toColumn; set => _toColumn = Adopt(value); }
    }

    public class Table : NamedMetadataObject
    {
        private TableAnnotationCollection _annotations;
        public TableAnnotationCollection Annotations => _annotations ?? (_annotations = new TableAnnotationCollection(this));
        private ColumnCollection _columns;
        public ColumnCollection Columns => _columns ?? (_columns = new ColumnCollection(this));
        public string DataCategory { get; set; }
        private DetailRowsDefinition _defaultDetailRowsDefinition;
        public DetailRowsDefinition DefaultDetailRowsDefinition { get => _defaultDetailRowsDefinition; set => _defaultDetailRowsDefinition = Adopt(value); }
        public string Description { get; set; }
        private HierarchyCollection _hierarchies;
        public HierarchyCollection Hierarchies => _hierarchies ?? (_hierarchies = new HierarchyCollection(this));
        public bool IsHidden { get; set; }
        public bool IsPrivate { get; set; }
        private MeasureCollection _measures;
        public MeasureCollection Measures => _measures ?? (_measures = new MeasureCollection(this));
        public DateTime ModifiedTime { get; set; }
        private PartitionCollection _partitions;
        public PartitionCollection Partitions => _partitions ?? (_partitions = new PartitionCollection(this));
        public bool ShowAsVariationsOnly { get; set; }
        public DateTime StructureModifiedTime { get; set; }
    }

    public class TablePermission : NamedMetadataObject
    {
        private ColumnPermissionCollection _columnPermissions;
        public ColumnPermissionCollection ColumnPermissions => _columnPermissions ?? (_columnPermissions = new ColumnPermissionCollection(this));
        public string ErrorMessage { get; set; }
        public string FilterExpression { get; set; }
        public string MetadataPermission { get; set; }
        public DateTime ModifiedTime { get; set; }
        private ModelRole _role;
        public ModelRole Role { get => _role ?? FindAncestor<ModelRole>(); set => _role = Adopt(value); }
        public ObjectState State { get; set; }
        private Table _table;
        public Table Table { get => _table ?? FindAncestor<Table>(); set => _table = Adopt(value); }
    }

    public class Variation : NamedMetadataObject
    {
        private VariationAnnotationCollection _annotations;
        public VariationAnnotationCollection Annotations => _annotations ?? (_annotations = new VariationAnnotationCollection(this));
        private Column _column;
        public Column Column { get => _column ?? FindAncestor<Column>(); set => _column = Adopt(value); }
        private Column _defaultColumn;
        public Column DefaultColumn { get => _defaultColumn; set => _defaultColumn = Adopt(value); }
        private Hierarchy _defaultHierarchy;
        public Hierarchy DefaultHierarchy { get => _defaultHierarchy; set => _defaultHierarchy = Adopt(value); }
        public string Description { get; set; }
        public bool IsDefault { get; set; }
        private Model _model;
        public Model Model { get => _model ?? FindAncestor<Model>(); set => _model = Adopt(value); }
        private Relationship _relationship;
        public Relationship Relationship { get => _relationship ?? FindAncestor<Relationship>(); set => _relationship = Adopt(value); }
    }

    public class WindowsModelRoleMember : ModelRoleMember
    {
    }
}
