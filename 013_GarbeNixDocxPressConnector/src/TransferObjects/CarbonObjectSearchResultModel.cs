/*
 * Plain data holder for one search result: an object's name, type, path and solution item
 * identifier.
 */
using System;

namespace GarbeNix.DocxPressConnector.TransferObjects
{
    public class CarbonObjectSearchResultModel
    {
        public string ObjectName { get; set; }

        public string ObjectType { get; set; }

        public string Path { get; set; }

        public Guid SolutionItemId { get; set; }
    }
}
