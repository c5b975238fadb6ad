/*
 * Declares what a host needs to work with a test server. It can check connectivity and
 * credentials, and record run results, asserts, exceptions and key-value pairs. It can also push
 * assembly sets and read object trees, historical assert results and coverage reports. Only
 * signatures are given, so each implementation sets the behavior.
 */
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.HostIntegration.Models;
using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.HostIntegration {
  public interface ILegiTestApiClient {
    Boolean SupportsDocxPressServices { get; }
    Boolean RequiresAuthorization { get; }
    Boolean HasAuthorizationCredentials { get; }
    Boolean IsOnline { get; }
    String UserName(Guid testSuiteId);
    void ClearAuthorizationCredentials(Guid testSuiteId);
    Boolean VerifyConnectivity();
    Boolean VerifyAuthorization();
    TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject);
    TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject, IEnumerable<TestAnnotationModel> messages);
    Boolean RecordTestContext(TestObjectRunModel testObjectRun, IDictionary<String, String> contextIdentifiers);
    long Upsert(TestExceptionModel exception);
    long Upsert(TestAssertModel assert);
    bool Insert(IEnumerable<TestKeyValuePairModel> keyValuePairs);
    IEnumerable<TestAnnotationTypeModel> GetAllAnnotationTypes();
    /// <summary>
    /// Returns a Guid for the pushed set, and callers that omit runAfterPush pass false.
    /// </summary>
    Guid PushAssemblySet(IEnumerable<AssemblyItemModel> assemblyItems, Boolean runAfterPush = false);
    IEnumerable<TestObjectModel> GetRootTestObjects();
    IEnumerable<TestObjectTreeItemModel> GetPushedAssertTree(Guid id);
    ObjectIdentifier GetRootIdForObject(Guid uniqueId);
    TestAssertModel ReadHistoricalResult(Guid uniqueId);
    /// <summary>
    /// The overloads pick a past assert result by unique id alone, by a count of runs back, or by a
    /// UTC time window.
    /// </summary>
    TestAssertModel ReadHistoricalResult(Guid uniqueId, Int32 runsAgo);
    TestAssertModel ReadHistoricalResult(Guid uniqueId, DateTime fromUtc, DateTime toUtc);
    IEnumerable<CoverageReportModel> GetCoverageReports();
    /// <summary>
    /// Callers that omit includePartial pass false.
    /// </summary>
    CalculatedCoverageReportModel GetCoverageReport(Int64 id, bool includePartial = false);
  }
}
