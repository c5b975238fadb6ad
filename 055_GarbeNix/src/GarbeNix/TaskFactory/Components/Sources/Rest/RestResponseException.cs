/*
 * Exception carrying only a message, raised when a REST response signals an error.
 */
using System;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    public class RestResponseException : Exception
    {
        public RestResponseException(string message) : base(message)
        {
            
        }
    }
}
