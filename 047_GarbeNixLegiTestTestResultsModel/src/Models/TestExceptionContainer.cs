/*
 * Wraps one TestException. The parameterised constructor throws ArgumentNullException on null, and
 * the empty one leaves TestException null.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestExceptionContainer
    {
        public TestExceptionContainer() { }

        public TestExceptionContainer(TestException testException)
        {
            if (testException == null) throw new ArgumentNullException("testException");
            TestException = testException;
        }

        public TestException TestException { get; set; }
    }
}
