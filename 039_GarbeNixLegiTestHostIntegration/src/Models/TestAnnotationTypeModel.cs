/*
 * Holds one annotation type: its id, name and description.
 */
namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class TestAnnotationTypeModel
    {
        public long Id { get; set; }

        public string TypeName { get; set; }

        public string Description { get; set; }
    }
}
