/*
 * Holds the prefix and URI of one XML namespace for an endpoint; the loader turns missing values
 * into empty strings.
 */
using System;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using GarbeNix.Common.Rest;
using GarbeNix.TaskFactory.Extensions;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.Models
{
    public class RestApiXmlNamespace
    {
        public string Prefix { get; set; }
        public string Uri { get; set; }
    }
}
