/*
 * Wraps one TestAssert and ensures the wrapped assert has a name.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestAssertContainer
    {
        public TestAssertContainer() { }

        /// <summary>
        /// Rejects null. A null or empty AssertName is set to "Assert" on the passed object itself,
        /// so the caller's instance changes too.
        /// </summary>
        public TestAssertContainer(TestAssert testAssert)
        {
            if (testAssert == null) throw new ArgumentNullException("testAssert");
            if (string.IsNullOrEmpty(testAssert.AssertName))
            {
                testAssert.AssertName = "Assert";
            }

            TestAssert = testAssert;
        }

        public TestAssert TestAssert { get; set; }
    }
}
