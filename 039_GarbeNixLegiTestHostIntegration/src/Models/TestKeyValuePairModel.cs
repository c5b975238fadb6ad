/*
 * Stores one key/value string pair for the run given by TestObjectRunId.
 */
namespace GarbeNix.LegiTest.HostIntegration.Models
{
    public class TestKeyValuePairModel
    {
        public long Id { get; set; }
        public long TestObjectRunId { get; set; }

        public string Key { get; set; }
        public string Value { get; set; }
    }
}
