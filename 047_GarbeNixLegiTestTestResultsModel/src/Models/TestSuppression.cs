/*
 * Suppression window for a test, given by TestId with start and end dates, plus a copy constructor
 * from the interface.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestSuppression : ITestSuppression
    {
        public virtual long Id { get; set; }

        public virtual long TestId { get; set; }

        public virtual DateTime StartDate { get; set; }

        public virtual DateTime EndDate { get; set; }

        public TestSuppression()
        { }

        /// <summary>
        /// Copies all four members from any ITestSuppression. Nothing checks that EndDate falls
        /// after StartDate, and a null argument throws NullReferenceException.
        /// </summary>
        public TestSuppression(ITestSuppression testSuppression)
        {
            this.Id = testSuppression.Id;
            this.TestId = testSuppression.TestId;
            this.StartDate = testSuppression.StartDate;
            this.EndDate = testSuppression.EndDate;
        }
    }
}
