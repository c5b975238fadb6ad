/*
 * Holds a string value for one parameter, optionally tied to a test object run.
 */
namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestParameterValue
    {
        long Id { get; set; }

        long? TestObjectRunId { get; set; }

        long ParameterId { get; set; }

        string Value { get; set; }
    }
}
