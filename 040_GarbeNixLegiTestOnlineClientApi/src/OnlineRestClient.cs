/*
 * Service client for test results: it turns host-side models into request models through Mapping,
 * sends them as JSON through the OAuth-aware client, and maps the replies back. Write methods
 * create or update runs, exceptions, asserts, key-value pairs and assembly sets. Read methods page
 * through root test objects and follow a test object to its latest run. With OAuthRestClient in
 * place, a 4xx or 5xx reply arrives as an exception rather than as a return value.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.HostIntegration.Models;
using GarbeNix.LegiTest.Online.ClientApi.Models;
using RestSharp;
using IHttpResponse = RestSharp.IRestResponse;
using IHttpRequest = RestSharp.IRestRequest;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    internal class OnlineRestClient : IOnlineRestClient
    {
        readonly IRestClient _restClient;
        readonly IOAuthRestClient _client;
        readonly JsonSerializer _jsonSerializer;

        internal OnlineRestClient(IRestClient client, IOAuthRestClient oauthClient)
        {
            _restClient = client;
            _client = oauthClient;
            _jsonSerializer = new JsonSerializer();
        }

        /// <summary>
        /// Both fields share one RestClient, so calls with and without a token go to the same base
        /// address.
        /// </summary>
        public OnlineRestClient(string baseAddress, Guid testSuiteId)
        {
            _restClient = new RestClient(baseAddress);
            _client = new OAuthRestClient(_restClient, testSuiteId);
            _jsonSerializer = new JsonSerializer();
        }

        IHttpRequest CreateRequest(string resource, Method method = Method.GET)
        {
            var result = new RestRequest(resource, method) { JsonSerializer = _jsonSerializer, RequestFormat = DataFormat.Json };
            result.AddHeader("Accept", "application/json");
            return result;
        }

        #region Upsert Methods

        public TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject, IEnumerable<TestAnnotationModel> messages)
        {
            // An Id of zero or less marks a new run, which is POSTed to the collection. Any other
            // Id is PUT to the run's own address.
            var request = testObjectRun.Id <= 0 ? CreateRequest("/api/v1/testRuns", Method.POST) : CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testRuns/{0}", testObjectRun.Id), Method.PUT);
            var body = new TestObjectRunContainerRequestModel(Mapping.Map(testObjectRun), Mapping.Map(testObject), messages.Select(Mapping.Map));
            request.AddBody(body);
            // An empty response body becomes an empty response model, so the mapper always
            // receives an object.
            return Mapping.Map(_client.ExecuteAndDeserialize<TestObjectRunsPostResponseModel>(request) ?? new TestObjectRunsPostResponseModel());
        }

        public bool RecordTestContext(long testObjectRunId, IDictionary<string, string> contextIdentifiers)
        {
            var request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testRuns/{0}/parameters", testObjectRunId), Method.POST);
            request.AddBody(contextIdentifiers);
            // Only 201 Created counts as success; other codes below 400, such as 200 or 204,
            // return false.
            return _client.Execute(request).StatusCode == HttpStatusCode.Created;
        }

        public long Upsert(TestExceptionModel exception)
        {
            var request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testRuns/{0}/exceptions", exception.TestObjectRunId), Method.POST);
            request.AddBody(Mapping.Map(exception));
            // The response body must be the new id as plain digits. An empty or non-numeric body
            // makes long.Parse throw.
            return long.Parse(_client.Execute(request).Content, CultureInfo.InvariantCulture);
        }

        public long Upsert(TestAssertModel assert)
        {
            var request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testRuns/{0}/asserts", assert.TestObjectRunId), Method.POST);
            request.AddBody(Mapping.Map(assert));
            return long.Parse(_client.Execute(request).Content, CultureInfo.InvariantCulture);
        }

        #endregion

        public bool Insert(IEnumerable<TestKeyValuePairModel> keyValuePairs)
        {
            // ToLookup groups the pairs by run so that each run gets a single POST. An empty input
            // sends nothing and returns true.
            foreach (var grouping in keyValuePairs.ToLookup(x => x.TestObjectRunId))
            {
                var request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testRuns/{0}/keyValuePairs", grouping.Key), Method.POST);
                request.AddBody(Mapping.Map(grouping));
                // 204 and 201 both count as success. The first other code returns false at once,
                // so groups already sent stay recorded and the remaining groups are skipped.
                switch (_client.Execute(request).StatusCode)
                {
                    case HttpStatusCode.NoContent:
                    case HttpStatusCode.Created:
                        break;

                    default:
                        return false;
                }
            }

            return true;
        }

        public Guid PushAssemblySet(IEnumerable<AssemblyItemModel> assemblyItems, bool runAfterPush = false)
        {
            var assemblyItemsArr = assemblyItems.ToList();
            // The set id is the first item's EntryPointUniqueId; with no items it is the default
            // Guid.
            var assemblySetId = assemblyItemsArr.Select(x => x.EntryPointUniqueId).FirstOrDefault();

            var body = new AssemblySetRequestModel { AssemblyItems = assemblyItemsArr.Select(Mapping.Map).ToList() };

            var request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/assemblySets/{0}", assemblySetId), Method.PUT);

            using (var ms = new MemoryStream())
            {
                // The gzip and writer streams are closed before ms.ToArray so the compressed data
                // and the gzip trailer are flushed. ToArray still works after GZipStream has
                // closed the MemoryStream.
                using (var gzip = new GZipStream(ms, CompressionMode.Compress))
                using (var writer = new StreamWriter(gzip))
                {
                    writer.Write(request.JsonSerializer.Serialize(body));
                }

                var gzippedContent = ms.ToArray();
                request.AddHeader("Content-Encoding", "gzip");
                // The compressed bytes become the raw body with a JSON content type, and the
                // Content-Encoding header tells the server to decompress them.
                request.AddParameter("application/json", gzippedContent, ParameterType.RequestBody);
            }

            var response = _client.Execute(request);
            // Only 200 OK returns the set id; any other code below 400 returns Guid.Empty.
            return response.StatusCode == HttpStatusCode.OK ? assemblySetId : Guid.Empty;
        }

        public IEnumerable<TestObjectModel> GetRootTestObjects()
        {
            var result = new List<TestObjectModel>();
            var stopRequest = false;
            var currentPage = 0;
            const int pageSize = 50;
            while (!stopRequest)
            {
                // currentPage holds an item offset, not a page number. It advances by pageSize, so
                // requests go to offsets 0, 50, 100 and so on.
                var request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testObjects?parentId=root&offset={0}&limit={1}", currentPage, pageSize));
                var response = _client.ExecuteAndDeserialize<PagedResultsResponseModel<TestObjectExtendedResponseModel>>(request);
                currentPage += pageSize;
                // A null result, as from an empty body, ends the loop and returns what was
                // collected so far.
                if (response == null) break;

                var mapped = (response.Data?.Select(Mapping.MapToObject) ?? Enumerable.Empty<TestObjectModel>()).ToList();
                result.AddRange(mapped);

                // Example: with a total of 120, the loop fetches 50, 50 and 20 items and stops
                // after the third page, when the count reaches 120.
                stopRequest = result.Count >= response.TotalResultCount || mapped.None();
            }

            return result;
        }

        public TestObjectTreeItemModel GetPushedAssertTree(Guid uniqueId)
        {
            var request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testObjects/{0}", uniqueId));
            request.AddQueryParameter("expand", "mostRecentRun");
            var testObject = _client.ExecuteAndDeserialize<TestObjectExtendedResponseModel>(request);
            // Returns null when the object is missing or has no recent run, so no second request
            // is made.
            if (testObject?.MostRecentRun?.Id == null) return null;

            request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testRuns/{0}", testObject.MostRecentRun.Id));
            request.AddQueryParameter("expand", "childrenRecursive,asserts");
            return Mapping.MapToTree(_client.ExecuteAndDeserialize<TestObjectRunExtendedResponseModel>(request));
        }

        public Guid GetRootIdForObject(Guid uniqueId)
        {
            var request = CreateRequest(string.Format(CultureInfo.InvariantCulture, "/api/v1/testObjects/{0}/rootId", uniqueId));
            // The body is parsed directly as a Guid, so empty or malformed content makes
            // Guid.Parse throw.
            return Guid.Parse(_client.Execute(request).Content);
        }

        public TestAssertModel ReadHistoricalResult(string requestString)
        {
            // requestString is used as the resource path unchanged, so the caller supplies the
            // full relative address and any query.
            var request = CreateRequest(requestString);
            return Mapping.Map(_client.ExecuteAndDeserialize<AssertResponseModel>(request) ?? new AssertResponseModel());
        }

        public IEnumerable<TestAnnotationTypeModel> GetAllAnnotationTypes()
        {
            var request = CreateRequest("/api/v1/annotationTypes");
            // The request runs at once, but Select is deferred, so the mapping runs again each
            // time the result is enumerated.
            return (_client.ExecuteAndDeserialize<IEnumerable<AnnotationTypeResponseModel>>(request) ?? Enumerable.Empty<AnnotationTypeResponseModel>()).Select(Mapping.Map);
        }

        public bool VerifyConnectivity()
        {
            // Goes through the plain RestClient, so no token is sent and no status code raises an
            // exception. A missing body counts as empty.
            var response = _restClient.Get(new RestRequest("identity")).Content ?? string.Empty;
            return response.IndexOf("LegiTest", StringComparison.OrdinalIgnoreCase) >= 0;
        }

        public bool VerifyAuthorization()
        {
            // Uses the OAuth client, so the request carries the bearer token and gets the
            // refresh-and-resend on 401.
            var response = _client.Execute(new RestRequest("/authenticatedIdentity", Method.GET));
            if (response.StatusCode == HttpStatusCode.Unauthorized || response.StatusCode == HttpStatusCode.Forbidden) throw new UnauthorizedAccessException();

            return (response.Content ?? string.Empty).IndexOf("LegiTest", StringComparison.OrdinalIgnoreCase) >= 0;
        }
    }
}
