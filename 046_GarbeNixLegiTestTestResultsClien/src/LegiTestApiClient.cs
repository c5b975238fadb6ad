/*
 * Sends test results to a remote server as JSON and reads stored data back from it. The results
 * are test object runs, exceptions, asserts, key/value pairs and assembly sets; the data read back
 * is test objects, historical asserts, coverage reports and annotation types. Each public client
 * method checks its arguments and converts the caller's model objects to wire types through
 * Mapping, an AutoMapper profile. It then appends a route to the trimmed server root and calls
 * WebMethodInvoker, which runs one WebClient per request. Failures are either rethrown or logged
 * and replaced by a fallback value, depending on the flag passed to the constructor. The only
 * state shared across instances is the lazily built mapper configuration and a certificate
 * callback that WebMethodInvoker installs process-wide.
 */
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Models;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Models;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using AutoMapper;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using log4net;

namespace GarbeNix.LegiTest.TestResults.ClientApi {
    /// <summary>
    /// Holds only the server root and the failure flag, so one instance can be reused for any
    /// number of calls; every request builds its own WebClient.
    /// </summary>
    public class LegiTestApiClient : ILegiTestApiClient {
        /// <summary>
        /// When true, publish and most read failures rethrow to the caller. When false, they are
        /// logged and the method returns its fallback value. GetRootTestObjects,
        /// GetPushedAssertTree, GetRootIdForObject and VerifyConnectivity ignore this flag and
        /// always swallow failures.
        /// </summary>
        private readonly bool _failOnServerPublishFailure;
        /// <summary>
        /// Server root with no trailing slash; every route below starts with "/api", so the two
        /// join without a doubled slash.
        /// </summary>
        private readonly string _serverUri;

        /// <summary>
        /// Rejects null and empty roots with ArgumentNullException in both cases; the root is not
        /// otherwise checked until the first request is made.
        /// </summary>
        public LegiTestApiClient(string serverUri, bool failOnServerPublishFailure) {
            if (string.IsNullOrEmpty(serverUri)) {
                throw new ArgumentNullException("serverUri");
            }

            // TrimEnd removes every trailing slash, so "srv//" becomes "srv" and the appended
            // route yields "srv/api/...".
            _serverUri = serverUri.TrimEnd('/');
            _failOnServerPublishFailure = failOnServerPublishFailure;
        }

        /// <summary>
        /// Lazily yields four types: this client, TestObjectRun, and one type each from Json.NET
        /// and AutoMapper.
        /// </summary>
        public static IEnumerable<Type> RequiredTypes {
            get {
                yield return typeof(LegiTestApiClient);
                yield return typeof(TestObjectRun);
                yield return typeof(JsonConvert);
                yield return typeof(Mapper);
            }
        }

        /// <summary>
        /// Fixed capability answers: this client never asks for credentials and always reports
        /// itself online, whatever the server's real state.
        /// </summary>
        public bool SupportsDocxPressServices { get { return true; } }
        public bool RequiresAuthorization { get { return false; } }
        public bool HasAuthorizationCredentials { get { return false; } }
        public bool IsOnline { get { return true; } }

        /// <summary>
        /// Ignores the suite id and returns the account name of the current process.
        /// </summary>
        public string UserName(Guid testSuiteId) {
            return Environment.UserName;
        }

        /// <summary>
        /// Nothing to clear, since HasAuthorizationCredentials is always false.
        /// </summary>
        public void ClearAuthorizationCredentials(Guid testSuiteId) { }

        /// <summary>
        /// Convenience overload that sends the run with an empty message list.
        /// </summary>
        public TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject) {
            return Upsert(testObjectRun, testObject, Enumerable.Empty<TestAnnotationModel>());
        }

