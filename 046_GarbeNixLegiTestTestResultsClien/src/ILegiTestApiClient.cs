/*
 * Declares what a results client offers: writing test objects, runs, contexts, asserts,
 * exceptions, key-value pairs, assembly sets and object paths, and reading back object trees,
 * historical asserts, message types and coverage reports. The factory returns either a client
 * built from a server address or the inert client, both through this interface, so callers need
 * not check whether publishing is enabled.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;
using GarbeNix.LegiTest.TestResults.Models.Models;

namespace GarbeNix.LegiTest.TestResults.ClientApi
{

    public interface ILegiTestApiClient
    {
        /// <summary>
        /// Two overloads differ only by an optional set of messages; both return a
        /// TestObjectRecord.
        /// </summary>
        TestObjectRecord Upsert(TestObjectRun testObjectRun, TestObject testObject);

        TestObjectRecord Upsert(TestObjectRun testObjectRun, TestObject testObject,
            IEnumerable<TestMessageContainer> messages);

        bool RecordTestContext(TestObjectRun testObjectRun, IDictionary<string, string> contextIdentifiers);

        /// <summary>
        /// Single-item Upserts return a long, which the inert client always sets to 0.
        /// </summary>
        long Upsert(TestException exception);
        long Upsert(TestAssert assert);


        /// <summary>
        /// Callers that omit runAfterPush pass false.
        /// </summary>
        Guid PushAssemblySet(IEnumerable<AssemblyItem> assemblyItems,bool runAfterPush = false);

        bool Insert(IEnumerable<TestKeyValuePair> keyValuePairs);
        bool VerifyConnectivity();
        IEnumerable<ITestObject> GetRootTestObjects();

        IEnumerable<ITestObjectTreeItem> GetPushedAssertTree(Guid id);

        long GetRootIdForObject(Guid uniqueId);
        ITestAssert ReadHistoricalResult(Guid uniqueId);
        /// <summary>
        /// The single-result reads return one ITestAssert; the inert client returns null for each
        /// of them.
        /// </summary>
        ITestAssert ReadHistoricalResult(Guid uniqueId, int runsAgo);
        ITestAssert ReadHistoricalResult(Guid uniqueId, DateTime fromUtc, DateTime toUtc);
        IEnumerable<ITestAssert> ReadHistoricalResults(Guid uniqueId,int latestNumberOfRuns);

        IEnumerable<ITestAssert> ReadHistoricalResults(Guid uniqueId, DateTime latestDateTimeUtc,
            int latestNumberOfRuns);

        IEnumerable<ITestAssert> ReadHistoricalResults(Guid uniqueId, DateTime fromUtc, DateTime toUtc);
        IEnumerable<ITestAssert> ReadHistoricalResults(Guid uniqueId, DateTime latestDateTimeUtc);


        IEnumerable<ITestMessageType> GetAllMessageTypes();
      

        IEnumerable<ICoverageReport> GetCoverageReports();

        /// <summary>
        /// Callers that omit includePartial pass false.
        /// </summary>
        CalculatedCoverageReport GetCoverageReport(long id, bool includePartial = false);

        long Upsert(ITestableObjectPath testableObjectPath);
    }
}
