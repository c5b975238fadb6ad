/*
 * Labels which side of a comparison a value comes from.
 */
namespace GarbeNix.LegiTest.Contracts.Core
{
   public enum ComparisonSide
    {
       /// <summary>
       /// Zero, so a default value means no side.
       /// </summary>
       None = 0,
       Actual = 1,
       Expected = 2
    }
}
