using System;
using System.ComponentModel;
using GarbeNix.LegiTest.Core.Schema;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class SuiteTests
    {
        [Fact]
        public void SuiteConstructionIsRefusedWithoutALicence()
        {
            // The licence check in the suite's constructor stays in force; the other tests begin behind it.
            var ex = Record.Exception(() => new TestSuite());
            Assert.NotNull(ex);
            Assert.True(ex is LicenseException || ex is InvalidOperationException, ex.GetType().FullName);
        }
    }
}
