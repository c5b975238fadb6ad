// Stands in for the object model classes (named objects and their properties, parents and child collections)
// of Analysis Services AMO (Microsoft.AnalysisServices): the members that the SSAS providers' extractors read.
using System;
using System.Linq;

namespace Microsoft.AnalysisServices
{
    public class Account : ModelComponent
    {
        public string AccountType { get; set; }
        public AggregationFunction AggregationFunction { get; set; }
        public System.Collections.Specialized.StringCollection Aliases { get; set; } = new System.Collections.Specialized.StringCollection();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class Action : NamedComponent
    {
        public Action() { }
        public Action(string name) : base(name) { }
        public Action(string name, string id) : base(name, id) { }
        public string Application { get; set; }
        public string Caption { get; set; }
        public bool CaptionIsMdx { get; set; }
        public string Condition { get; set; }
        public ActionInvocation Invocation { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public string Target { get; set; }
        public ActionTargetType TargetType { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public ActionType Type { get; set; }
    }

    public class Aggregation : NamedComponent
    {
        public Aggregation() { }
        public Aggregation(string name) : base(name) { }
        public Aggregation(string name, string id) : base(name, id) { }
        private AggregationDimensionCollection _dimensions;
        public AggregationDimensionCollection Dimensions => _dimensions ?? (_dimensions = new AggregationDimensionCollection(this));
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public MeasureGroup ParentMeasureGroup => FindAncestor<MeasureGroup>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class AggregationAttribute : ModelComponent
    {
        public string Attribute { get; set; }
        public string AttributeID { get; set; }
        private CubeAttribute _cubeAttribute;
        public CubeAttribute CubeAttribute { get => _cubeAttribute; set => _cubeAttribute = Adopt(value); }
        public Aggregation ParentAggregation => FindAncestor<Aggregation>();
        public AggregationDesign ParentAggregationDesign => FindAncestor<AggregationDesign>();
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public MeasureGroup ParentMeasureGroup => FindAncestor<MeasureGroup>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class AggregationDesign : MajorObject
    {
        public AggregationDesign() { }
        public AggregationDesign(string name) : base(name) { }
        public AggregationDesign(string name, string id) : base(name, id) { }
        private AggregationCollection _aggregations;
        public AggregationCollection Aggregations => _aggregations ?? (_aggregations = new AggregationCollection(this));
        private AggregationDesignDimensionCollection _dimensions;
        public AggregationDesignDimensionCollection Dimensions => _dimensions ?? (_dimensions = new AggregationDesignDimensionCollection(this));
        public int EstimatedPerformanceGain { get; set; }
        public long EstimatedRows { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class AggregationDesignAttribute : ModelComponent
    {
        private DimensionAttribute _attribute;
        public DimensionAttribute Attribute { get => _attribute ?? FindByID<DimensionAttribute>(AttributeID); set { _attribute = value; AttributeID = value?.ID; } }
        public string AttributeID { get; set; }
        private CubeAttribute _cubeAttribute;
        public CubeAttribute CubeAttribute { get => _cubeAttribute; set => _cubeAttribute = Adopt(value); }
        public long EstimatedCount { get; set; }
        public AggregationDesign ParentAggregationDesign => FindAncestor<AggregationDesign>();
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public MeasureGroup ParentMeasureGroup => FindAncestor<MeasureGroup>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class AggregationDesignDimension : ModelComponent
    {
        private AggregationDesignAttributeCollection _attributes;
        public AggregationDesignAttributeCollection Attributes => _attributes ?? (_attributes = new AggregationDesignAttributeCollection(this));
        private CubeDimension _cubeDimension;
        public CubeDimension CubeDimension { get => _cubeDimension ?? FindByID<CubeDimension>(CubeDimensionID); set { _cubeDimension = value; CubeDimensionID = value?.ID; } }
        public string CubeDimensionID { get; set; }
        private Dimension _dimension;
        public Dimension Dimension { get => _dimension ?? CubeDimension?.Dimension; set => _dimension = value; }
        private MeasureGroupDimension _measureGroupDimension;
        public MeasureGroupDimension MeasureGroupDimension { get => _measureGroupDimension; set => _measureGroupDimension = Adopt(value); }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public MeasureGroup ParentMeasureGroup => FindAncestor<MeasureGroup>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class AggregationDimension : ModelComponent
    {
        private AggregationAttributeCollection _attributes;
        public AggregationAttributeCollection Attributes => _attributes ?? (_attributes = new AggregationAttributeCollection(this));
        private CubeDimension _cubeDimension;
        public CubeDimension CubeDimension { get => _cubeDimension ?? FindByID<CubeDimension>(CubeDimensionID); set { _cubeDimension = value; CubeDimensionID = value?.ID; } }
        public string CubeDimensionID { get; set; }
        private Dimension _dimension;
        public Dimension Dimension { get => _dimension ?? CubeDimension?.Dimension; set => _dimension = value; }
        private MeasureGroupDimension _measureGroupDimension;
        public MeasureGroupDimension MeasureGroupDimension { get => _measureGroupDimension; set => _measureGroupDimension = Adopt(value); }
        public AggregationDesign ParentAggregationDesign => FindAncestor<AggregationDesign>();
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public MeasureGroup ParentMeasureGroup => FindAncestor<MeasureGroup>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class AggregationInstance : NamedComponent
    {
        public AggregationInstance() { }
        public AggregationInstance(string name) : base(name) { }
        public AggregationInstance(string name, string id) : base(name, id) { }
        public string AggregationType { get; set; }
        private AggregationInstanceDimensionCollection _dimensions;
        public AggregationInstanceDimensionCollection Dimensions => _dimensions ?? (_dimensions = new AggregationInstanceDimensionCollection(this));
        private AggregationInstanceMeasureCollection _measures;
        public AggregationInstanceMeasureCollection Measures => _measures ?? (_measures = new AggregationInstanceMeasureCollection(this));
        private TabularBinding _source;
        public TabularBinding Source { get => _source; set => _source = Adopt(value); }
    }

    public class AggregationInstanceAttribute : ModelComponent
    {
        public string AttributeID { get; set; }
        private DataItemCollection _keyColumns;
        public DataItemCollection KeyColumns => _keyColumns ?? (_keyColumns = new DataItemCollection(this));
    }

    public class AggregationInstanceDimension : ModelComponent
    {
        private AggregationInstanceAttributeCollection _attributes;
        public AggregationInstanceAttributeCollection Attributes => _attributes ?? (_attributes = new AggregationInstanceAttributeCollection(this));
        public string CubeDimensionID { get; set; }
    }

    public class AggregationInstanceMeasure : ModelComponent
    {
        public string MeasureID { get; set; }
        private DataItem _source;
        public DataItem Source { get => _source; set => _source = Adopt(value); }
    }

    public class AlgorithmParameter : NamedComponent
    {
        public AlgorithmParameter() { }
        public AlgorithmParameter(string name) : base(name) { }
        public AlgorithmParameter(string name, string id) : base(name, id) { }
    }

    public class AttributeBinding : Binding
    {
        public string AttributeID { get; set; }
        public int Ordinal { get; set; }
        public AttributeBindingType Type { get; set; }
    }

    public class AttributePermission : ModelComponent
    {
        public string AllowedSet { get; set; }
        public string Attribute { get; set; }
        public string AttributeID { get; set; }
        public string DefaultMember { get; set; }
        public string DeniedSet { get; set; }
        public string Description { get; set; }
        public string VisualTotals { get; set; }
    }

    public class AttributeRelationship : NamedComponent
    {
        public AttributeRelationship() { }
        public AttributeRelationship(string name) : base(name) { }
        public AttributeRelationship(string name, string id) : base(name, id) { }
        private DimensionAttribute _attribute;
        public DimensionAttribute Attribute { get => _attribute ?? FindByID<DimensionAttribute>(AttributeID); set { _attribute = value; AttributeID = value?.ID; } }
        public string AttributeID { get; set; }
        public Cardinality Cardinality { get; set; }
        public Optionality Optionality { get; set; }
        public OverrideBehavior OverrideBehavior { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Dimension ParentDimension => FindAncestor<Dimension>();
        public Server ParentServer => FindAncestor<Server>();
        public RelationshipType RelationshipType { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public bool Visible { get; set; }
    }

    public class AttributeTranslation : ModelComponent
    {
        public string Caption { get; set; }
        private DataItem _captionColumn;
        public DataItem CaptionColumn { get => _captionColumn; set => _captionColumn = Adopt(value); }
        public string CollectionCaption { get; set; }
        public string Description { get; set; }
        public string DisplayFolder { get; set; }
        public int Language { get; set; }
        public string MembersWithDataCaption { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Dimension ParentDimension => FindAncestor<Dimension>();
        public string SourceDescription { get; set; }
    }

    public class Binding : ModelComponent
    {
    }

    public class CalculatedMeasureBinding : Binding
    {
        public string MeasureName { get; set; }
    }

    public class CalculationProperty : ModelComponent
    {
        public string AssociatedMeasureGroupID { get; set; }
        public string BackColor { get; set; }
        public string CalculationReference { get; set; }
        public string CalculationType { get; set; }
        public string Description { get; set; }
        public string DisplayFolder { get; set; }
        public string FontFlags { get; set; }
        public string FontName { get; set; }
        public string FontSize { get; set; }
        public string ForeColor { get; set; }
        public string FormatString { get; set; }
        public int Language { get; set; }
        public string NonEmptyBehavior { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public int SolveOrder { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public bool Visible { get; set; }
        private CalculationPropertyVisualizationProperties _visualizationProperties;
        public CalculationPropertyVisualizationProperties VisualizationProperties { get => _visualizationProperties; set => _visualizationProperties = Adopt(value); }
    }

    public class CalculationPropertyVisualizationProperties : ModelComponent
    {
        public Alignment Alignment { get; set; }
        public ContextualNameRule ContextualNameRule { get; set; }
        public int DefaultDetailsPosition { get; set; }
        public int FolderPosition { get; set; }
        public bool IsDefaultMeasure { get; set; }
        public bool IsFolderDefault { get; set; }
        public bool IsRightToLeft { get; set; }
        public bool IsSimpleMeasure { get; set; }
        public SortDirection SortDirection { get; set; }
        public int SortPropertiesPosition { get; set; }
        public string Units { get; set; }
        public int Width { get; set; }
    }

    public class CellPermission : ModelComponent
    {
        public string Access { get; set; }
        public string Description { get; set; }
        public string Expression { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class ColumnBinding : Binding
    {
        public string ColumnID { get; set; }
        public string TableID { get; set; }
    }

    public class Command : ModelComponent
    {
        public string Text { get; set; }
    }

    public class ConnectionInfo : ModelComponent
    {
        public string AccessMode { get; set; }
        public string AuthenticationScheme { get; set; }
        public bool BypassAuthorization { get; set; }
        public string Catalog { get; set; }
        public string Certificate { get; set; }
        public System.Text.Encoding CharacterEncoding { get; set; }
        public string ClientCertificateThumbprint { get; set; }
        public int CompressionLevel { get; set; }
        public int ConnectTimeout { get; set; }
        public string ConnectionType { get; set; }
        public string EncryptionPassword { get; set; }
        public string ExtAuthInfo { get; set; }
        public System.Collections.Specialized.ListDictionary ExtendedProperties { get; set; } = new System.Collections.Specialized.ListDictionary();
        public string IdentityProvider { get; set; }
        public string ImpersonationLevel { get; set; }
        public string InstanceName { get; set; }
        public bool IntegratedSecurity { get; set; }
        public string Location { get; set; }
        public int PacketSize { get; set; }
        public string Password { get; set; }
        public int Port { get; set; }
        public string ProtectionLevel { get; set; }
        public string ProtocolFormat { get; set; }
        public bool RestrictCatalog { get; set; }
        public string Server { get; set; }
        public bool Sspi { get; set; }
        public int Timeout { get; set; }
        public bool TransportCompression { get; set; }
        public bool UseExistingFile { get; set; }
        public string UserID { get; set; }
    }

    public class Cube : ProcessableMajorObject
    {
        public Cube() { }
        public Cube(string name) : base(name) { }
        public Cube(string name, string id) : base(name, id) { }
        private ActionCollection _actions;
        public ActionCollection Actions => _actions ?? (_actions = new ActionCollection(this));
        public string AggregationPrefix { get; set; }
        public string Collation { get; set; }
        private CubePermissionCollection _cubePermissions;
        public CubePermissionCollection CubePermissions => _cubePermissions ?? (_cubePermissions = new CubePermissionCollection(this));
        private DataSource _dataSource;
        public DataSource DataSource { get => _dataSource ?? DataSourceView?.DataSource; set => _dataSource = value; }
        private DataSourceView _dataSourceView;
        public DataSourceView DataSourceView { get => _dataSourceView ?? FindByID<DataSourceView>(Source?.DataSourceViewID); set => _dataSourceView = value; }
        private MdxScript _defaultMdxScript;
        public MdxScript DefaultMdxScript { get => _defaultMdxScript ?? MdxScripts.OfType<MdxScript>().FirstOrDefault(x => x.DefaultScript); set => _defaultMdxScript = value; }
        public string DefaultMeasure { get; set; }
        private CubeDimensionCollection _dimensions;
        public CubeDimensionCollection Dimensions => _dimensions ?? (_dimensions = new CubeDimensionCollection(this));
        private ErrorConfiguration _errorConfiguration;
        public ErrorConfiguration ErrorConfiguration { get => _errorConfiguration; set => _errorConfiguration = Adopt(value); }
        public long EstimatedRows { get; set; }
        private KpiCollection _kpis;
        public KpiCollection Kpis => _kpis ?? (_kpis = new KpiCollection(this));
        public int Language { get; set; }
        private MdxScriptCollection _mdxScripts;
        public MdxScriptCollection MdxScripts => _mdxScripts ?? (_mdxScripts = new MdxScriptCollection(this));
        private MeasureGroupCollection _measureGroups;
        public MeasureGroupCollection MeasureGroups => _measureGroups ?? (_measureGroups = new MeasureGroupCollection(this));
        public Server ParentServer => FindAncestor<Server>();
        private PerspectiveCollection _perspectives;
        public PerspectiveCollection Perspectives => _perspectives ?? (_perspectives = new PerspectiveCollection(this));
        private ProactiveCaching _proactiveCaching;
        public ProactiveCaching ProactiveCaching { get => _proactiveCaching; set => _proactiveCaching = Adopt(value); }
        public ProcessingMode ProcessingMode { get; set; }
        public int ProcessingPriority { get; set; }
        public ScriptCacheProcessingMode ScriptCacheProcessingMode { get; set; }
        public ScriptErrorHandlingMode ScriptErrorHandlingMode { get; set; }
        private DataSourceViewBinding _source;
        public DataSourceViewBinding Source { get => _source; set => _source = Adopt(value); }
        public string StorageLocation { get; set; }
        public StorageMode StorageMode { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public bool Visible { get; set; }
    }

    public class CubeAttribute : ModelComponent
    {
        public AggregationUsage AggregationUsage { get; set; }
        private DimensionAttribute _attribute;
        public DimensionAttribute Attribute { get => _attribute ?? FindByID<DimensionAttribute>(AttributeID); set { _attribute = value; AttributeID = value?.ID; } }
        public bool AttributeHierarchyEnabled { get; set; }
        public OptimizationType AttributeHierarchyOptimizedState { get; set; }
        public bool AttributeHierarchyVisible { get; set; }
        public string AttributeID { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class CubeAttributeBinding : Binding
    {
        public string AttributeID { get; set; }
        public string CubeDimensionID { get; set; }
        public string CubeID { get; set; }
        public int Ordinal { get; set; }
        public AttributeBindingType Type { get; set; }
    }

    public class CubeDimension : NamedComponent
    {
        public CubeDimension() { }
        public CubeDimension(string name) : base(name) { }
        public CubeDimension(string name, string id) : base(name, id) { }
        public AggregationUsage AllMemberAggregationUsage { get; set; }
        private CubeAttributeCollection _attributes;
        public CubeAttributeCollection Attributes => _attributes ?? (_attributes = new CubeAttributeCollection(this));
        private Dimension _dimension;
        public Dimension Dimension { get => _dimension ?? FindByID<Dimension>(DimensionID); set { _dimension = value; DimensionID = value?.ID; } }
        public string DimensionID { get; set; }
        private CubeHierarchyCollection _hierarchies;
        public CubeHierarchyCollection Hierarchies => _hierarchies ?? (_hierarchies = new CubeHierarchyCollection(this));
        public HierarchyUniqueNameStyle HierarchyUniqueNameStyle { get; set; }
        public MemberUniqueNameStyle MemberUniqueNameStyle { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public bool Visible { get; set; }
    }

    public class CubeDimensionBinding : Binding
    {
        public string CubeDimensionID { get; set; }
        public string CubeID { get; set; }
        public string DataSourceID { get; set; }
        public string Filter { get; set; }
    }

    public class CubeDimensionPermission : ModelComponent
    {
        private AttributePermissionCollection _attributePermissions;
        public AttributePermissionCollection AttributePermissions => _attributePermissions ?? (_attributePermissions = new AttributePermissionCollection(this));
        private CubeDimension _cubeDimension;
        public CubeDimension CubeDimension { get => _cubeDimension ?? FindByID<CubeDimension>(CubeDimensionID); set { _cubeDimension = value; CubeDimensionID = value?.ID; } }
        public string CubeDimensionID { get; set; }
        public string Description { get; set; }
        private Dimension _dimension;
        public Dimension Dimension { get => _dimension ?? CubeDimension?.Dimension; set => _dimension = value; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public string Read { get; set; }
        public string Write { get; set; }
    }

    public class CubeHierarchy : ModelComponent
    {
        public bool Enabled { get; set; }
        private Hierarchy _hierarchy;
        public Hierarchy Hierarchy { get => _hierarchy ?? FindByID<Hierarchy>(HierarchyID); set { _hierarchy = value; HierarchyID = value?.ID; } }
        public string HierarchyID { get; set; }
        public string OptimizedState { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public bool Visible { get; set; }
    }

    public class CubePermission : MajorObject
    {
        public CubePermission() { }
        public CubePermission(string name) : base(name) { }
        public CubePermission(string name, string id) : base(name, id) { }
        private CellPermissionCollection _cellPermissions;
        public CellPermissionCollection CellPermissions => _cellPermissions ?? (_cellPermissions = new CellPermissionCollection(this));
        private CubeDimensionPermissionCollection _dimensionPermissions;
        public CubeDimensionPermissionCollection DimensionPermissions => _dimensionPermissions ?? (_dimensionPermissions = new CubeDimensionPermissionCollection(this));
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public bool Process { get; set; }
        public string Read { get; set; }
        public string ReadDefinition { get; set; }
        public string ReadSourceData { get; set; }
        private Role _role;
        public Role Role { get => _role ?? FindByID<Role>(RoleID); set { _role = value; RoleID = value?.ID; } }
        public string RoleID { get; set; }
        public string Write { get; set; }
    }

    public class DataItem : ModelComponent
    {
        public string Collation { get; set; }
        public string DataSize { get; set; }
        public string DataType { get; set; }
        public string Format { get; set; }
        public string InvalidXmlCharacters { get; set; }
        public string MimeType { get; set; }
        public string NullProcessing { get; set; }
        private Binding _source;
        public Binding Source { get => _source; set => _source = Adopt(value); }
        public string Trimming { get; set; }
    }

    public class DataSource : MajorObject
    {
        public DataSource() { }
        public DataSource(string name) : base(name) { }
        public DataSource(string name, string id) : base(name, id) { }
        public string ConnectionString { get; set; }
        public string ConnectionStringSecurity { get; set; }
        private DataSourcePermissionCollection _dataSourcePermissions;
        public DataSourcePermissionCollection DataSourcePermissions => _dataSourcePermissions ?? (_dataSourcePermissions = new DataSourcePermissionCollection(this));
        private ImpersonationInfo _impersonationInfo;
        public ImpersonationInfo ImpersonationInfo { get => _impersonationInfo; set => _impersonationInfo = Adopt(value); }
        public string Isolation { get; set; }
        public string ManagedProvider { get; set; }
        public string MaxActiveConnections { get; set; }
        public Server ParentServer => FindAncestor<Server>();
        public string QueryHints { get; set; }
        private ImpersonationInfo _queryImpersonationInfo;
        public ImpersonationInfo QueryImpersonationInfo { get => _queryImpersonationInfo; set => _queryImpersonationInfo = Adopt(value); }
        public int Timeout { get; set; }
    }

    public class DataSourcePermission : MajorObject
    {
        public DataSourcePermission() { }
        public DataSourcePermission(string name) : base(name) { }
        public DataSourcePermission(string name, string id) : base(name, id) { }
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public bool Process { get; set; }
        public ReadAccess Read { get; set; }
        public ReadDefinitionAccess ReadDefinition { get; set; }
        private Role _role;
        public Role Role { get => _role ?? FindByID<Role>(RoleID); set { _role = value; RoleID = value?.ID; } }
        public string RoleID { get; set; }
        public WriteAccess Write { get; set; }
    }

    public class DataSourceView : MajorObject
    {
        public DataSourceView() { }
        public DataSourceView(string name) : base(name) { }
        public DataSourceView(string name, string id) : base(name, id) { }
        private DataSource _dataSource;
        public DataSource DataSource { get => _dataSource ?? FindByID<DataSource>(DataSourceID); set { _dataSource = value; DataSourceID = value?.ID; } }
        public string DataSourceID { get; set; }
        public Server ParentServer => FindAncestor<Server>();
        public System.Data.DataSet Schema { get; set; }
    }

    public class DataSourceViewBinding : Binding
    {
        public string DataSourceViewID { get; set; }
    }

    public partial class Database : Core.Database
    {
        public Database() { }
        public Database(string name) : base(name) { }
        public Database(string name, string id) : base(name, id) { }
        private AccountCollection _accounts;
        public AccountCollection Accounts => _accounts ?? (_accounts = new AccountCollection(this));
        public string AggregationPrefix { get; set; }
        private AssemblyCollection _assemblies;
        public AssemblyCollection Assemblies => _assemblies ?? (_assemblies = new AssemblyCollection(this));
        private CubeCollection _cubes;
        public CubeCollection Cubes => _cubes ?? (_cubes = new CubeCollection(this));
        private ImpersonationInfo _dataSourceImpersonationInfo;
        public ImpersonationInfo DataSourceImpersonationInfo { get => _dataSourceImpersonationInfo; set => _dataSourceImpersonationInfo = Adopt(value); }
        private DataSourceViewCollection _dataSourceViews;
        public DataSourceViewCollection DataSourceViews => _dataSourceViews ?? (_dataSourceViews = new DataSourceViewCollection(this));
        private DataSourceCollection _dataSources;
        public DataSourceCollection DataSources => _dataSources ?? (_dataSources = new DataSourceCollection(this));
        private DatabasePermissionCollection _databasePermissions;
        public DatabasePermissionCollection DatabasePermissions => _databasePermissions ?? (_databasePermissions = new DatabasePermissionCollection(this));
        private DimensionCollection _dimensions;
        public DimensionCollection Dimensions => _dimensions ?? (_dimensions = new DimensionCollection(this));
        public DirectQueryMode DirectQueryMode { get; set; }
        private DismissedValidationResultCollection _dismissedValidationResults;
        public DismissedValidationResultCollection DismissedValidationResults => _dismissedValidationResults ?? (_dismissedValidationResults = new DismissedValidationResultCollection(this));
        private DismissedValidationRuleCollection _dismissedValidationRules;
        public DismissedValidationRuleCollection DismissedValidationRules => _dismissedValidationRules ?? (_dismissedValidationRules = new DismissedValidationRuleCollection(this));
        public bool IsInTransaction { get; set; }
        public string MasterDataSourceID { get; set; }
        private MiningStructureCollection _miningStructures;
        public MiningStructureCollection MiningStructures => _miningStructures ?? (_miningStructures = new MiningStructureCollection(this));
        public int ProcessingPriority { get; set; }
        private RoleCollection _roles;
        public RoleCollection Roles => _roles ?? (_roles = new RoleCollection(this));
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
    }

    public class DatabasePermission : MajorObject
    {
        public DatabasePermission() { }
        public DatabasePermission(string name) : base(name) { }
        public DatabasePermission(string name, string id) : base(name, id) { }
        public bool Administer { get; set; }
        public Server ParentServer => FindAncestor<Server>();
        public bool Process { get; set; }
        public ReadAccess Read { get; set; }
        public ReadDefinitionAccess ReadDefinition { get; set; }
        private Role _role;
        public Role Role { get => _role ?? FindByID<Role>(RoleID); set { _role = value; RoleID = value?.ID; } }
        public string RoleID { get; set; }
        public WriteAccess Write { get; set; }
    }

    public class Dimension : ProcessableMajorObject
    {
        public Dimension() { }
        public Dimension(string name) : base(name) { }
        public Dimension(string name, string id) : base(name, id) { }
        public string AttributeAllMemberName { get; set; }
        private TranslationCollection _attributeAllMemberTranslations;
        public TranslationCollection AttributeAllMemberTranslations => _attributeAllMemberTranslations ?? (_attributeAllMemberTranslations = new TranslationCollection(this));
        private DimensionAttributeCollection _attributes;
        public DimensionAttributeCollection Attributes => _attributes ?? (_attributes = new DimensionAttributeCollection(this));
        public string Collation { get; set; }
        public DimensionStorageMode CurrentStorageMode { get; set; }
        public int CurrentStringStoresCompatibilityLevel { get; set; }
        private DataSource _dataSource;
        public DataSource DataSource { get => _dataSource ?? DataSourceView?.DataSource; set => _dataSource = value; }
        private DataSourceView _dataSourceView;
        public DataSourceView DataSourceView { get => _dataSourceView ?? FindByID<DataSourceView>((Source as DataSourceViewBinding)?.DataSourceViewID); set => _dataSourceView = value; }
        public string DependsOnDimension { get; set; }
        public string DependsOnDimensionID { get; set; }
        private DimensionPermissionCollection _dimensionPermissions;
        public DimensionPermissionCollection DimensionPermissions => _dimensionPermissions ?? (_dimensionPermissions = new DimensionPermissionCollection(this));
        private ErrorConfiguration _errorConfiguration;
        public ErrorConfiguration ErrorConfiguration { get => _errorConfiguration; set => _errorConfiguration = Adopt(value); }
        private HierarchyCollection _hierarchies;
        public HierarchyCollection Hierarchies => _hierarchies ?? (_hierarchies = new HierarchyCollection(this));
        public bool IsLinked { get; set; }
        public bool IsParentChild { get; set; }
        private DimensionAttribute _keyAttribute;
        public DimensionAttribute KeyAttribute { get => _keyAttribute; set => _keyAttribute = Adopt(value); }
        public int Language { get; set; }
        public MdxMissingMemberMode MdxMissingMemberMode { get; set; }
        private MiningModel _miningModel;
        public MiningModel MiningModel { get => _miningModel ?? FindByID<MiningModel>(MiningModelID); set { _miningModel = value; MiningModelID = value?.ID; } }
        public string MiningModelID { get; set; }
        public Server ParentServer => FindAncestor<Server>();
        private ProactiveCaching _proactiveCaching;
        public ProactiveCaching ProactiveCaching { get => _proactiveCaching; set => _proactiveCaching = Adopt(value); }
        public ProcessingGroup ProcessingGroup { get; set; }
        public ProcessingMode ProcessingMode { get; set; }
        public int ProcessingPriority { get; set; }
        public ProcessingRecommendation ProcessingRecommendation { get; set; }
        public ProcessingState ProcessingState { get; set; }
        private RelationshipCollection _relationships;
        public RelationshipCollection Relationships => _relationships ?? (_relationships = new RelationshipCollection(this));
        private Binding _source;
        public Binding Source { get => _source; set => _source = Adopt(value); }
        public DimensionStorageMode StorageMode { get; set; }
        public int StringStoresCompatibilityLevel { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public DimensionType Type { get; set; }
        public UnknownMemberBehavior UnknownMember { get; set; }
        public string UnknownMemberName { get; set; }
        private TranslationCollection _unknownMemberTranslations;
        public TranslationCollection UnknownMemberTranslations => _unknownMemberTranslations ?? (_unknownMemberTranslations = new TranslationCollection(this));
        public bool WriteEnabled { get; set; }
    }

    public class DimensionAttribute : NamedComponent
    {
        public DimensionAttribute() { }
        public DimensionAttribute(string name) : base(name) { }
        public DimensionAttribute(string name, string id) : base(name, id) { }
        public string AttributeHierarchyDisplayFolder { get; set; }
        public string AttributeHierarchyEnabled { get; set; }
        public string AttributeHierarchyOptimizedState { get; set; }
        public string AttributeHierarchyOrdered { get; set; }
        public string AttributeHierarchyProcessingState { get; set; }
        public string AttributeHierarchyVisible { get; set; }
        private AttributeRelationshipCollection _attributeRelationships;
        public AttributeRelationshipCollection AttributeRelationships => _attributeRelationships ?? (_attributeRelationships = new AttributeRelationshipCollection(this));
        private DataItem _customRollupColumn;
        public DataItem CustomRollupColumn { get => _customRollupColumn; set => _customRollupColumn = Adopt(value); }
        private DataItem _customRollupPropertiesColumn;
        public DataItem CustomRollupPropertiesColumn { get => _customRollupPropertiesColumn; set => _customRollupPropertiesColumn = Adopt(value); }
        public string DefaultMember { get; set; }
        public int DiscretizationBucketCount { get; set; }
        public string DiscretizationMethod { get; set; }
        public long EstimatedCount { get; set; }
        public string ExtendedType { get; set; }
        public string FormatString { get; set; }
        public string GroupingBehavior { get; set; }
        public string InstanceSelection { get; set; }
        public bool IsAggregatable { get; set; }
        private DataItemCollection _keyColumns;
        public DataItemCollection KeyColumns => _keyColumns ?? (_keyColumns = new DataItemCollection(this));
        public string KeyUniquenessGuarantee { get; set; }
        public bool MemberNamesUnique { get; set; }
        public string MembersWithData { get; set; }
        public string MembersWithDataCaption { get; set; }
        private DataItem _nameColumn;
        public DataItem NameColumn { get => _nameColumn; set => _nameColumn = Adopt(value); }
        public string NamingTemplate { get; set; }
        private TranslationCollection _namingTemplateTranslations;
        public TranslationCollection NamingTemplateTranslations => _namingTemplateTranslations ?? (_namingTemplateTranslations = new TranslationCollection(this));
        public string OrderBy { get; set; }
        public string OrderByAttribute { get; set; }
        public string OrderByAttributeID { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public string ProcessingState { get; set; }
        public string RootMemberIf { get; set; }
        private DataItem _skippedLevelsColumn;
        public DataItem SkippedLevelsColumn { get => _skippedLevelsColumn; set => _skippedLevelsColumn = Adopt(value); }
        private Binding _source;
        public Binding Source { get => _source; set => _source = Adopt(value); }
        private AttributeTranslationCollection _translations;
        public AttributeTranslationCollection Translations => _translations ?? (_translations = new AttributeTranslationCollection(this));
        public string Type { get; set; }
        private DataItem _unaryOperatorColumn;
        public DataItem UnaryOperatorColumn { get => _unaryOperatorColumn; set => _unaryOperatorColumn = Adopt(value); }
        public string Usage { get; set; }
        private DataItem _valueColumn;
        public DataItem ValueColumn { get => _valueColumn; set => _valueColumn = Adopt(value); }
        private DimensionAttributeVisualizationProperties _visualizationProperties;
        public DimensionAttributeVisualizationProperties VisualizationProperties { get => _visualizationProperties; set => _visualizationProperties = Adopt(value); }
    }

    public class DimensionAttributeVisualizationProperties : ModelComponent
    {
        public Alignment Alignment { get; set; }
        public int CommonIdentifierPosition { get; set; }
        public ContextualNameRule ContextualNameRule { get; set; }
        public DefaultAggregateFunction DefaultAggregateFunction { get; set; }
        public int DefaultDetailsPosition { get; set; }
        public int DisplayKeyPosition { get; set; }
        public int FolderPosition { get; set; }
        public bool IsDefaultImage { get; set; }
        public bool IsFolderDefault { get; set; }
        public bool IsRightToLeft { get; set; }
        public SortDirection SortDirection { get; set; }
        public int SortPropertiesPosition { get; set; }
        public string Units { get; set; }
        public int Width { get; set; }
    }

    public class DimensionBinding : Binding
    {
        public string DataSourceID { get; set; }
        public string DimensionID { get; set; }
        public PersistenceType Persistence { get; set; }
        public TimeSpan RefreshInterval { get; set; }
        public RefreshPolicy RefreshPolicy { get; set; }
    }

    public class DimensionPermission : MajorObject
    {
        public DimensionPermission() { }
        public DimensionPermission(string name) : base(name) { }
        public DimensionPermission(string name, string id) : base(name, id) { }
        public string AllowedRowsExpression { get; set; }
        private AttributePermissionCollection _attributePermissions;
        public AttributePermissionCollection AttributePermissions => _attributePermissions ?? (_attributePermissions = new AttributePermissionCollection(this));
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public bool Process { get; set; }
        public ReadAccess Read { get; set; }
        public ReadDefinitionAccess ReadDefinition { get; set; }
        private Role _role;
        public Role Role { get => _role ?? FindByID<Role>(RoleID); set { _role = value; RoleID = value?.ID; } }
        public string RoleID { get; set; }
        public WriteAccess Write { get; set; }
    }

    public class DsvTableBinding : TabularBinding
    {
        public DataEmbeddingStyle DataEmbeddingStyle { get; set; }
        public string DataSourceViewID { get; set; }
        public string TableID { get; set; }
    }

    public class ErrorConfiguration : ModelComponent
    {
        public ErrorOption CalculationError { get; set; }
        public ErrorOption KeyDuplicate { get; set; }
        public KeyErrorAction KeyErrorAction { get; set; }
        public long KeyErrorLimit { get; set; }
        public KeyErrorLimitAction KeyErrorLimitAction { get; set; }
        public string KeyErrorLogFile { get; set; }
        public ErrorOption KeyNotFound { get; set; }
        public ErrorOption NullKeyConvertedToUnknown { get; set; }
        public ErrorOption NullKeyNotAllowed { get; set; }
    }

    public class ExpressionBinding : Binding
    {
        public string Expression { get; set; }
    }

    public class ExternalRoleMember : NamedComponent
    {
        public ExternalRoleMember() { }
        public ExternalRoleMember(string name) : base(name) { }
        public ExternalRoleMember(string name, string id) : base(name, id) { }
        public string IdentityProvider { get; set; }
    }

    public class FoldingParameters : ModelComponent
    {
        public int FoldCount { get; set; }
        public int FoldIndex { get; set; }
        public long FoldMaxCases { get; set; }
        public string FoldTargetAttribute { get; set; }
    }

    public class Group : NamedComponent
    {
        public Group() { }
        public Group(string name) : base(name) { }
        public Group(string name, string id) : base(name, id) { }
        public System.Collections.Specialized.StringCollection Members { get; set; } = new System.Collections.Specialized.StringCollection();
    }

    public class Hierarchy : NamedComponent
    {
        public Hierarchy() { }
        public Hierarchy(string name) : base(name) { }
        public Hierarchy(string name, string id) : base(name, id) { }
        public string AllMemberName { get; set; }
        private TranslationCollection _allMemberTranslations;
        public TranslationCollection AllMemberTranslations => _allMemberTranslations ?? (_allMemberTranslations = new TranslationCollection(this));
        public bool AllowDuplicateNames { get; set; }
        public string DisplayFolder { get; set; }
        private LevelCollection _levels;
        public LevelCollection Levels => _levels ?? (_levels = new LevelCollection(this));
        public bool MemberKeysUnique { get; set; }
        public bool MemberNamesUnique { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public string ProcessingState { get; set; }
        public string StructureType { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        private HierarchyVisualizationProperties _visualizationProperties;
        public HierarchyVisualizationProperties VisualizationProperties { get => _visualizationProperties; set => _visualizationProperties = Adopt(value); }
    }

    public class HierarchyVisualizationProperties : ModelComponent
    {
        public string ContextualNameRule { get; set; }
        public int FolderPosition { get; set; }
    }

    public class ImpersonationInfo : ModelComponent
    {
        public string Account { get; set; }
        public ImpersonationInfoSecurity ImpersonationInfoSecurity { get; set; }
        public ImpersonationMode ImpersonationMode { get; set; }
        public string Password { get; set; }
    }

    public class IncrementalProcessingNotification : QueryNotification
    {
        public string ProcessingQuery { get; set; }
        public string TableID { get; set; }
    }

    public class InheritedBinding : Binding
    {
    }

    public class Kpi : NamedComponent
    {
        public Kpi() { }
        public Kpi(string name) : base(name) { }
        public Kpi(string name, string id) : base(name, id) { }
        public string AssociatedMeasureGroup { get; set; }
        public string AssociatedMeasureGroupID { get; set; }
        public string CurrentTimeMember { get; set; }
        public string DisplayFolder { get; set; }
        public string Goal { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public string ParentKpiID { get; set; }
        public Server ParentServer => FindAncestor<Server>();
        public string Status { get; set; }
        public string StatusGraphic { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public string Trend { get; set; }
        public string TrendGraphic { get; set; }
        public string Value { get; set; }
        public string Weight { get; set; }
    }

    public class Level : NamedComponent
    {
        public Level() { }
        public Level(string name) : base(name) { }
        public Level(string name, string id) : base(name, id) { }
        public string HideMemberIf { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Dimension ParentDimension => FindAncestor<Dimension>();
        public Server ParentServer => FindAncestor<Server>();
        public string SourceAttribute { get; set; }
        public string SourceAttributeID { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
    }

    public class MdxScript : MajorObject
    {
        public MdxScript() { }
        public MdxScript(string name) : base(name) { }
        public MdxScript(string name, string id) : base(name, id) { }
        private CalculationPropertyCollection _calculationProperties;
        public CalculationPropertyCollection CalculationProperties => _calculationProperties ?? (_calculationProperties = new CalculationPropertyCollection(this));
        private CommandCollection _commands;
        public CommandCollection Commands => _commands ?? (_commands = new CommandCollection(this));
        public bool DefaultScript { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class Measure : NamedComponent
    {
        public Measure() { }
        public Measure(string name) : base(name) { }
        public Measure(string name, string id) : base(name, id) { }
        public AggregationFunction AggregateFunction { get; set; }
        public string BackColor { get; set; }
        public MeasureDataType DataType { get; set; }
        public string DisplayFolder { get; set; }
        public string FontFlags { get; set; }
        public string FontName { get; set; }
        public string FontSize { get; set; }
        public string ForeColor { get; set; }
        public string FormatString { get; set; }
        public bool IsLinked { get; set; }
        public string MeasureExpression { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        private DataItem _source;
        public DataItem Source { get => _source; set => _source = Adopt(value); }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public bool Visible { get; set; }
    }

    public class MeasureBinding : Binding
    {
        public string MeasureID { get; set; }
    }

    public class MeasureGroup : ProcessableMajorObject
    {
        public MeasureGroup() { }
        public MeasureGroup(string name) : base(name) { }
        public MeasureGroup(string name, string id) : base(name, id) { }
        private AggregationDesignCollection _aggregationDesigns;
        public AggregationDesignCollection AggregationDesigns => _aggregationDesigns ?? (_aggregationDesigns = new AggregationDesignCollection(this));
        public string AggregationPrefix { get; set; }
        public DataAggregationMode DataAggregation { get; set; }
        private MeasureGroupDimensionCollection _dimensions;
        public MeasureGroupDimensionCollection Dimensions => _dimensions ?? (_dimensions = new MeasureGroupDimensionCollection(this));
        private ErrorConfiguration _errorConfiguration;
        public ErrorConfiguration ErrorConfiguration { get => _errorConfiguration; set => _errorConfiguration = Adopt(value); }
        public long EstimatedRows { get; set; }
        public long EstimatedSize { get; set; }
        public bool IgnoreUnrelatedDimensions { get; set; }
        public bool IsLinked { get; set; }
        private MeasureCollection _measures;
        public MeasureCollection Measures => _measures ?? (_measures = new MeasureCollection(this));
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        private PartitionCollection _partitions;
        public PartitionCollection Partitions => _partitions ?? (_partitions = new PartitionCollection(this));
        private ProactiveCaching _proactiveCaching;
        public ProactiveCaching ProactiveCaching { get => _proactiveCaching; set => _proactiveCaching = Adopt(value); }
        public ProcessingMode ProcessingMode { get; set; }
        public int ProcessingPriority { get; set; }
        private MeasureGroupBinding _source;
        public MeasureGroupBinding Source { get => _source; set => _source = Adopt(value); }
        public string StorageLocation { get; set; }
        public StorageMode StorageMode { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public MeasureGroupType Type { get; set; }
    }

    public class MeasureGroupBinding : Binding
    {
        public string CubeID { get; set; }
        public string DataSourceID { get; set; }
        public string Filter { get; set; }
        public string MeasureGroupID { get; set; }
        public PersistenceType Persistence { get; set; }
        public TimeSpan RefreshInterval { get; set; }
        public RefreshPolicy RefreshPolicy { get; set; }
    }

    public class MeasureGroupDimension : ModelComponent
    {
        private CubeDimension _cubeDimension;
        public CubeDimension CubeDimension { get => _cubeDimension ?? FindByID<CubeDimension>(CubeDimensionID); set { _cubeDimension = value; CubeDimensionID = value?.ID; } }
        public string CubeDimensionID { get; set; }
        private Dimension _dimension;
        public Dimension Dimension { get => _dimension ?? CubeDimension?.Dimension; set => _dimension = value; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        private MeasureGroupDimensionBinding _source;
        public MeasureGroupDimensionBinding Source { get => _source; set => _source = Adopt(value); }
    }

    public class MeasureGroupDimensionBinding : Binding
    {
        public string CubeDimensionID { get; set; }
    }

    public class MiningModel : ProcessableMajorObject
    {
        public MiningModel() { }
        public MiningModel(string name) : base(name) { }
        public MiningModel(string name, string id) : base(name, id) { }
        public string Algorithm { get; set; }
        private AlgorithmParameterCollection _algorithmParameters;
        public AlgorithmParameterCollection AlgorithmParameters => _algorithmParameters ?? (_algorithmParameters = new AlgorithmParameterCollection(this));
        public bool AllowDrillThrough { get; set; }
        public string Collation { get; set; }
        private MiningModelColumnCollection _columns;
        public MiningModelColumnCollection Columns => _columns ?? (_columns = new MiningModelColumnCollection(this));
        public string Filter { get; set; }
        private FoldingParameters _foldingParameters;
        public FoldingParameters FoldingParameters { get => _foldingParameters; set => _foldingParameters = Adopt(value); }
        public int Language { get; set; }
        private MiningModelPermissionCollection _miningModelPermissions;
        public MiningModelPermissionCollection MiningModelPermissions => _miningModelPermissions ?? (_miningModelPermissions = new MiningModelPermissionCollection(this));
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
    }

    public class MiningModelColumn : NamedComponent
    {
        public MiningModelColumn() { }
        public MiningModelColumn(string name) : base(name) { }
        public MiningModelColumn(string name, string id) : base(name, id) { }
        private MiningModelColumnCollection _columns;
        public MiningModelColumnCollection Columns => _columns ?? (_columns = new MiningModelColumnCollection(this));
        public string Filter { get; set; }
        public System.Collections.Specialized.StringCollection ModelingFlags { get; set; } = new System.Collections.Specialized.StringCollection();
        public Database ParentDatabase => FindAncestor<Database>();
        public MiningModel ParentMiningModel => FindAncestor<MiningModel>();
        public MiningStructure ParentMiningStructure => FindAncestor<MiningStructure>();
        public Server ParentServer => FindAncestor<Server>();
        private MiningStructureColumn _sourceColumn;
        public MiningStructureColumn SourceColumn { get => _sourceColumn ?? FindByID<MiningStructureColumn>(SourceColumnID); set { _sourceColumn = value; SourceColumnID = value?.ID; } }
        public string SourceColumnID { get; set; }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        public string Usage { get; set; }
    }

    public class MiningModelPermission : MajorObject
    {
        public MiningModelPermission() { }
        public MiningModelPermission(string name) : base(name) { }
        public MiningModelPermission(string name, string id) : base(name, id) { }
        public bool AllowBrowsing { get; set; }
        public bool AllowDrillThrough { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public MiningStructure ParentMiningStructure => FindAncestor<MiningStructure>();
        public Server ParentServer => FindAncestor<Server>();
        public bool Process { get; set; }
        public string Read { get; set; }
        public string ReadDefinition { get; set; }
        private Role _role;
        public Role Role { get => _role ?? FindByID<Role>(RoleID); set { _role = value; RoleID = value?.ID; } }
        public string RoleID { get; set; }
        public string Write { get; set; }
    }

    public class MiningStructure : ProcessableMajorObject
    {
        public MiningStructure() { }
        public MiningStructure(string name) : base(name) { }
        public MiningStructure(string name, string id) : base(name, id) { }
        public string CacheMode { get; set; }
        public string CaseTableName { get; set; }
        public string Collation { get; set; }
        private MiningStructureColumnCollection _columns;
        public MiningStructureColumnCollection Columns => _columns ?? (_columns = new MiningStructureColumnCollection(this));
        private DataSource _dataSource;
        public DataSource DataSource { get => _dataSource ?? DataSourceView?.DataSource; set => _dataSource = value; }
        private DataSourceView _dataSourceView;
        public DataSourceView DataSourceView { get => _dataSourceView ?? FindByID<DataSourceView>((Source as DataSourceViewBinding)?.DataSourceViewID); set => _dataSourceView = value; }
        private ErrorConfiguration _errorConfiguration;
        public ErrorConfiguration ErrorConfiguration { get => _errorConfiguration; set => _errorConfiguration = Adopt(value); }
        public string FilterComponent { get; set; }
        public int HoldoutActualSize { get; set; }
        public int HoldoutMaxCases { get; set; }
        public int HoldoutMaxPercent { get; set; }
        public int HoldoutSeed { get; set; }
        public int Language { get; set; }
        private MiningModelCollection _miningModels;
        public MiningModelCollection MiningModels => _miningModels ?? (_miningModels = new MiningModelCollection(this));
        private MiningStructurePermissionCollection _miningStructurePermissions;
        public MiningStructurePermissionCollection MiningStructurePermissions => _miningStructurePermissions ?? (_miningStructurePermissions = new MiningStructurePermissionCollection(this));
        public Server ParentServer => FindAncestor<Server>();
        private Binding _source;
        public Binding Source { get => _source; set => _source = Adopt(value); }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
    }

    public class MiningStructureColumn : NamedComponent
    {
        public MiningStructureColumn() { }
        public MiningStructureColumn(string name) : base(name) { }
        public MiningStructureColumn(string name, string id) : base(name, id) { }
        public Database ParentDatabase => FindAncestor<Database>();
        public MiningStructure ParentMiningStructure => FindAncestor<MiningStructure>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class MiningStructurePermission : MajorObject
    {
        public MiningStructurePermission() { }
        public MiningStructurePermission(string name) : base(name) { }
        public MiningStructurePermission(string name, string id) : base(name, id) { }
        public bool AllowDrillThrough { get; set; }
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public bool Process { get; set; }
        public ReadAccess Read { get; set; }
        public ReadDefinitionAccess ReadDefinition { get; set; }
        private Role _role;
        public Role Role { get => _role ?? FindByID<Role>(RoleID); set { _role = value; RoleID = value?.ID; } }
        public string RoleID { get; set; }
        public WriteAccess Write { get; set; }
    }

    public class Partition : ProcessableMajorObject
    {
        public Partition() { }
        public Partition(string name) : base(name) { }
        public Partition(string name, string id) : base(name, id) { }
        private AggregationDesign _aggregationDesign;
        public AggregationDesign AggregationDesign { get => _aggregationDesign ?? FindByID<AggregationDesign>(AggregationDesignID); set { _aggregationDesign = value; AggregationDesignID = value?.ID; } }
        public string AggregationDesignID { get; set; }
        private DataSourceViewBinding _aggregationInstanceSource;
        public DataSourceViewBinding AggregationInstanceSource { get => _aggregationInstanceSource; set => _aggregationInstanceSource = Adopt(value); }
        private AggregationInstanceCollection _aggregationInstances;
        public AggregationInstanceCollection AggregationInstances => _aggregationInstances ?? (_aggregationInstances = new AggregationInstanceCollection(this));
        public string AggregationPrefix { get; set; }
        public string CurrentStorageMode { get; set; }
        public string CurrentStringStoresCompatibilityLevel { get; set; }
        private DataSource _dataSource;
        public DataSource DataSource { get => _dataSource ?? DataSourceView?.DataSource; set => _dataSource = value; }
        private DataSourceView _dataSourceView;
        public DataSourceView DataSourceView { get => _dataSourceView ?? FindAncestor<Cube>()?.DataSourceView; set => _dataSourceView = value; }
        public string DirectQueryUsage { get; set; }
        private ErrorConfiguration _errorConfiguration;
        public ErrorConfiguration ErrorConfiguration { get => _errorConfiguration; set => _errorConfiguration = Adopt(value); }
        public long EstimatedRows { get; set; }
        public long EstimatedSize { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        private ProactiveCaching _proactiveCaching;
        public ProactiveCaching ProactiveCaching { get => _proactiveCaching; set => _proactiveCaching = Adopt(value); }
        public string ProcessingMode { get; set; }
        public int ProcessingPriority { get; set; }
        public string RemoteDataSource { get; set; }
        public string RemoteDataSourceID { get; set; }
        public string Slice { get; set; }
        private TabularBinding _source;
        public TabularBinding Source { get => _source; set => _source = Adopt(value); }
        public string StorageLocation { get; set; }
        public string StorageMode { get; set; }
        public string StringStoresCompatibilityLevel { get; set; }
        public string Type { get; set; }
    }

    public class Perspective : MajorObject
    {
        public Perspective() { }
        public Perspective(string name) : base(name) { }
        public Perspective(string name, string id) : base(name, id) { }
        private PerspectiveActionCollection _actions;
        public PerspectiveActionCollection Actions => _actions ?? (_actions = new PerspectiveActionCollection(this));
        private PerspectiveCalculationCollection _calculations;
        public PerspectiveCalculationCollection Calculations => _calculations ?? (_calculations = new PerspectiveCalculationCollection(this));
        public string DefaultMeasure { get; set; }
        private PerspectiveDimensionCollection _dimensions;
        public PerspectiveDimensionCollection Dimensions => _dimensions ?? (_dimensions = new PerspectiveDimensionCollection(this));
        private PerspectiveKpiCollection _kpis;
        public PerspectiveKpiCollection Kpis => _kpis ?? (_kpis = new PerspectiveKpiCollection(this));
        private PerspectiveMeasureGroupCollection _measureGroups;
        public PerspectiveMeasureGroupCollection MeasureGroups => _measureGroups ?? (_measureGroups = new PerspectiveMeasureGroupCollection(this));
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
    }

    public class PerspectiveAction : ModelComponent
    {
        private Action _action;
        public Action Action { get => _action ?? FindByID<Action>(ActionID); set { _action = value; ActionID = value?.ID; } }
        public string ActionID { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class PerspectiveAttribute : ModelComponent
    {
        private DimensionAttribute _attribute;
        public DimensionAttribute Attribute { get => _attribute ?? FindByID<DimensionAttribute>(AttributeID); set { _attribute = value; AttributeID = value?.ID; } }
        public bool AttributeHierarchyVisible { get; set; }
        public string AttributeID { get; set; }
        private CubeAttribute _cubeAttribute;
        public CubeAttribute CubeAttribute { get => _cubeAttribute; set => _cubeAttribute = Adopt(value); }
        public string DefaultMember { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Perspective ParentPerspective => FindAncestor<Perspective>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class PerspectiveCalculation : NamedComponent
    {
        public PerspectiveCalculation() { }
        public PerspectiveCalculation(string name) : base(name) { }
        public PerspectiveCalculation(string name, string id) : base(name, id) { }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
        public string Type { get; set; }
    }

    public class PerspectiveDimension : ModelComponent
    {
        private PerspectiveAttributeCollection _attributes;
        public PerspectiveAttributeCollection Attributes => _attributes ?? (_attributes = new PerspectiveAttributeCollection(this));
        private CubeDimension _cubeDimension;
        public CubeDimension CubeDimension { get => _cubeDimension ?? FindByID<CubeDimension>(CubeDimensionID); set { _cubeDimension = value; CubeDimensionID = value?.ID; } }
        public string CubeDimensionID { get; set; }
        private Dimension _dimension;
        public Dimension Dimension { get => _dimension ?? CubeDimension?.Dimension; set => _dimension = value; }
        private PerspectiveHierarchyCollection _hierarchies;
        public PerspectiveHierarchyCollection Hierarchies => _hierarchies ?? (_hierarchies = new PerspectiveHierarchyCollection(this));
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class PerspectiveHierarchy : ModelComponent
    {
        private CubeHierarchy _cubeHierarchy;
        public CubeHierarchy CubeHierarchy { get => _cubeHierarchy; set => _cubeHierarchy = Adopt(value); }
        private Hierarchy _hierarchy;
        public Hierarchy Hierarchy { get => _hierarchy ?? FindByID<Hierarchy>(HierarchyID); set { _hierarchy = value; HierarchyID = value?.ID; } }
        public string HierarchyID { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Perspective ParentPerspective => FindAncestor<Perspective>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class PerspectiveKpi : ModelComponent
    {
        private Kpi _kpi;
        public Kpi Kpi { get => _kpi ?? FindByID<Kpi>(KpiID); set { _kpi = value; KpiID = value?.ID; } }
        public string KpiID { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class PerspectiveMeasure : ModelComponent
    {
        private Measure _measure;
        public Measure Measure { get => _measure ?? FindByID<Measure>(MeasureID); set { _measure = value; MeasureID = value?.ID; } }
        public string MeasureID { get; set; }
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Perspective ParentPerspective => FindAncestor<Perspective>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class PerspectiveMeasureGroup : ModelComponent
    {
        private MeasureGroup _measureGroup;
        public MeasureGroup MeasureGroup { get => _measureGroup ?? FindByID<MeasureGroup>(MeasureGroupID); set { _measureGroup = value; MeasureGroupID = value?.ID; } }
        public string MeasureGroupID { get; set; }
        private PerspectiveMeasureCollection _measures;
        public PerspectiveMeasureCollection Measures => _measures ?? (_measures = new PerspectiveMeasureCollection(this));
        public Cube ParentCube => FindAncestor<Cube>();
        public Database ParentDatabase => FindAncestor<Database>();
        public Server ParentServer => FindAncestor<Server>();
    }

    public class ProactiveCaching : ModelComponent
    {
        public ProactiveCachingAggregationStorage AggregationStorage { get; set; }
        public bool Enabled { get; set; }
        public TimeSpan ForceRebuildInterval { get; set; }
        public TimeSpan Latency { get; set; }
        public ProactiveCachingOnlineMode OnlineMode { get; set; }
        public TimeSpan SilenceInterval { get; set; }
        public TimeSpan SilenceOverrideInterval { get; set; }
        private ProactiveCachingBinding _source;
        public ProactiveCachingBinding Source { get => _source; set => _source = Adopt(value); }
    }

    public class ProactiveCachingBinding : Binding
    {
    }

    public class ProactiveCachingIncrementalProcessingBinding : ProactiveCachingBinding
    {
        private IncrementalProcessingNotificationCollection _incrementalProcessingNotifications;
        public IncrementalProcessingNotificationCollection IncrementalProcessingNotifications => _incrementalProcessingNotifications ?? (_incrementalProcessingNotifications = new IncrementalProcessingNotificationCollection(this));
        public string RefreshInterval { get; set; }
    }

    public class ProactiveCachingInheritedBinding : ProactiveCachingBinding
    {
        public string NotificationTechnique { get; set; }
    }

    public class ProactiveCachingQueryBinding : ProactiveCachingBinding
    {
        private QueryNotificationCollection _queryNotifications;
        public QueryNotificationCollection QueryNotifications => _queryNotifications ?? (_queryNotifications = new QueryNotificationCollection(this));
        public string RefreshInterval { get; set; }
    }

    public class ProactiveCachingTablesBinding : ProactiveCachingBinding
    {
        public string NotificationTechnique { get; set; }
        private TableNotificationCollection _tableNotifications;
        public TableNotificationCollection TableNotifications => _tableNotifications ?? (_tableNotifications = new TableNotificationCollection(this));
    }

    public class QueryBinding : TabularBinding
    {
        public string DataSourceID { get; set; }
        public string QueryDefinition { get; set; }
    }

    public class QueryNotification : ModelComponent
    {
        public string Query { get; set; }
    }

    public class Relationship : NamedComponent
    {
        public Relationship() { }
        public Relationship(string name) : base(name) { }
        public Relationship(string name, string id) : base(name, id) { }
        public ActiveState ActiveState { get; set; }
        public CrossFilterDirection CrossFilterDirection { get; set; }
        public DefinitionType DefinitionType { get; set; }
        private RelationshipEnd _fromRelationshipEnd;
        public RelationshipEnd FromRelationshipEnd { get => _fromRelationshipEnd; set => _fromRelationshipEnd = Adopt(value); }
        public ProcessingState ProcessingState { get; set; }
        private RelationshipEnd _toRelationshipEnd;
        public RelationshipEnd ToRelationshipEnd { get => _toRelationshipEnd; set => _toRelationshipEnd = Adopt(value); }
        public bool Visible { get; set; }
    }

    public class RelationshipEnd : ModelComponent
    {
        private RelationshipEndAttributeCollection _attributes;
        public RelationshipEndAttributeCollection Attributes => _attributes ?? (_attributes = new RelationshipEndAttributeCollection(this));
        public string DimensionID { get; set; }
        public string Multiplicity { get; set; }
        private Role _role;
        public Role Role { get => _role ?? FindAncestor<Role>(); set => _role = Adopt(value); }
        private TranslationCollection _translations;
        public TranslationCollection Translations => _translations ?? (_translations = new TranslationCollection(this));
        private RelationshipEndVisualizationProperties _visualizationProperties;
        public RelationshipEndVisualizationProperties VisualizationProperties { get => _visualizationProperties; set => _visualizationProperties = Adopt(value); }
    }

    public class RelationshipEndAttribute : ModelComponent
    {
        public string AttributeID { get; set; }
    }

    public class RelationshipEndVisualizationProperties : ModelComponent
    {
        public int CommonIdentifierPosition { get; set; }
        public string ContextualNameRule { get; set; }
        public int DefaultDetailsPosition { get; set; }
        public int DisplayKeyPosition { get; set; }
        public int FolderPosition { get; set; }
        public bool IsDefaultImage { get; set; }
        public bool IsDefaultMeasure { get; set; }
        public int SortPropertiesPosition { get; set; }
    }

    public class Role : MajorObject
    {
        public Role() { }
        public Role(string name) : base(name) { }
        public Role(string name, string id) : base(name, id) { }
        private ExternalRoleMemberCollection _externalMembers;
        public ExternalRoleMemberCollection ExternalMembers => _externalMembers ?? (_externalMembers = new ExternalRoleMemberCollection(this));
        private RoleMemberCollection _members;
        public RoleMemberCollection Members => _members ?? (_members = new RoleMemberCollection(this));
    }

    public class RoleMember : NamedComponent
    {
        public RoleMember() { }
        public RoleMember(string name) : base(name) { }
        public RoleMember(string name, string id) : base(name, id) { }
        public string Sid { get; set; }
    }

    public class RowBinding : Binding
    {
        public string TableID { get; set; }
    }

    public class RowNumberBinding : Binding
    {
    }

    public partial class Server : MajorObject
    {
        public Server() { }
        public Server(string name) : base(name) { }
        public Server(string name, string id) : base(name, id) { }
        private AssemblyCollection _assemblies;
        public AssemblyCollection Assemblies => _assemblies ?? (_assemblies = new AssemblyCollection(this));
        public System.Collections.Specialized.StringCollection CaptureLog { get; set; } = new System.Collections.Specialized.StringCollection();
        public bool CaptureXml { get; set; }
        public int DefaultCompatibilityLevel { get; set; }
        public ServerEdition Edition { get; set; }
        public long EditionID { get; set; }
        public string ProductLevel { get; set; }
        public string ProductName { get; set; }
        private RoleCollection _roles;
        public RoleCollection Roles => _roles ?? (_roles = new RoleCollection(this));
        public ServerLocation ServerLocation { get; set; }
        public ServerMode ServerMode { get; set; }
        private ServerPropertyCollection _serverProperties;
        public ServerPropertyCollection ServerProperties => _serverProperties ?? (_serverProperties = new ServerPropertyCollection(this));
        private SessionTrace _sessionTrace;
        public SessionTrace SessionTrace { get => _sessionTrace; set => _sessionTrace = Adopt(value); }
        private TraceCollection _traces;
        public TraceCollection Traces => _traces ?? (_traces = new TraceCollection(this));
        public string Version { get; set; }
    }

    public class ServerProperty : NamedComponent
    {
        public ServerProperty() { }
        public ServerProperty(string name) : base(name) { }
        public ServerProperty(string name, string id) : base(name, id) { }
        public ServerPropertyCategory Category { get; set; }
        public string DefaultValue { get; set; }
        public bool DisplayFlag { get; set; }
        public string FolderName { get; set; }
        public string PendingValue { get; set; }
        public string PropertyName { get; set; }
        public bool RequiresRestart { get; set; }
        public string Type { get; set; }
        public string Units { get; set; }
        public string Value { get; set; }
    }

    public class SessionTrace : ModelComponent
    {
        public bool IsStarted { get; set; }
    }

    public class TableBinding : TabularBinding
    {
        public string DataSourceID { get; set; }
        public string DbSchemaName { get; set; }
        public string DbTableName { get; set; }
    }

    public class TableNotification : ModelComponent
    {
        public string DbSchemaName { get; set; }
        public string DbTableName { get; set; }
    }

    public class TabularBinding : Binding
    {
    }

    public class TimeAttributeBinding : Binding
    {
    }

    public class TimeBinding : Binding
    {
        public DateTime CalendarEndDate { get; set; }
        public int CalendarLanguage { get; set; }
        public DateTime CalendarStartDate { get; set; }
        public int FirstDayOfWeek { get; set; }
        public int FiscalFirstDayOfMonth { get; set; }
        public int FiscalFirstMonth { get; set; }
        public FiscalYearName FiscalYearName { get; set; }
        public int ManufacturingExtraMonthQuarter { get; set; }
        public int ManufacturingFirstMonth { get; set; }
        public int ManufacturingFirstWeekOfMonth { get; set; }
        public int ReportingFirstMonth { get; set; }
        public int ReportingFirstWeekOfMonth { get; set; }
        public ReportingWeekToMonthPattern ReportingWeekToMonthPattern { get; set; }
    }

    public class Trace : MajorObject
    {
        public Trace() { }
        public Trace(string name) : base(name) { }
        public Trace(string name, string id) : base(name, id) { }
        public bool Audit { get; set; }
        public bool AutoRestart { get; set; }
        private TraceEventCollection _events;
        public TraceEventCollection Events => _events ?? (_events = new TraceEventCollection(this));
        public string Filter { get; set; }
        public bool IsStarted { get; set; }
        public bool LogFileAppend { get; set; }
        public string LogFileName { get; set; }
        public bool LogFileRollover { get; set; }
        public long LogFileSize { get; set; }
        public DateTime StopTime { get; set; }
        public string XEvent { get; set; }
    }

    public class TraceEvent : ModelComponent
    {
        private TraceColumnCollection _columns;
        public TraceColumnCollection Columns => _columns ?? (_columns = new TraceColumnCollection(this));
        public TraceEventClass EventID { get; set; }
    }

    public class Translation : ModelComponent
    {
        public string Caption { get; set; }
        public string CollectionCaption { get; set; }
        public string Description { get; set; }
        public string DisplayFolder { get; set; }
        public int Language { get; set; }
    }

    public class UserDefinedGroupBinding : Binding
    {
        public string AttributeID { get; set; }
        private GroupCollection _groups;
        public GroupCollection Groups => _groups ?? (_groups = new GroupCollection(this));
    }
}
