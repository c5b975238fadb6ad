/*
 * Declares a return-format enumeration (Json 1, Xml 2, String 3) inside an instantiable container
 * class.
 */
using System;

namespace GarbeNix.TaskFactory.Components
{
    public class Enums
    {
        public Enums() { }

        public enum RestApiReturnFormat
        {
            Json = 1,
            Xml = 2,
            String = 3
        }
    }
}
