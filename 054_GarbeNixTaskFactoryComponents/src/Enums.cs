/*
 * Holds enumerations; RestApiReturnFormat numbers Json, Xml and String from 1.
 */
namespace GarbeNix.TaskFactory.Components{
    public class Enums{


        public enum RestApiReturnFormat{
            Json = 1,
            Xml = 2,
            String = 3,
        }
    }
}
