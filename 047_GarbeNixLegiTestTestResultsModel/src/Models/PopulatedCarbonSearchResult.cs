/*
 * One search hit: object name, type, path and solution item id, with the last status and an
 * optional time of last test.
 */
using System;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class PopulatedCarbonSearchResult : ICarbonObjectSearchResult
    {
        public string ObjectName { get; set; }

        public string ObjectType { get; set; }

        public string Path { get; set; }

        public Guid SolutionItemId { get; set; }

        public TestObjectStatus LastStatus { get; set; }

        /// <summary>
        /// Nullable, so a hit with no recorded test time can be expressed.
        /// </summary>
        public DateTime? LastTested { get; set; }
    }
}
