/*
 * Gives a test id a start date and an end date, under its own id; neither date is nullable.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestSuppression
    {
        long Id { get; set; }

        long TestId { get; set; }
        
        DateTime StartDate { get; set; }

        DateTime EndDate { get; set; }
    }
}
