/*
 * Implements ILegiTestApiClient as a client that contacts nothing and answers every call with a
 * fixed value. It reports itself offline, without DocX press services and without needing
 * authorization. Upserts return a passed record with zero identifiers, inserts and context
 * recording report success, and queries return empty sequences, zero identifiers or null.
 * Connectivity checks report false while authorization checks report true.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.LegiTest.HostIntegration.Models;

namespace GarbeNix.LegiTest.HostIntegration
{
    public class InertApiClient : ILegiTestApiClient
    {
        public bool SupportsDocxPressServices => false;
        public bool RequiresAuthorization => false;

        public bool HasAuthorizationCredentials => false;

        public bool IsOnline => false;

        /// <summary>
        /// Ignores the suite id and always returns the resource string for the no-user case.
        /// </summary>
        public string UserName(Guid testSuiteId) { return Properties.Strings.InertApiClient_UserName_None; }

        public void ClearAuthorizationCredentials(Guid testSuiteId) { }

        /// <summary>
        /// Both identifiers are zero and the status is always Passed, so callers get a passing
        /// result although nothing is stored.
        /// </summary>
        public TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject)
        {
            return new TestObjectRecordModel(0, 0, Contracts.Core.TestObjectStatus.Passed);
        }

        /// <summary>
        /// Ignores the messages and gives the same fixed passing record as the two-argument
        /// overload.
        /// </summary>
        public TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject, IEnumerable<TestAnnotationModel> messages)
        {
            return new TestObjectRecordModel(0, 0, Contracts.Core.TestObjectStatus.Passed);
        }

        public bool RecordTestContext(TestObjectRunModel testObjectRun, IDictionary<string, string> contextIdentifiers) { return true; }

        public long Upsert(TestExceptionModel exception) { return 0; }

        public long Upsert(TestAssertModel assert) { return 0; }

        /// <summary>
        /// Ignores both arguments, including runAfterPush, and returns Guid.Empty instead of a push
        /// identifier.
        /// </summary>
        public Guid PushAssemblySet(IEnumerable<AssemblyItemModel> assemblyItems, bool runAfterPush = false) { return Guid.Empty; }
        public bool Insert(IEnumerable<TestKeyValuePairModel> keyValuePairs) { return true; }

        /// <summary>
        /// Returns false to match IsOnline, whereas VerifyAuthorization below returns true, so
        /// connectivity checks fail while authorization checks pass.
        /// </summary>
        public bool VerifyConnectivity() { return false; }

        public bool VerifyAuthorization() { return true; }

        public IEnumerable<TestObjectModel> GetRootTestObjects() { return Enumerable.Empty<TestObjectModel>(); }

        public IEnumerable<TestObjectTreeItemModel> GetPushedAssertTree(Guid id) { return Enumerable.Empty<TestObjectTreeItemModel>(); }

        public ObjectIdentifier GetRootIdForObject(Guid uniqueId) { return new ObjectIdentifier(0); }

        /// <summary>
        /// All three historical lookups return null whatever the id or time range.
        /// </summary>
        public TestAssertModel ReadHistoricalResult(Guid uniqueId) { return null; }

        public TestAssertModel ReadHistoricalResult(Guid uniqueId, int runsAgo) { return null; }

        public TestAssertModel ReadHistoricalResult(Guid uniqueId, DateTime fromUtc, DateTime toUtc) { return null; }

        public IEnumerable<TestAnnotationTypeModel> GetAllAnnotationTypes() { return Enumerable.Empty<TestAnnotationTypeModel>(); }

        public IEnumerable<CoverageReportModel> GetCoverageReports() { return Enumerable.Empty<CoverageReportModel>(); }

        public CalculatedCoverageReportModel GetCoverageReport(long id, bool includePartial = false) { return null; }
    }
}
