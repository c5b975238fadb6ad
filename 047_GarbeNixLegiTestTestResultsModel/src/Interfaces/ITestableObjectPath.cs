/*
 * Pairs an id with an object path string.
 */
namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestableObjectPath
    {
        long Id { get; set; }

        string ObjectPath { get; set; }
    }
}
