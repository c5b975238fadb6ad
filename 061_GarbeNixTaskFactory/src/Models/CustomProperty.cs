/*
 * Plain holder for one component custom property: its name, untyped value, numeric ID,
 * identification string and a ContainsID flag.
 */
namespace GarbeNix.TaskFactory.Models
{
    public class CustomProperty
    {
        public CustomProperty()
        {
        }

        public string Name { get; set; }

        public object Value { get; set; }

        public int ID { get; set; }

        public string IdentificationString { get; set; }

        public bool ContainsID { get; set; }
    }
}
