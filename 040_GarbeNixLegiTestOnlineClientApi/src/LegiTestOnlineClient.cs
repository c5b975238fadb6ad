/*
 * Implements the LegiTest API client contract against an online server by delegating each call to
 * an IOnlineRestClient bound to one server URI. Most data calls pass through Attempt, which logs
 * failures with the types and JSON of the objects being sent. Attempt then either rethrows or
 * returns the type's default value, depending on the failOnServerPublishFailure flag given at
 * construction. Argument null checks run before Attempt, so they throw whatever the flag is.
 * Credentials live in the static TokenStore, keyed by the trimmed server URI and, for the username
 * lookup and clearing, by test suite id. Coverage reports are answered locally with empty results.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IdentityModel.Tokens;
using System.IdentityModel.Tokens.Jwt;
using Microsoft.IdentityModel.Tokens;
using System.Linq;
using AutoMapper;
using log4net;
using Microsoft.IdentityModel.Protocols;
using Newtonsoft.Json;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Models;
using RestSharp;
using GarbeNix.LegiTest.Online.ClientApi.Properties;

namespace GarbeNix.LegiTest.Online.ClientApi
{
    public class LegiTestOnlineClient : ILegiTestApiClient
    {
        private static readonly ILog LoggerInstance = LogManager.GetLogger("LegiTestOnlineClient");

        /// <summary>
        /// Trimmed server URI, used as the TokenStore key for every credential lookup.
        /// </summary>
        private readonly string _serverUri;
        /// <summary>
        /// When true, Attempt rethrows failures; when false, it swallows them and returns default
        /// values.
        /// </summary>
        private readonly bool _failOnServerPublishFailure;
        private readonly IOnlineRestClient _client;

        /// <summary>
        /// Builds its own OnlineRestClient for the given test suite, using the same trimmed URI
        /// that is used for TokenStore lookups.
        /// </summary>
        public LegiTestOnlineClient(string serverUri, bool failOnServerPublishFailure, Guid testSuiteId)
        {
            if (string.IsNullOrEmpty(serverUri))
            {
                throw new ArgumentNullException("serverUri");
            }

            _serverUri = serverUri.TrimEnd('/');
            _client = new OnlineRestClient(_serverUri, testSuiteId);
            _failOnServerPublishFailure = failOnServerPublishFailure;
        }

        /// <summary>
        /// Lets a caller inject the REST client. The client is checked before the URI, so a null
        /// client is reported first.
        /// </summary>
        internal LegiTestOnlineClient(string serverUri, bool failOnServerPublishFailure, IOnlineRestClient client)
        {
            if (client == null)
            {
                throw new ArgumentNullException("client");
            }

            if (string.IsNullOrEmpty(serverUri))
            {
                throw new ArgumentNullException("serverUri");
            }

            _serverUri = serverUri.TrimEnd('/');
            _client = client;
            _failOnServerPublishFailure = failOnServerPublishFailure;
        }

        /// <summary>
        /// Lists this client's type alongside types from the JSON, RestSharp, AutoMapper and token
        /// libraries it references. A new array is built on every read.
        /// </summary>
        public static IEnumerable<Type> RequiredTypes
        {
            get
            {
                return new[]
                {
                    typeof(LegiTestOnlineClient),
                    typeof(JsonConvert),
                    typeof(RestClient),
                    typeof(Mapper),
                    typeof(JsonWebKey),
                    typeof(System.IdentityModel.Claims.Claim),
                    typeof(JwtSecurityToken)
                };
            }
        }

        #region ILegiTestApiClient Members

        /// <summary>
        /// These flags are constants: no DocxPress services, authorization always required, and
        /// always treated as online.
        /// </summary>
        public bool SupportsDocxPressServices
        {
            get { return false; }
        }

        public bool RequiresAuthorization
        {
            get { return true; }
        }

        public bool HasAuthorizationCredentials
        {
            // Checks for any token for this server, with no test suite id, unlike UserName and
            // ClearAuthorizationCredentials.
            get { return TokenStore.ContainsTokenFor(_serverUri); }
        }

        public bool IsOnline
        {
            get { return true; }
        }

        /// <summary>
        /// Returns the first matching claim from the stored JWT, trying preferred_username, then
        /// email, then sub, with claim types compared case-insensitively. A token with only "email"
        /// and "sub" yields the email. If there is no token, the token is not a readable JWT, or
        /// none of the claims exists, the localized "no credentials" text is returned.
        /// </summary>
        public string UserName(Guid testSuiteId)
        {
            // Get cached or current username
            var storedToken = TokenStore.GetTokenFor(_serverUri, testSuiteId);
            if (storedToken != null)
            {
                // CanReadToken checks the JWT format first, so a malformed token falls through to
                // the fallback text instead of making the JwtSecurityToken constructor throw.
                if (new JwtSecurityTokenHandler().CanReadToken(storedToken.AccessToken))
                {
                    var jwt = new JwtSecurityToken(storedToken.AccessToken);
                    var claim = jwt.Claims.FirstOrDefault(x => string.Equals(x.Type, "preferred_username", StringComparison.OrdinalIgnoreCase)) ??
                                jwt.Claims.FirstOrDefault(x => string.Equals(x.Type, "email", StringComparison.OrdinalIgnoreCase)) ??
                                jwt.Claims.FirstOrDefault(x => string.Equals(x.Type, "sub", StringComparison.OrdinalIgnoreCase));

                    if (claim != null)
                    {
                        return claim.Value;
                    }
                }
            }

            return Strings.LegiTestOnlineClient_UserName_No_credentials_set;
        }

        public void ClearAuthorizationCredentials(Guid testSuiteId)
        {
            TokenStore.ClearTokensFor(_serverUri, testSuiteId);
        }

        /// <summary>
        ///     Helper method that attempts to execute a function. Failures are logged together with the sendable
        ///     objects; they are rethrown only if server publish failures are not allowed.
        /// </summary>
        /// <typeparam name="T">Type of the return value of the function.</typeparam>
        /// <param name="function">Function being attempted.</param>
        /// <param name="sendableObjects">Sendable arguments mapped to the function that will be logged.</param>
        /// <returns>Value of function attempt, if successfully returned.</returns>
        private T Attempt<T>(Func<T> function, params object[] sendableObjects)
        {
            try
            {
                return function.Invoke();
            }
            catch (Exception exception)
            {
                // The Length check matters because Aggregate without a seed throws on an empty
                // sequence. A call with a run, a test object and a message list logs "Failed while
                // sending [RunType, ObjectType, ListType] to the server." using full type names,
                // with "null" in place of any null argument.
                if (sendableObjects.Length > 0)
                {
                    var objectPropertyNames = sendableObjects.Select(x => x == null ? "null" : x.GetType().FullName)
                        .Aggregate((x, y) => x + ", " + y);

                    LoggerInstance.Error("Failed while sending [" + objectPropertyNames + "] to the server.", exception);

                    foreach (var sendableObject in sendableObjects)
                    {
                        // Each argument's full JSON goes to the Debug level only, so payloads
                        // appear only when debug logging is enabled.
                        LoggerInstance.Debug(JsonConvert.SerializeObject(sendableObject));
                    }
                }
                else
                {
                    LoggerInstance.Error(exception);
                }

                if (_failOnServerPublishFailure)
                {
                    // A bare throw keeps the original stack trace.
                    throw;
                }
            }

            // Reached only after a swallowed failure. Callers get null, 0, false or Guid.Empty,
            // which they cannot tell apart from a genuine server answer with the same value.
            return default(T);
        }

        public TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject)
        {
            // Forwards with an empty message sequence, which passes the null check on messages.
            return Upsert(testObjectRun, testObject, Enumerable.Empty<TestAnnotationModel>());
        }

        public TestObjectRecordModel Upsert(TestObjectRunModel testObjectRun, TestObjectModel testObject,
            IEnumerable<TestAnnotationModel> messages)
        {
            if (testObjectRun == null)
            {
                throw new ArgumentNullException("testObjectRun");
            }

            if (testObject == null)
            {
                throw new ArgumentNullException("testObject");
            }

            if (messages == null)
            {
                throw new ArgumentNullException("messages");
            }

            // All three arguments are handed to Attempt only so they can be logged if the call
            // fails.
            return Attempt(() => _client.Upsert(testObjectRun, testObject, messages),
                testObjectRun, testObject, messages);
        }

        public bool RecordTestContext(TestObjectRunModel testObjectRun,
            IDictionary<string, string> contextIdentifiers)
        {
            if (testObjectRun == null)
            {
                throw new ArgumentNullException("testObjectRun");
            }

            if (contextIdentifiers == null)
            {
                throw new ArgumentNullException("contextIdentifiers");
            }

            // Only the run's Id goes to the server, but the whole run model is logged on failure.
            return Attempt(() => _client.RecordTestContext(testObjectRun.Id, contextIdentifiers),
                testObjectRun, contextIdentifiers);
        }

        public long Upsert(TestExceptionModel exception)
        {
            if (exception == null)
            {
                throw new ArgumentNullException("exception");
            }

            return Attempt(() => _client.Upsert(exception), exception);
        }

        public long Upsert(TestAssertModel assert)
        {
            if (assert == null)
            {
                throw new ArgumentNullException("assert");
            }

            return Attempt(() => _client.Upsert(assert), assert);
        }

        public bool Insert(IEnumerable<TestKeyValuePairModel> keyValuePairs)
        {
            if (keyValuePairs == null)
            {
                throw new ArgumentNullException("keyValuePairs");
            }

            return Attempt(() => _client.Insert(keyValuePairs), keyValuePairs);
        }

        public Guid PushAssemblySet(IEnumerable<AssemblyItemModel> assemblyItems, bool runAfterPush = false)
        {
            if (assemblyItems == null)
            {
                throw new ArgumentNullException("assemblyItems");
            }

            // On a swallowed failure this returns Guid.Empty rather than an assembly set id.
            return Attempt(() => _client.PushAssemblySet(assemblyItems, runAfterPush), assemblyItems);
        }

        public IEnumerable<TestObjectModel> GetRootTestObjects()
        {
            // A swallowed failure returns null, which is turned into an empty sequence so callers
            // can enumerate the result.
            return Attempt(() => _client.GetRootTestObjects()) ?? Enumerable.Empty<TestObjectModel>();
        }

        public IEnumerable<TestObjectTreeItemModel> GetPushedAssertTree(Guid uniqueId)
        {
            // The server returns a single tree root; it is wrapped as a one-element sequence, or
            // as an empty one when the call failed.
            var result = Attempt(() => _client.GetPushedAssertTree(uniqueId), uniqueId);

            if (result == null)
            {
                return Enumerable.Empty<TestObjectTreeItemModel>();
            }

            return new[] { result };
        }

        public ObjectIdentifier GetRootIdForObject(Guid uniqueId)
        {
            // Because the ObjectIdentifier is built inside the lambda, a failure while
            // constructing it is handled by Attempt like a server error.
            return Attempt(() => new ObjectIdentifier(_client.GetRootIdForObject(uniqueId)), uniqueId);
        }

        private TestAssertModel ReadHistoricalResult(string uriFormat, params object[] arguments)
        {
            // Formatting uses the invariant culture. For example, runsAgo 2 gives
            // "testObjects/<guid>/asserts?numberOfRunsAgo=2", with the Guid in its default
            // hyphenated form.
            var requestString = string.Format(CultureInfo.InvariantCulture, uriFormat, arguments);
            // The format arguments are logged on failure, not the assembled request string.
            return Attempt(() => _client.ReadHistoricalResult(requestString), arguments);
        }

        public TestAssertModel ReadHistoricalResult(Guid uniqueId)
        {
            // A run offset of 0 asks for the result from the most recent run.
            return ReadHistoricalResult(uniqueId, 0);
        }

        public TestAssertModel ReadHistoricalResult(Guid uniqueId, int runsAgo)
        {
            // The offset is not range-checked here, so a negative value goes to the server
            // unchanged.
            return ReadHistoricalResult("testObjects/{0}/asserts?numberOfRunsAgo={1}", uniqueId, runsAgo);
        }

        public TestAssertModel ReadHistoricalResult(Guid uniqueId, DateTime fromUtc, DateTime toUtc)
        {
            // The run offset fills placeholder {1} with 0, the most recent run; the tick bounds
            // fill {2} and {3}.
            return ReadHistoricalResult("testObjects/{0}/asserts?numberOfRunsAgo={1}&earliestEndTimeTicks={2}&latestEndTimeTicks={3}",
                uniqueId, 0, fromUtc.Ticks, toUtc.Ticks);
        }

        public IEnumerable<TestAnnotationTypeModel> GetAllAnnotationTypes()
        {
            return Attempt(() => _client.GetAllAnnotationTypes()) ??
                   Enumerable.Empty<TestAnnotationTypeModel>();
        }

        public IEnumerable<CoverageReportModel> GetCoverageReports()
        {
            // Coverage reports are not fetched from the server; an empty sequence is returned.
            return Enumerable.Empty<CoverageReportModel>();
        }

        public CalculatedCoverageReportModel GetCoverageReport(long id, bool includePartial = false)
        {
            // Always null, whatever the id or the partial flag.
            return null;
        }

        public bool VerifyConnectivity()
        {
            // Any exception counts as no connectivity. It is neither logged nor rethrown, even
            // when failOnServerPublishFailure is set.
            try
            {
                return _client.VerifyConnectivity();
            }
            catch
            {
                return false;
            }
        }

        public bool VerifyAuthorization()
        {
            try
            {
                // Any exception here reads as not authorized, and it is not logged.
                return _client.VerifyAuthorization();
            }
            catch
            {
                return false;
            }
        }

        #endregion
    }
}
