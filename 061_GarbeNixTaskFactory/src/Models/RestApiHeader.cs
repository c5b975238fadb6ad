/*
 * Holds the name and value of one header from an endpoint's Headers section; either may be empty.
 */
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.TaskFactory.Extensions;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiHeader
    {
        public string Name { get; set; }
        public string Value { get; set; }
    }
}
