/*
 * Holds a list of TestKeyValuePair. Every constructor leaves the list non-null and free of null
 * entries, though the public setter can later replace it.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestKeyValuePairContainer
    {
        /// <summary>
        /// Chains to the sequence constructor with an empty sequence, so TestKeyValuePairs starts
        /// as an empty list rather than null.
        /// </summary>
        public TestKeyValuePairContainer()
            : this(Enumerable.Empty<TestKeyValuePair>())
        {
        }

        public TestKeyValuePairContainer(TestKeyValuePair testKeyValuePair)
        {
            if (testKeyValuePair == null) throw new ArgumentNullException("testKeyValuePair");
            TestKeyValuePairs = new List<TestKeyValuePair>
                {
                    testKeyValuePair
                };
        }

        /// <summary>
        /// Null entries are dropped, e.g. {a, null, b} gives a list of two. The result is a new
        /// list, so later changes to the source don't show here.
        /// </summary>
        public TestKeyValuePairContainer(IEnumerable<TestKeyValuePair> testKeyValuePairs)
        {
            if (testKeyValuePairs == null) throw new ArgumentNullException("testKeyValuePairs");
            TestKeyValuePairs = new List<TestKeyValuePair>(testKeyValuePairs.Where(x => x != null));
        }

        public List<TestKeyValuePair> TestKeyValuePairs { get; set; }
    }
}
