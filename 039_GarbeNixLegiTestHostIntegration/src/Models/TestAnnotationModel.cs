/*
 * Holds an annotation's text together with the name and description of its type.
 */
namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class TestAnnotationModel
    {
        public string AnnotationContent { get; set; }

        public string AnnotationTypeName { get; set; }

        public string AnnotationTypeDescription { get; set; }
    }
}