        /// <summary>
        /// Sends a run, its test object and its annotations in one PUT and maps the returned record
        /// back to the caller's model type.
        /// </summary>
        public TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject, IEnumerable<TestAnnotationModel> messages) {
            if (testObjectRun == null) {
                throw new ArgumentNullException("testObjectRun");
            }

            if (testObject == null) {
                throw new ArgumentNullException("testObject");
            }

            if (messages == null) {
                throw new ArgumentNullException("messages");
            }

            try {
                // Both the run and the object are mapped before the request is built, so a mapping
                // error is caught by the same handler as a network error.
                var request = new TestObjectRunContainer(Mapping.Map(testObjectRun), Mapping.Map(testObject), messages.Select(Mapping.Map));
                var uri = _serverUri + "/api/LegiTest/TestObjectRuns/UpsertTestObjectRunWithDetails";
                return Mapping.Map(WebMethodInvoker.Put<TestObjectRunContainer, TestObjectRecord>(uri, request));
            }
            catch (Exception exception) {
                // A bare throw keeps the original stack trace of the WebClient or serialization
                // exception.
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while sending test object run details to the server.", exception);
                // The debug line records the object's name, unique id and status so the lost
                // upload can be identified in the log.
                LoggerInstance.DebugFormat(CultureInfo.InvariantCulture, "Object name: {0}, Unique id: {1}, Status: {2}",
                    testObject.TestObjectName, testObject.TestObjectUniqueId, testObjectRun.TestObjectStatus);
            }

            // Fallback used only when the failure was swallowed: a record with both numbers set to
            // zero and an Unknown status.
            return new TestObjectRecordModel(0, 0, TestObjectStatus.Unknown);
        }

        /// <summary>
        /// Unlike the other publish methods, this has no handler, so any network or serialization
        /// failure always reaches the caller, whatever the flag says.
        /// </summary>
        public bool RecordTestContext(TestObjectRunModel testObjectRun, IDictionary<string, string> contextIdentifiers) {
            if (testObjectRun == null) {
                throw new ArgumentNullException("testObjectRun");
            }

            if (contextIdentifiers == null) {
                throw new ArgumentNullException("contextIdentifiers");
            }

            // The container takes a Dictionary, so an IDictionary of another kind is copied; a
            // Dictionary instance is passed through unchanged.
            var identifiers = contextIdentifiers as Dictionary<string, string> ?? new Dictionary<string, string>(contextIdentifiers);
            var request = new TestObjectParameterContainer(Mapping.Map(testObjectRun), identifiers);
            var uri = _serverUri + "/api/LegiTest/TestObjectRuns/UpsertTestParameters";
            // The server's response is deserialized as a TestObjectRecord and then discarded.
            WebMethodInvoker.Post<TestObjectParameterContainer, TestObjectRecord>(uri, request);

            // True means only that the POST completed without throwing.
            return true;
        }

        /// <summary>
        /// Returns the number the server sends back for the stored exception, or 0 when a failure
        /// is swallowed.
        /// </summary>
        public long Upsert(TestExceptionModel exception) {
            if (exception == null) {
                throw new ArgumentNullException("exception");
            }

            try {
                var request = new TestExceptionContainer(Mapping.Map(exception));
                var uri = _serverUri + "/api/LegiTest/TestExceptions/UpsertTestException";
                return WebMethodInvoker.Put<TestExceptionContainer, long>(uri, request);
            }
            catch (Exception exception2) {
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while sending exception details to the server.", exception2);
                // Logs the message and stack trace of the test exception, not of the transport
                // exception.
                LoggerInstance.DebugFormat(CultureInfo.InvariantCulture, "Message: {0}, Stack trace: {1}",
                    exception.ExceptionMessage, exception.StackTrace);
            }

            return 0;
        }

        /// <summary>
        /// Same pattern as the exception upsert: PUT one mapped assert and return the server's
        /// long, or 0 when a failure is swallowed.
        /// </summary>
        public long Upsert(TestAssertModel assert) {
            if (assert == null) {
                throw new ArgumentNullException("assert");
            }

            try {
                var request = new TestAssertContainer(Mapping.Map(assert));
                var uri = _serverUri + "/api/LegiTest/TestAsserts/UpsertTestAssert";
                return WebMethodInvoker.Put<TestAssertContainer, long>(uri, request);
            }
            catch (Exception exception) {
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while sending assert details to the server.", exception);
                LoggerInstance.DebugFormat(CultureInfo.InvariantCulture, "Passed: {0}, Expected Type: {1}, Actual Type: {2}",
                    assert.Pass, assert.ExpectedObjectType, assert.ActualObjectType);
            }

            return 0;
        }

        /// <summary>
        /// Posts all pairs in one request and returns the server's boolean answer, or false when a
        /// failure is swallowed.
        /// </summary>
        public bool Insert(IEnumerable<TestKeyValuePairModel> keyValuePairs) {
            if (keyValuePairs == null) {
                throw new ArgumentNullException("keyValuePairs");
            }

            try {
                var request = new TestKeyValuePairContainer(keyValuePairs.Select(Mapping.Map));
                var uri = _serverUri + "/api/LegiTest/TestKeyValuePairs/InsertTestKeyValuePairs";
                return WebMethodInvoker.Post<TestKeyValuePairContainer, bool>(uri, request);
            }
            catch (Exception exception) {
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while sending key value pairs to the server.", exception);
            }

            return false;
        }

        /// <summary>
        /// There is no null check here; a null assemblyItems makes Select throw inside the try, so
        /// the flag decides whether that error is rethrown or logged. On a swallowed failure the
        /// method returns Guid.Empty.
        /// </summary>
        public Guid PushAssemblySet(IEnumerable<AssemblyItemModel> assemblyItems, bool runAfterPush = false) {
            try {
                var request = new PushAssemblyContainer(assemblyItems.Select(Mapping.Map), runAfterPush);
                return WebMethodInvoker.Put<PushAssemblyContainer, Guid>(_serverUri + "/api/LegiTest/AssemblyItems/PushAssemblySet", request);
            }
            catch (Exception exception) {
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while sending assembly items to the server", exception);
            }

            return Guid.Empty;
        }

        /// <summary>
        /// Always swallows failures and returns an empty sequence instead, regardless of the flag.
        /// </summary>
        public IEnumerable<TestObjectModel> GetRootTestObjects() {
            var uri = string.Format(CultureInfo.InvariantCulture, "{0}/api/LegiTest/TestObjects/TestObjects", _serverUri);
            try {
                var testObjects = WebMethodInvoker.Get<IEnumerable<TestObject>>(uri);
                // Select is deferred, so each item is mapped only when the caller enumerates the
                // result, outside this try block.
                return testObjects.Select(Mapping.Map);
            }
            catch (Exception exception) {
                LoggerInstance.Error("Failed while getting root test objects", exception);
            }

            return Enumerable.Empty<TestObjectModel>();
        }

        /// <summary>
        /// The Guid is formatted in its default hyphenated form as the uniqueId query value. On any
        /// failure this returns null rather than an empty sequence, so callers must check for null.
        /// </summary>
        public IEnumerable<TestObjectTreeItemModel> GetPushedAssertTree(Guid uniqueId) {
            try {
                var uri = string.Format(CultureInfo.InvariantCulture, "{0}/api/LegiTest/HistoricalResults/TreeWithPushedAsserts/?uniqueId={1}", _serverUri, uniqueId);
                var treeItems = WebMethodInvoker.Get<IEnumerable<TestObjectTreeItem>>(uri);
                return treeItems.Select(Mapping.Map);
            }
            catch (Exception exception) {
                LoggerInstance.Error("Failed while getting the pushed asserts tree", exception);
            }

            return null;
        }

        /// <summary>
        /// Wraps the server's long in an ObjectIdentifier; on any failure it returns an identifier
        /// built from -1.
        /// </summary>
        public ObjectIdentifier GetRootIdForObject(Guid uniqueId) {
            try {
                var uri = string.Format(CultureInfo.InvariantCulture, "{0}/api/legitest/TestObjects/GetRootIdForObject?uniqueId={1}", _serverUri, uniqueId);
                var rootId = WebMethodInvoker.Get<long>(uri);
                return new ObjectIdentifier(rootId);
            }
            catch (Exception exception) {
                LoggerInstance.Error("Unable to find root id.", exception);
            }

            return new ObjectIdentifier(-1);
        }

        /// <summary>
        /// Shared helper for the three public overloads below. It formats the route with the
        /// invariant culture, GETs one TestAssert and maps it. It returns null when a failure is
        /// swallowed.
        /// </summary>
        private TestAssertModel ReadHistoricalResult(string uriFormat, params object[] arguments) {
            try {
                var uri = string.Format(CultureInfo.InvariantCulture, uriFormat, arguments);
                var result = WebMethodInvoker.Get<TestAssert>(uri);
                return Mapping.Map(result);
            }
            catch (Exception exception) {
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while retrieving results from the server", exception);
            }

            return null;
        }

        /// <summary>
        /// The helper's argument {0} is always the server root, so each format string places its
        /// route after it.
        /// </summary>
        public TestAssertModel ReadHistoricalResult(Guid uniqueId) {
            const string uriFormat = "{0}/api/LegiTest/HistoricalResults/Last?uniqueId={1}";
            return ReadHistoricalResult(uriFormat, _serverUri, uniqueId);
        }

        /// <summary>
        /// runsAgo is sent as given, with no range check.
        /// </summary>
        public TestAssertModel ReadHistoricalResult(Guid uniqueId, int runsAgo) {
            const string uriFormat = "{0}/api/LegiTest/HistoricalResults/RunsAgo?uniqueId={1}&runsAgo={2}";
            return ReadHistoricalResult(uriFormat, _serverUri, uniqueId, runsAgo);
        }

        /// <summary>
        /// Sends DateTime.Ticks, which counts 100-nanosecond units from the start of year 1. The
        /// Kind of each value is not converted, so callers must pass UTC values.
        /// </summary>
        public TestAssertModel ReadHistoricalResult(Guid uniqueId, DateTime fromUtc, DateTime toUtc) {
            const string uriFormat = "{0}/api/LegiTest/HistoricalResults/BetweenTicks?uniqueId={1}&fromTicks={2}&toTicks={3}";
            return ReadHistoricalResult(uriFormat, _serverUri, uniqueId, fromUtc.Ticks, toUtc.Ticks);
        }

        /// <summary>
        /// Returns an empty sequence when a failure is swallowed; as with the root test objects,
        /// mapping is deferred until the result is enumerated.
        /// </summary>
        public IEnumerable<TestAnnotationTypeModel> GetAllAnnotationTypes() {
            var uri = string.Format(CultureInfo.InvariantCulture, "{0}/api/LegiTest/Messages/GetMessageTypes", _serverUri);
            try {
                var messageTypes = WebMethodInvoker.Get<IEnumerable<TestMessageType>>(uri);
                return messageTypes.Select(Mapping.Map);
            }
            catch (Exception exception) {
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while getting test message types.", exception);
            }

            return Enumerable.Empty<TestAnnotationTypeModel>();
        }

        /// <summary>
        /// Returns null, not an empty sequence, when a failure is swallowed.
        /// </summary>
        public IEnumerable<CoverageReportModel> GetCoverageReports() {
            try {
                var reports = WebMethodInvoker.Get<IEnumerable<CoverageReport>>(_serverUri + "/api/LegiTest/CoverageReports/GetCoverageReports");
                return reports.Select(Mapping.Map);
            }
            catch (Exception exception) {
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while getting Coverage Reports from the server.", exception);
            }

            return null;
        }

        /// <summary>
        /// A bool formats as "True" or "False", so id 7 with the default gives
        /// ".../GetCoverageReport/7?includePartial=False".
        /// </summary>
        public CalculatedCoverageReportModel GetCoverageReport(long id, bool includePartial = false) {
            try {
                return Mapping.Map(WebMethodInvoker.Get<CalculatedCoverageReport>(
                    _serverUri + string.Format(CultureInfo.InvariantCulture, "/api/LegiTest/CoverageReports/GetCoverageReport/{0}?includePartial={1}", id, includePartial)));
            }
            catch (Exception exception) {
                if (_failOnServerPublishFailure) {
                    throw;
                }
                LoggerInstance.Error("Failed while getting Coverage Report from the server.", exception);
            }

            return null;
        }

        /// <summary>
        /// Catches every exception without logging it, so any transport failure, bad response or
        /// null identity simply reads as false.
        /// </summary>
        public bool VerifyConnectivity() {
            try {
                var identity = WebMethodInvoker.Get<string>(_serverUri + "/api/LegiTest/Identity");
                // The prefix test ignores case, so an identity of "legitest server" counts as
                // reachable.
                return identity != null && identity.StartsWith("LegiTest", StringComparison.OrdinalIgnoreCase);
            }
            catch {
                return false;
            }
        }

        /// <summary>
        /// Always true, since this client needs no authorization.
        /// </summary>
        public bool VerifyAuthorization() {
            return true;
        }

        /// <summary>
        /// Static, so one named log4net logger is shared by all instances.
        /// </summary>
        private static readonly ILog LoggerInstance = LogManager.GetLogger("LegiTestApiClient");
    }

    /// <summary>
    /// Declares one map per conversion used by the client, in both directions only where the client
    /// both sends and receives a type (TestObject and TestAssert). A Map overload with no matching
    /// CreateMap fails at run time, not at compile time.
    /// </summary>
    internal class Mapping : Profile {
        public Mapping() {
            CreateMap<TestObjectRunModel, TestObjectRun>();
            CreateMap<TestObjectCoveredItemModel, TestObjectCoveredItem>();
            CreateMap<TestObjectModel, TestObject>();
            CreateMap<TestObject, TestObjectModel>();
            CreateMap<TestAnnotationModel, TestMessageContainer>();
            CreateMap<TestObjectRecord, TestObjectRecordModel>();
            CreateMap<TestExceptionModel, TestException>();
            CreateMap<TestAssertModel, TestAssert>();
            CreateMap<TestKeyValuePairModel, TestKeyValuePair>();
            CreateMap<AssemblyItemModel, AssemblyItem>();
            CreateMap<TestObjectTreeItem, TestObjectTreeItemModel>();
            CreateMap<TestAssert, TestAssertModel>();
            CreateMap<CalculatedCoverageReport, CalculatedCoverageReportModel>();
            CreateMap<TestMessageType, TestAnnotationTypeModel>();
            CreateMap<CoverageReport, CoverageReportModel>();
        }

        /// <summary>
        /// Builds the configuration from this profile, which makes AutoMapper call the public
        /// constructor above and register its maps.
        /// </summary>
        private static MapperConfiguration Initialize() {
            return new MapperConfiguration(cfg => {
                cfg.AddProfile<Mapping>();
            });
        }

        /// <summary>
        /// Lazy defers building the configuration until the first mapping and builds it only once,
        /// even when several threads map at the same time.
        /// </summary>
        private static readonly Lazy<MapperConfiguration> Singleton = new Lazy<MapperConfiguration>(Initialize);
        /// <summary>
        /// Each access creates a new IMapper from the shared configuration; the configuration
        /// itself is never rebuilt.
        /// </summary>
        private static IMapper Mapper { get { return Singleton.Value.CreateMapper(); } }

        /// <summary>
        /// Each overload below forwards to AutoMapper with the matching destination type, letting
        /// the client pass these methods directly to Select.
        /// </summary>
        public static TestObjectRun Map(TestObjectRunModel source) {
            return Mapper.Map<TestObjectRun>(source);
        }

        public static TestObject Map(TestObjectModel source) {
            return Mapper.Map<TestObject>(source);
        }

        public static TestObjectModel Map(TestObject source) {
            return Mapper.Map<TestObjectModel>(source);
        }

        public static TestMessageContainer Map(TestAnnotationModel source) {
            return Mapper.Map<TestMessageContainer>(source);
        }

        public static TestObjectRecordModel Map(TestObjectRecord source) {
            return Mapper.Map<TestObjectRecordModel>(source);
        }

        public static TestException Map(TestExceptionModel source) {
            return Mapper.Map<TestException>(source);
        }

        public static TestAssert Map(TestAssertModel source) {
            return Mapper.Map<TestAssert>(source);
        }

        public static TestKeyValuePair Map(TestKeyValuePairModel source) {
            return Mapper.Map<TestKeyValuePair>(source);
        }

        public static AssemblyItem Map(AssemblyItemModel source) {
            return Mapper.Map<AssemblyItem>(source);
        }

        public static TestObjectTreeItemModel Map(TestObjectTreeItem source) {
            return Mapper.Map<TestObjectTreeItemModel>(source);
        }

        public static TestAssertModel Map(TestAssert source) {
            return Mapper.Map<TestAssertModel>(source);
        }

        public static CalculatedCoverageReportModel Map(CalculatedCoverageReport source) {
            return Mapper.Map<CalculatedCoverageReportModel>(source);
        }

        public static TestAnnotationTypeModel Map(TestMessageType source) {
            return Mapper.Map<TestAnnotationTypeModel>(source);
        }

        public static CoverageReportModel Map(CoverageReport source) {
            return Mapper.Map<CoverageReportModel>(source);
        }
    }

    /// <summary>
    /// Static JSON-over-HTTP helpers; each call deserializes the whole response body into
    /// TResponse. WebClient throws WebException on a failed request or an error status, and
    /// Json.NET throws on a body it cannot read.
    /// </summary>
    public static class WebMethodInvoker {
        /// <summary>
        /// Runs once, before the first use of any member. It replaces the process-wide certificate
        /// callback, which affects every ServicePointManager-based request in the process, not only
        /// those made here.
        /// </summary>
        static WebMethodInvoker() {
            ServicePointManager.ServerCertificateValidationCallback = ServerCertificateValidationCallback;
        }

        /// <summary>
        /// Accepts a server certificate only when the TLS handshake reported no policy errors of
        /// any kind.
        /// </summary>
        private static bool ServerCertificateValidationCallback(object sender, X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, System.Net.Security.SslPolicyErrors sslPolicyErrors) {
            return sslPolicyErrors == System.Net.Security.SslPolicyErrors.None;
        }

        /// <summary>
        /// Gives each request a fresh client that is disposed when the function returns. No headers
        /// or credentials carry over between calls.
        /// </summary>
        private static T RunOnWebClient<T>(Func<WebClient, T> function) {
            using (var client = new WebClient()) {
                // Sends the default credentials of the account running the process.
                client.UseDefaultCredentials = true;
                client.Headers[HttpRequestHeader.ContentType] = "application/json";
                return function.Invoke(client);
            }
        }

        /// <summary>
        /// The JSON content-type header is set on GETs too, although they send no body.
        /// </summary>
        public static TResponse Get<TResponse>(string address) {
            return RunOnWebClient(client =>
                JsonConvert.DeserializeObject<TResponse>(
                    client.DownloadString(address)
                )
            );
        }

        /// <summary>
        /// UploadString without a method name issues a POST with the serialized request as its
        /// body.
        /// </summary>
        public static TResponse Post<TRequest, TResponse>(string address, TRequest requestObject) {
            return RunOnWebClient(client => {
                var body = JsonConvert.SerializeObject(requestObject);
                return JsonConvert.DeserializeObject<TResponse>(
                    client.UploadString(address, body)
                );
            });
        }

        /// <summary>
        /// Same as Post but with an explicit PUT method.
        /// </summary>
        public static TResponse Put<TRequest, TResponse>(string address, TRequest requestObject) {
            return RunOnWebClient(client => {
                var body = JsonConvert.SerializeObject(requestObject);
                return JsonConvert.DeserializeObject<TResponse>(
                    client.UploadString(address, "PUT", body)
                );
            });
        }
    }
}
