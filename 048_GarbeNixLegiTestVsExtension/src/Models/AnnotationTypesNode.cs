namespace GarbeNix.LegiTest.VsExtension.Models
{
  using System.Runtime.InteropServices;
  using System.Windows.Media;

  using GarbeNix.LegiTest.Core.Helper;

  /// <summary>
  /// Container "node" for annotation type configuration in the test suite designer.
  /// </summary>
  [ComVisible(false)]
  public class AnnotationTypesNode : TestSuiteSupplementalNode
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="AnnotationTypesNode"/> class.
    /// </summary>
    public AnnotationTypesNode()
      : base(Resources.AnnotationTypesNode_AnnotationTypesNode_Annotation_Types, Resources.AnnotationTypesNode_AnnotationTypesNode_annotation_type_configuration, Geometry.Parse("M8.6,17.6L32,17.6 32,21.1 8.6,21.1z M2.6,16.8C4.0,16.8 5.2,17.9 5.2,19.4 5.2,20.8 4.0,22.0 2.6,22.0 1.1,22.0 0,20.8 0,19.4 0,17.9 1.1,16.8 2.6,16.8z M8.6,8.9L32,8.9 32,12.4 8.6,12.4z M2.6,8.0C4.0,8.0 5.2,9.2 5.2,10.6 5.2,12.1 4.0,13.2 2.6,13.2 1.1,13.2 0,12.1 0,10.6 0,9.2 1.1,8.0 2.6,8.0z M8.6,0.8L32,0.8 32,4.2 8.6,4.2z M2.6,0C4.0,1.6E-08 5.2,1.1 5.2,2.6 5.2,4.0 4.0,5.2 2.6,5.2 1.1,5.2 0,4.0 0,2.6 0,1.1 1.1,1.6E-08 2.6,0z"))
    {
    }
  }
}
