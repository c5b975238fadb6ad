/*
 * Links a tag id to a test object id, under its own id.
 */
namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObjectTag
    {
        long Id { get; set; }

        long TagId { get; set; }

        long TestObjectId { get; set; }
    }
}
