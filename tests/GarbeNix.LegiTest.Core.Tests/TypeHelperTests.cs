using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Core.Helper;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    public class TypeHelperTests
    {
        [Fact]
        public void GenericTypeNameLosesEveryVersionAndStillLoads()
        {
            var name = typeof(Dictionary<string, int>).UnversionedAssemblyQualifiedName();

            Assert.DoesNotContain("Version=", name);
            Assert.Equal(typeof(Dictionary<string, int>), Type.GetType(name));
        }
    }
}
