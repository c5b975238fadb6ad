/*
 * Contract for the calls a client makes to the online service: upserting test object runs,
 * exceptions and asserts, recording run context and key-value pairs, pushing assembly sets, and
 * reading object trees, historical results and annotation types, plus connectivity and
 * authorization checks.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.HostIntegration.Models;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    internal interface IOnlineRestClient
    {
        TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject, IEnumerable<TestAnnotationModel> messages);
        bool RecordTestContext(long testObjectRunId, IDictionary<string, string> contextIdentifiers);
        long Upsert(TestExceptionModel exception);
        long Upsert(TestAssertModel assert);
        bool Insert(IEnumerable<TestKeyValuePairModel> keyValuePairs);
        /// <summary>
        /// runAfterPush defaults to false, so a call that leaves it out only pushes the set.
        /// </summary>
        Guid PushAssemblySet(IEnumerable<AssemblyItemModel> assemblyItems, bool runAfterPush = false);
        IEnumerable<TestObjectModel> GetRootTestObjects();
        TestObjectTreeItemModel GetPushedAssertTree(Guid uniqueId);
        Guid GetRootIdForObject(Guid uniqueId);
        TestAssertModel ReadHistoricalResult(string requestString);
        IEnumerable<TestAnnotationTypeModel> GetAllAnnotationTypes();
        bool VerifyConnectivity();
        bool VerifyAuthorization();
    }
}
