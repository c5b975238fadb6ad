/*
 * Names one parameter that belongs to a test object, under its own id.
 */
namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestParameter
    {
        long Id { get; set; }

        long TestObjectId { get; set; }

        string ParameterName { get; set; }
    }
}
