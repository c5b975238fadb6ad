/*
 * Record for a test object: id, optional parent id, unique Guid, name, object and step type, an
 * optional count of available tests and a trash flag.
 */
using System;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestObject : Interfaces.ITestObject
    {
        public virtual long Id { get; set; }

        public virtual long? ParentId { get; set; }

        public virtual Guid TestObjectUniqueId { get; set; }

        public virtual string TestObjectName { get; set; }

        public virtual TestObjectType TestObjectType { get; set; }

        public virtual TestStepType TestStepType { get; set; }

        /// <summary>
        /// Returns the name, or an empty string when the name is null, empty or only whitespace, so
        /// a whitespace-only name prints as empty.
        /// </summary>
        public override string ToString()
        {
            if (!string.IsNullOrWhiteSpace(TestObjectName))
            {
                return TestObjectName;
            }

            return string.Empty;
        }

        public virtual long? NumberOfTestsAvailable { get; set; }

        public virtual bool IsTrash { get; set; }
    }
}
