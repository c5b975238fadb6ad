// Stands in for the typed child collections (Add, Find, FindByName, indexers, Count, enumeration)
// of Analysis Services Tabular Object Model (Microsoft.AnalysisServices.Tabular): the members that the SSAS providers' extractors read.
using System;

namespace Microsoft.AnalysisServices.Tabular
{
    public class AttributeHierarchyAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public AttributeHierarchyAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class ColumnAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public ColumnAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class ColumnCollection : MetadataObjectCollection<Column>
    {
        public ColumnCollection(MetadataObject parent) : base(parent) { }
    }

    public class ColumnPermissionAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public ColumnPermissionAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class ColumnPermissionCollection : MetadataObjectCollection<ColumnPermission>
    {
        public ColumnPermissionCollection(MetadataObject parent) : base(parent) { }
    }

    public class CultureAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public CultureAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class CultureCollection : MetadataObjectCollection<Culture>
    {
        public CultureCollection(MetadataObject parent) : base(parent) { }
    }

    public class DataSourceAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public DataSourceAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class DataSourceCollection : MetadataObjectCollection<DataSource>
    {
        public DataSourceCollection(MetadataObject parent) : base(parent) { }
    }

    public class HierarchyAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public HierarchyAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class HierarchyCollection : MetadataObjectCollection<Hierarchy>
    {
        public HierarchyCollection(MetadataObject parent) : base(parent) { }
    }

    public class KPIAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public KPIAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class LevelAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public LevelAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class LevelCollection : MetadataObjectCollection<Level>
    {
        public LevelCollection(MetadataObject parent) : base(parent) { }
    }

    public class LinguisticMetadataAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public LinguisticMetadataAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class MeasureAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public MeasureAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class MeasureCollection : MetadataObjectCollection<Measure>
    {
        public MeasureCollection(MetadataObject parent) : base(parent) { }
    }

    public class ModelAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public ModelAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class ModelRoleCollection : MetadataObjectCollection<ModelRole>
    {
        public ModelRoleCollection(MetadataObject parent) : base(parent) { }
    }

    public class ModelRoleMemberCollection : MetadataObjectCollection<ModelRoleMember>
    {
        public ModelRoleMemberCollection(MetadataObject parent) : base(parent) { }
    }

    public class NamedExpressionAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public NamedExpressionAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class NamedExpressionCollection : MetadataObjectCollection<NamedExpression>
    {
        public NamedExpressionCollection(MetadataObject parent) : base(parent) { }
    }

    public class ObjectTranslationCollection : MetadataObjectCollection<ObjectTranslation>
    {
        public ObjectTranslationCollection(MetadataObject parent) : base(parent) { }
    }

    public class PartitionAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public PartitionAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class PartitionCollection : MetadataObjectCollection<Partition>
    {
        public PartitionCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public PerspectiveAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveCollection : MetadataObjectCollection<Perspective>
    {
        public PerspectiveCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveColumnAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public PerspectiveColumnAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveColumnCollection : MetadataObjectCollection<PerspectiveColumn>
    {
        public PerspectiveColumnCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveHierarchyAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public PerspectiveHierarchyAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveHierarchyCollection : MetadataObjectCollection<PerspectiveHierarchy>
    {
        public PerspectiveHierarchyCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveMeasureAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public PerspectiveMeasureAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveMeasureCollection : MetadataObjectCollection<PerspectiveMeasure>
    {
        public PerspectiveMeasureCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveTableAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public PerspectiveTableAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class PerspectiveTableCollection : MetadataObjectCollection<PerspectiveTable>
    {
        public PerspectiveTableCollection(MetadataObject parent) : base(parent) { }
    }

    public class RelationshipAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public RelationshipAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class RelationshipCollection : MetadataObjectCollection<Relationship>
    {
        public RelationshipCollection(MetadataObject parent) : base(parent) { }
    }

    public class TableAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public TableAnnotationCollection(MetadataObject parent) : base(parent) { }
    }

    public class TableCollection : MetadataObjectCollection<Table>
    {
        public TableCollection(MetadataObject parent) : base(parent) { }
    }

    public class TablePermissionCollection : MetadataObjectCollection<TablePermission>
    {
        public TablePermissionCollection(MetadataObject parent) : base(parent) { }
    }

    public class VariationAnnotationCollection : MetadataObjectCollection<Annotation>
    {
        public VariationAnnotationCollection(MetadataObject parent) : base(parent) { }
    }
}
