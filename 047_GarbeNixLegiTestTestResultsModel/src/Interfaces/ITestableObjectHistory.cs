/*
 * Links a testable object id to a test object run id, under its own id.
 */
namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestableObjectHistory
    {
        long Id { get; set; }

        long TestObjectRunId { get; set; }

        long TestableObjectId { get; set; }
    }
}
