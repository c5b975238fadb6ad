/*
 * Names the two sides of a comparison, Actual and Expected, with None as the default zero member.
 */
namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public enum ComparisonSide
    {
        None,
        Actual,
        Expected
    }
}
