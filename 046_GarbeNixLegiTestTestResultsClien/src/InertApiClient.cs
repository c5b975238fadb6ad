/*
 * Stands in for the server client when publishing is off or no address is set. Every method
 * returns at once without doing any work, giving zeros, an empty GUID, empty sequences, null or a
 * fixed boolean. RecordTestContext and Insert report true, so a run carries on, while
 * VerifyConnectivity reports false, so a connectivity check shows that no server is reached.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;
using GarbeNix.LegiTest.TestResults.Models.Models;

namespace GarbeNix.LegiTest.TestResults.ClientApi
{
    public class InertApiClient:ILegiTestApiClient
    {
        public TestObjectRecord Upsert(TestObjectRun testObjectRun, TestObject testObject)
        {
            // Both ids are 0 and the status is NotDefined. The overload that takes messages
            // returns the same record, so those messages are dropped.
            return new TestObjectRecord(0,0, Contracts.Core.TestObjectStatus.NotDefined);
        }

        public TestObjectRecord Upsert(TestObjectRun testObjectRun, TestObject testObject, IEnumerable<TestMessageContainer> messages)
        {
            return new TestObjectRecord(0,0, Contracts.Core.TestObjectStatus.NotDefined);
        }

        public bool RecordTestContext(TestObjectRun testObjectRun, IDictionary<string, string> contextIdentifiers)
        {
            // Reports true although nothing is stored.
            return true;
        }

        public long Upsert(TestException exception)
        {
            return 0;
        }

        public long Upsert(TestAssert assert)
        {
            return 0;
        }

        public Guid PushAssemblySet(IEnumerable<AssemblyItem> assemblyItems, bool runAfterPush = false)
        {
            // Guid.Empty marks that no set was pushed; asking this client for that set's tree
            // still yields an empty sequence.
            return Guid.Empty;
        }

        public bool Insert(IEnumerable<TestKeyValuePair> keyValuePairs)
        {
            return true;
        }

        public bool VerifyConnectivity()
        {
            // The only check here that reports false, so a caller testing connectivity sees that
            // no server is there.
            return false;
        }

        public IEnumerable<ITestObject> GetRootTestObjects()
        {
            // Sequence reads return empty sequences rather than null, so callers can enumerate
            // them without a null check.
            return Enumerable.Empty<ITestObject>();
        }

        public IEnumerable<ITestObjectTreeItem> GetPushedAssertTree(Guid id)
        {
            return Enumerable.Empty<ITestObjectTreeItem>();
        }

        public long GetRootIdForObject(Guid uniqueId)
        {
            return 0;
        }

        public ITestAssert ReadHistoricalResult(Guid uniqueId)
        {
            // Single-result reads return null, so callers must check for null, unlike with the
            // sequence reads.
            return null;
        }

        public ITestAssert ReadHistoricalResult(Guid uniqueId, int runsAgo)
        {
            return null;
        }

        public ITestAssert ReadHistoricalResult(Guid uniqueId, DateTime fromUtc, DateTime toUtc)
        {
            return null;
        }

        public IEnumerable<ITestAssert> ReadHistoricalResults(Guid uniqueId, int latestNumberOfRuns)
        {
            return Enumerable.Empty<ITestAssert>();
        }

        public IEnumerable<ITestAssert> ReadHistoricalResults(Guid uniqueId, DateTime latestDateTimeUtc, int latestNumberOfRuns)
        {
            return Enumerable.Empty<ITestAssert>();
        }

        public IEnumerable<ITestAssert> ReadHistoricalResults(Guid uniqueId, DateTime fromUtc, DateTime toUtc)
        {
            return Enumerable.Empty<ITestAssert>();
        }

        public IEnumerable<ITestAssert> ReadHistoricalResults(Guid uniqueId, DateTime latestDateTimeUtc)
        {
            return Enumerable.Empty<ITestAssert>();
        }

        public IEnumerable<ITestMessageType> GetAllMessageTypes()
        {
            return Enumerable.Empty<ITestMessageType>();
        }

        public IEnumerable<ICoverageReport> GetCoverageReports()
        {
            return Enumerable.Empty<ICoverageReport>();
        }

        public CalculatedCoverageReport GetCoverageReport(long id, bool includePartial = false)
        {
            // Returns null rather than an empty report, whatever id or includePartial is passed.
            return null;
        }

        public long Upsert(ITestableObjectPath testableObjectPath)
        {
            // Returns 0, the same as the other id-returning Upserts.
            return 0;
        }
    }
}
