/*
 * Describes a test object record: its id, optional parent id, unique Guid, name, object and step
 * kinds, optional count of available tests and a trash flag.
 */
using System;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObject
    {
        long Id { get; set; }

        long? ParentId { get; set; }

        Guid TestObjectUniqueId { get; set; }

        string TestObjectName { get; set; }

        TestObjectType TestObjectType { get; set; }

        TestStepType TestStepType { get; set; }

        long? NumberOfTestsAvailable { get; set; }

        bool IsTrash { get; set; }
    }
}
