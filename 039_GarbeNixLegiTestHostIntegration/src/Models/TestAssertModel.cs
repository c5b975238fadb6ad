/*
 * Records one assertion outcome within the run given by TestObjectRunId.
 */
using System;

namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class TestAssertModel
    {
        public long Id { get; set; }
        public long TestObjectRunId { get; set; }

        public bool Pass { get; set; }
        /// <summary>
        /// The expected and actual type names pair with the ExpectedResult and ActualResult byte
        /// arrays below.
        /// </summary>
        public string ExpectedObjectType { get; set; }
        public string ActualObjectType { get; set; }

        public byte[] ActualResult { get; set; }
        public byte[] ExpectedResult { get; set; }

        public DateTime Timestamp { get; set; }

        public string AssertName { get; set; }
    }
}
