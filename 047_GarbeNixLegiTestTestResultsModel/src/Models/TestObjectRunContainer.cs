/*
 * Bundles one run, its test object and the run's messages, rejecting null parts in the filled
 * constructors.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestObjectRunContainer
    {
        public TestObjectRunContainer() { }

        /// <summary>
        /// Delegates with an empty message sequence, so Messages becomes an empty list, not null.
        /// </summary>
        public TestObjectRunContainer(TestObjectRun objectRunModel, TestObject objectModel)
            : this(objectRunModel, objectModel, Enumerable.Empty<TestMessageContainer>())
        {
        }

        /// <summary>
        /// All three arguments must be non-null. Messages is copied into a new list, and null
        /// entries inside it are kept.
        /// </summary>
        public TestObjectRunContainer(TestObjectRun objectRunModel, TestObject objectModel, IEnumerable<TestMessageContainer> messages)
        {
            if (objectRunModel == null) throw new ArgumentNullException("objectRunModel");
            if (objectModel == null) throw new ArgumentNullException("objectModel");
            if (messages == null) throw new ArgumentNullException("messages");

            ObjectRunModel = objectRunModel;
            ObjectModel = objectModel;
            Messages = new List<TestMessageContainer>(messages);
        }

        public TestObjectRun ObjectRunModel { get; set; }

        public TestObject ObjectModel { get; set; }

        public List<TestMessageContainer> Messages { get; set; }
    }
}
