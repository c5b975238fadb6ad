using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Security.Permissions;
using System.Text;
using System.Runtime.InteropServices;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.HostIntegration;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Models;
using IDispatcher = GarbeNix.UI.Helper.IDispatcher;

namespace GarbeNix.LegiTest.Core.Helper
{
	/// <summary>
	/// <see cref="Type"/> that helps track the state of a <see cref="ITestGroup"/>.
	/// </summary>
	public class TestStateTracker : ITestStateTracker
	{
		private readonly int _assemblyTestCount;
		private readonly IDictionary<Guid, int> _suiteTestCounts;

		// assembly level state variables
		/// <summary>
		/// This <see cref="Guid"/> is the GUID of the assembly hosting the test suites.
		/// </summary>
		private readonly Guid _assemblyId;

		/// <summary>
		/// This <see cref="string"/> is the name of the assembly hosting the test suites.
		/// </summary>
		private readonly string _assemblyName;

		// suite level state variables
		/// <summary>
		/// This <see cref="Guid"/> is the GUID of the suite to which this test object belongs.
		/// </summary>
		private readonly Guid _testSuiteId;

		/// <summary>
		/// This <see cref="string"/> is the name of the suite to which this test object belongs.
		/// </summary>
		private readonly string _testSuiteName;

		// group level state variables
		/// <summary>
		/// This <see cref="Guid"/> is the GUID of the group to which this test object belongs.
		/// </summary>
		private readonly Guid _testGroupId;

		/// <summary>
		/// This <see cref="string"/> is the name of the group to which this test object belongs.
		/// </summary>
		private readonly string _testGroupName;

		/// <summary>
		/// This <see cref="IList{T}">list</see> of <see cref="KeyValuePair{T1, T2}">key value pairs</see>
		/// represent the unique set of metadata that identifies what the suite tests.
		/// </summary>
		private readonly IList<KeyValuePair<string, string>> _testSuiteKeys;

		private ILegiTestApiClient _apiClientTestPointInstance;

		/// <summary>
		/// This <see cref="string"/> is the unique name of this <see cref="TestStateTracker"/>.
		/// </summary>
		public const string Name = "testStateTracker";

		/// <summary>
		/// Static, so every tracker in the process shares one assembly run; the first group to
		/// start creates it and later groups reopen it under TestGroupLock.
		/// </summary>
		private static TestObjectRunModel _assemblyObjectRun;

		private readonly Dictionary<string, MethodAssociation> _methodAssociations = new Dictionary<string, MethodAssociation>();

		private readonly Dictionary<Guid, List<ICoverageTarget>> _coverageTargets = new Dictionary<Guid, List<ICoverageTarget>>();

		private readonly Dictionary<Guid, List<IAnnotation>> _annotations = new Dictionary<Guid, List<IAnnotation>>();

		private readonly ILegiTestApiClient _client;
		private TestObjectRunModel _testSuiteObjectRun;
		private TestObjectRunModel _testGroupObjectRun;
		private TestObjectRunModel _testObjectRun;

		private readonly HashSet<Guid> _executedTests = new HashSet<Guid>();

		private readonly List<RunPair> _currentRunPairs = new List<RunPair>();

		private string _currentTestContext;


		/// <summary>
		/// Initializes the assembly level state shared by the public constructors.
		/// </summary>
		private TestStateTracker(Type testType)
		{
			if (testType == null)
			{
				throw new ArgumentNullException(nameof(testType));
			}

			// Inherited GUID attributes are included; with none, the assembly id is Guid.Empty.
			var attrs = testType.Assembly.GetCustomAttributes(typeof(GuidAttribute), true);
			_assemblyId = attrs.Length > 0 ? new Guid(((GuidAttribute)attrs[0]).Value) : Guid.Empty;

			_assemblyName = testType.Assembly.GetName().Name;

			// add additional keys for uniqueness, used for debugging and uniqueness if multiple users running tests on same server
			_testSuiteKeys = new List<KeyValuePair<string, string>>
			{
				new KeyValuePair<string, string>("TestAssemblyVersion", testType.Assembly.GetName().Version.ToString()),
				new KeyValuePair<string, string>("MachineName", System.Environment.MachineName),
				new KeyValuePair<string, string>("OSVersion", System.Environment.OSVersion.ToString()),
				new KeyValuePair<string, string>("UserName", System.Environment.UserName),
				new KeyValuePair<string, string>("UserDomain", System.Environment.UserDomainName)
			};
		}

		public TestStateTracker(Type testType, string manifestContent)
			: this(testType, manifestContent, 0, null, null)
		{
		}

		public TestStateTracker(Type testType, string manifestContent, int assemblyTestCount, IDictionary<Guid, int> suiteTestCounts)
			: this(testType, manifestContent, assemblyTestCount, suiteTestCounts, null)
		{
		}

		public TestStateTracker(Type testType, string manifestContent, int assemblyTestCount, IDictionary<Guid, int> suiteTestCounts, IParameterProvider parameterProvider)
			: this(testType)
		{
			if (string.IsNullOrWhiteSpace(manifestContent))
			{
				throw new ArgumentNullException(nameof(manifestContent));
			}

			var manifest = new TestManifest(manifestContent);

			// Publishing defaults to on whenever the manifest carries a publish URL.
			var publishResults = !string.IsNullOrWhiteSpace(manifest.PublishUrl);
			var publishUrl = manifest.PublishUrl;
			var failOnServerPublishFailure = manifest.FailOnServerPublishFailure;

			// A parameter provider replaces both manifest values, so publishing is off unless it
			// supplies "PublishResultsToLegiTestServer" as true, even when the manifest has a URL.
			if (parameterProvider != null)
			{
				publishResults = parameterProvider.GetTypedParameter("PublishResultsToLegiTestServer", false);
				publishUrl = parameterProvider.GetTypedParameter("LegiTestServerUrl", string.Empty);
			}

			_testSuiteId = manifest.TestSuiteId;
			_testSuiteName = manifest.TestSuiteName;
			_testGroupId = manifest.TestGroupId;
			_testGroupName = manifest.TestGroupName;
			_assemblyTestCount = assemblyTestCount;

			publishUrl = publishUrl?.TrimEnd('/');

			if (publishResults && !string.IsNullOrWhiteSpace(publishUrl))
			{
				// Manifest tokens are stored only when none exist yet for this URL, so tokens
				// already held for it are not overwritten by a later tracker.
				if (manifest.InitialTokens != null && !TokenStore.ContainsTokenFor(publishUrl))
				{
					TokenStore.SetTokensFor(publishUrl, manifest.InitialTokens, _testSuiteId);
				}

				_client = ApiClientFactory.Create(publishUrl, failOnServerPublishFailure, null, _testSuiteId);
				// Fails at construction rather than at the first upsert when the server cannot be
				// reached.
				if (!_client.IsOnline)
				{
					throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, Strings.TestStateTracker_TestStateTracker_Could_not_connect_to_the_server__0__, publishUrl));
				}
			}
			else
			{
				// With publishing off, all Client calls go to a client that sends nothing.
				_client = new InertApiClient();
			}

			_suiteTestCounts = suiteTestCounts ?? new Dictionary<Guid, int>();

			// setup information used for updating or inserting unique objects
			manifest.TestSuiteKeys.Each(_testSuiteKeys.Add);
			// Later entries with the same key replace earlier ones; lists are copied so later
			// changes here do not touch the manifest's lists.
			manifest.MethodAssociations.Each(x => _methodAssociations[x.Key] = x.Value);
			manifest.CoverageTargets.Each(x => _coverageTargets[x.Key] = new List<ICoverageTarget>(x.Value));
			manifest.Annotations.Each(x => _annotations[x.Key] = new List<IAnnotation>(x.Value));
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="TestStateTracker"/> class.
		/// </summary>
		[SuppressMessage(
			"Microsoft.Design",
			"CA1006:DoNotNestGenericTypesInMemberSignatures",
			Justification = "Is appropriate.")]
		[SuppressMessage(
			"Microsoft.Design",
			"CA1054:UriParametersShouldNotBeStrings",
			MessageId = "0#",
			Justification = "Is better for generated code simplicity.")]
		public TestStateTracker(
			string publishUrl,
			bool failOnServerPublishFailure,
			Type testType,
			Guid testSuiteId,
			string testSuiteName,
			Guid testGroupId,
			string testGroupName,
			IEnumerable<KeyValuePair<string, string>> testSuiteKeys)
			: this(testType)
		{
			if (string.IsNullOrEmpty(testSuiteName))
			{
				throw new ArgumentNullException(nameof(testSuiteName));
			}

			if (string.IsNullOrEmpty(testGroupName))
			{
				throw new ArgumentNullException(nameof(testGroupName));
			}

			_client = ApiClientFactory.Create(publishUrl, failOnServerPublishFailure, null);
			// The online check is skipped for a blank URL, so a tracker without a URL can still be
			// built.
			if (!string.IsNullOrWhiteSpace(publishUrl) && !_client.IsOnline)
			{
				throw new InvalidOperationException(string.Format(CultureInfo.CurrentCulture, Strings.TestStateTracker_TestStateTracker_Could_not_connect_to_the_server__0__, publishUrl));
			}

			_testSuiteId = testSuiteId;
			_testSuiteName = testSuiteName;
			_testGroupId = testGroupId;
			_testGroupName = testGroupName;

			if (testSuiteKeys != null)
			{
				testSuiteKeys.Each(_testSuiteKeys.Add);
			}

			// No test counts are known on this path, so the assembly reports 0 available tests and
			// suites report none.
			_assemblyTestCount = 0;
			_suiteTestCounts = new Dictionary<Guid, int>();
		}

		#region Register Grouping Operations

		private static readonly object TestGroupLock = new object();

		/// <summary>
		/// Keyed by suite id and shared across trackers, so groups of the same suite in one process
		/// report under a single suite run, created once and reopened afterwards.
		/// </summary>
		private static readonly Dictionary<Guid, TestObjectRunModel> TestSuiteRuns = new Dictionary<Guid, TestObjectRunModel>();

		internal ILegiTestApiClient ApiClientTestPointInstance
		{
			get { return _apiClientTestPointInstance; }
			set { _apiClientTestPointInstance = value; }
		}

		/// <summary>
		/// This <see cref="Type"/> represents the implementing <see cref="Type"/> of this instance.
		/// </summary>
		public static Type Type => typeof(ITestStateTracker);

		/// <summary>
		/// This <see cref="CodeMemberField" /> represents the declaration portion of the object creation statement.
		/// </summary>
		public static CodeMemberField FieldDeclaration
			=> new CodeMemberField(Type, Name)
			{
				Attributes = MemberAttributes.Static,
				Comments =
				{
					new CodeCommentStatement(DataGeneration.Properties.Strings.TestStateTracking_FieldDeclaration_Test_state_tracker_used_to_co_ordinate_pushing_results_to_LegiTest_Server)
				}
			};

		/// <summary>
		/// This <see cref="CodeFieldReferenceExpression" /> represents the field reference to the instance of the <see cref="Type" />.
		/// </summary>
		public static CodeFieldReferenceExpression FieldReference => new CodeFieldReferenceExpression(null, Name);

		/// <summary>
		/// This <see cref="CodeObjectCreateExpression" /> represents the object creation to initialize the
		/// <see cref="TestStateTracker" />.
		/// </summary>
		/// <param name="implementingType">
		/// This <see cref="string" /> is the name of the class responsible for implementing this object instance.
		/// </param>
		/// <param name="testGroup">
		/// This <see cref="ITestGroup" /> is the instnace of the test grouping <see cref="ITestObject" /> instance.
		/// </param>
		/// <param name="parameterProviderExpression">Code expression for referencing the parameter provider</param>
		/// <returns>
		/// This <see cref="CodeObjectCreateExpression" /> is the generated initialization of the object instance.
		/// </returns>
		public static CodeObjectCreateExpression ObjectCreationExpression(string implementingType,
			ITestGroup testGroup, CodeReferenceExpression parameterProviderExpression)
		{
			if (testGroup == null)
			{
				throw new ArgumentNullException(nameof(testGroup));
			}
			if (parameterProviderExpression == null)
			{
				throw new ArgumentNullException(nameof(parameterProviderExpression));
			}

			var implType = new CodeTypeOfExpression(implementingType);
			// The generated constructor call passes the manifest resource, test counts read from a
			// generated TestAssemblyInformation class, and the provider, matching the
			// five-argument constructor.
			var manifestResource = AssetResources.GetManifestResource(testGroup);
			var assemblyTestCountReference = new CodePropertyReferenceExpression(new CodeTypeReferenceExpression("TestAssemblyInformation"), "AssemblyTestCount");
			var suiteTestCountReference = new CodePropertyReferenceExpression(new CodeTypeReferenceExpression("TestAssemblyInformation"), "SuiteTestCounts");

			return new CodeObjectCreateExpression(
				typeof(TestStateTracker),
				implType,
				manifestResource,
				assemblyTestCountReference,
				suiteTestCountReference,
				parameterProviderExpression.Expression);
		}

		/// <summary>
		/// This <see cref="CodeAssignStatement" /> represents the <see cref="TestStateTracker" /> instance creation
		/// statement.
		/// </summary>
		/// <param name="implementingType">
		/// This <see cref="string" /> is the name of the class responsible for implementing this object instance.
		/// </param>
		/// <param name="testGroup">
		/// This <see cref="ITestGroup" /> is the instnace of the test grouping <see cref="ITestObject" /> instance.
		/// </param>
		/// <param name="parameterProviderExpression">Code expression for referencing the parameter provider</param>
		/// <returns>
		/// This <see cref="CodeAssignStatement" /> represents the instnace creation statement.
		/// </returns>
		public static CodeAssignStatement ObjectCreationStatement(string implementingType, ITestGroup testGroup, CodeReferenceExpression parameterProviderExpression)
			=> new CodeAssignStatement(FieldReference, ObjectCreationExpression(implementingType, testGroup, parameterProviderExpression));
		#endregion

		private static TestObjectRunModel AssemblyObjectRun { get => _assemblyObjectRun; set => _assemblyObjectRun = value; }

		private TestObjectRunModel TestSuiteObjectRun { get => _testSuiteObjectRun; set => _testSuiteObjectRun = value; }

		private TestObjectRunModel TestGroupObjectRun { get => _testGroupObjectRun; set => _testGroupObjectRun = value; }

		private TestObjectRunModel TestObjectRun { get => _testObjectRun; set => _testObjectRun = value; }

		/// <summary>
		/// This method is called to register the start of a test execution grouping, e.g. a test fixture, to
		/// be executed. The idea is that this method is called imediately before that group, or fixture, is
		/// called to execute its methods.
		/// </summary>
		public void RegisterGroupStarted()
		{
			lock (TestGroupLock)
			{
				// The assembly run is created once per process; later groups only reopen it by
				// clearing EndTime and upserting, keeping its run id.
				if (AssemblyObjectRun == null)
				{
					AssemblyObjectRun = new TestObjectRunModel
					{
						StartTime = DateTime.UtcNow,
						TestObjectStatus = TestObjectStatus.InProgress,
						TestObjectUniqueId = AssemblyObjectModel.TestObjectUniqueId
					};
					// The server assigns the run id and object id; both must be stored before the
					// suite run is built, because the suite uses AssemblyObjectRun.Id as its
					// parent and the suite model reads TestObjectId.
					var r = Client.Upsert(AssemblyObjectRun, AssemblyObjectModel);
					AssemblyObjectRun.Id = r.RunId;
					AssemblyObjectRun.TestObjectId = r.ObjectId;
					// Set again from the model after the upsert so the unique id matches the
					// assembly GUID regardless of what the result returns.
					AssemblyObjectRun.TestObjectUniqueId = AssemblyObjectModel.TestObjectUniqueId;
				}
				else
				{
					AssemblyObjectRun.EndTime = null;
					Client.Upsert(AssemblyObjectRun, AssemblyObjectModel);
				}

				// setup suite object run
				TestObjectRunModel testSuiteObjectRun;
				if (!TestSuiteRuns.TryGetValue(_testSuiteId, out testSuiteObjectRun))
				{
					testSuiteObjectRun = new TestObjectRunModel
					{
						StartTime = DateTime.UtcNow,
						TestObjectStatus = TestObjectStatus.InProgress,
						ParentId = AssemblyObjectRun.Id,
						TestObjectUniqueId = TestSuiteObjectModel.TestObjectUniqueId
					};
					var r = Client.Upsert(testSuiteObjectRun, TestSuiteObjectModel);
					testSuiteObjectRun.Id = r.RunId;
					testSuiteObjectRun.TestObjectId = r.ObjectId;
					testSuiteObjectRun.TestObjectUniqueId = TestSuiteObjectModel.TestObjectUniqueId;
					TestSuiteRuns[_testSuiteId] = testSuiteObjectRun;

					// insert keys with the run
					Client.Insert(_testSuiteKeys.Where(x => !string.IsNullOrWhiteSpace(x.Key) && x.Value != null).Select(ckvp =>
							new TestKeyValuePairModel
							{
								Key = ckvp.Key,
								Value = Environment.ExpandEnvironmentVariables(ckvp.Value),
								TestObjectRunId = testSuiteObjectRun.Id
							}
						)
					);
				}
				else
				{
					testSuiteObjectRun.EndTime = null;
					Client.Upsert(testSuiteObjectRun, TestSuiteObjectModel);
				}

				TestSuiteObjectRun = testSuiteObjectRun;

				// setup the test group run
				TestGroupObjectRun = new TestObjectRunModel
				{
					StartTime = DateTime.UtcNow,
					TestObjectStatus = TestObjectStatus.InProgress,
					ParentId = testSuiteObjectRun.Id,
					TestObjectUniqueId = TestGroupObjectModel.TestObjectUniqueId
				};
				// Annotations are sent only on this start upsert; the upsert at group end sends
				// none.
				var result = Client.Upsert(TestGroupObjectRun, TestGroupObjectModel, GetAnnotations(_testGroupId)); //pass annotations on group update
				TestGroupObjectRun.Id = result.RunId;
				TestGroupObjectRun.TestObjectId = result.ObjectId;
				TestGroupObjectRun.TestObjectUniqueId = TestGroupObjectModel.TestObjectUniqueId;

				// add the covered items for THIS PARTICULAR RUN
				List<ICoverageTarget> coverageTargets;
				// Coverage items are added to the local run model after its upsert, so they reach
				// the server with the next upsert of the group run.
				if (_coverageTargets.TryGetValue(_testGroupId, out coverageTargets))
				{
					coverageTargets.Each(x => TestGroupObjectRun.CoveredItems.Add(new TestObjectCoveredItemModel { ContextId = x.ContextId, Path = x.Path }));
				}
			}
		}

		private IEnumerable<TestAnnotationModel> GetAnnotations(Guid testId)
		{
			List<IAnnotation> annotations;
			// Tests, groups and elements share one annotation map keyed by id; an unknown id
			// yields an empty sequence, never null.
			if (!_annotations.TryGetValue(testId, out annotations)) return Enumerable.Empty<TestAnnotationModel>();

			return annotations.Select(x =>
				new TestAnnotationModel
				{
					AnnotationContent = x.AnnotationContent,
					AnnotationTypeName = x.AnnotationType?.AnnotationTypeName,
					AnnotationTypeDescription = x.AnnotationType?.AnnotationDescription
				});
		}

		/// <summary>
		/// This <see cref="TestObjectModel" /> represents that state of the assmbly being tested.
		/// </summary>
		private TestObjectModel AssemblyObjectModel
		{
			get
			{
				return new TestObjectModel
				{
					TestObjectName = _assemblyName,
					TestObjectType = TestObjectType.Assembly,
					TestObjectUniqueId = _assemblyId,
					TestStepType = TestStepType.None,
					Id = AssemblyObjectRun?.TestObjectId ?? 0L,
					NumberOfTestsAvailable = _assemblyTestCount
				};
			}
		}

		/// <summary>
		/// This <see cref="TestObjectModel" /> represents that state of the suite being tested.
		/// </summary>
		private TestObjectModel TestSuiteObjectModel
		{
			get
			{
				int numberOfTestsAvailable;
				int? nta = null;
				// When the suite id has no count entry, NumberOfTestsAvailable stays null rather
				// than 0.
				if (_suiteTestCounts.TryGetValue(_testSuiteId, out numberOfTestsAvailable))
				{
					nta = numberOfTestsAvailable;
				}

				var testSuiteObject = new TestObjectModel
				{
					TestObjectName = _testSuiteName,
					TestObjectType = TestObjectType.TestSuite,
					TestObjectUniqueId = _testSuiteId,
					TestStepType = TestStepType.None,
					ParentId = AssemblyObjectRun.TestObjectId,
					ParentUniqueId = AssemblyObjectRun.TestObjectUniqueId,
					Id = TestSuiteObjectRun?.TestObjectId ?? 0L,
					NumberOfTestsAvailable = nta
				};
				return testSuiteObject;
			}
		}

		/// <summary>
		/// This <see cref="TestObjectModel" /> represents that state of the group being tested.
		/// </summary>
		private TestObjectModel TestGroupObjectModel
		{
			get
			{
				return new TestObjectModel
				{
					TestObjectName = _testGroupName,
					TestObjectType = TestObjectType.TestGroup,
					TestObjectUniqueId = _testGroupId,
					TestStepType = TestStepType.None,
					ParentId = TestSuiteObjectRun.TestObjectId,
					ParentUniqueId = TestSuiteObjectRun.TestObjectUniqueId,
					Id = TestGroupObjectRun?.TestObjectId ?? 0L,
					NumberOfTestsAvailable = _methodAssociations.Count
				};
			}
		}

		/// <summary>
		/// Final property returning the instance that should be used for all communication with the server.
		/// </summary>
		public ILegiTestApiClient Client => _apiClientTestPointInstance ?? _client;

		/// <summary>
		/// This method is called to register the test group, e.g. set of tests for a fixture, has completed
		/// execution. This method should be called immediately after fixture execution, before moving onto
		/// and other test grouping.
		/// </summary>
		public void RegisterGroupEnded()
		{
			// Checked before taking the lock because TestGroupObjectRun is per instance; the lock
			// guards the shared static runs.
			if (TestGroupObjectRun == null)
			{
				throw new InvalidOperationException("Cannot register group end before group start.");
			}

			lock (TestGroupLock)
			{
				// The assembly and suite runs receive an end time at every group end; the next
				// group start clears it again, so the last group to finish leaves the final end
				// time.
				AssemblyObjectRun.EndTime = TestSuiteObjectRun.EndTime = TestGroupObjectRun.EndTime = DateTime.UtcNow;

				MarkObjectRunComplete(AssemblyObjectRun);
				MarkObjectRunComplete(TestSuiteObjectRun);
				MarkObjectRunComplete(TestGroupObjectRun);

				// Upserts run child first (group, then suite, then assembly), and each model
				// getter reads the parent run ids set during group start.
				Client.Upsert(TestGroupObjectRun, TestGroupObjectModel);
				Client.Upsert(TestSuiteObjectRun, TestSuiteObjectModel);
				Client.Upsert(AssemblyObjectRun, AssemblyObjectModel);

			}
			// Cleared outside the lock; a later RegisterTestStarted or RegisterGroupEnded on this
			// instance throws until RegisterGroupStarted runs again.
			TestGroupObjectRun = null;
		}

		private static void MarkObjectRunComplete(TestObjectRunModel assemblyObjectRun)
		{
			// Only an InProgress run becomes Passed; a Failed status set by bubbling up is kept.
			if (assemblyObjectRun.TestObjectStatus == TestObjectStatus.InProgress)
			{
				assemblyObjectRun.TestObjectStatus = TestObjectStatus.Passed;
			}
		}

		/// <summary>
		/// This method is called to register the test execution of the test indexed by the referenced method
		/// name. This method should be called immediately before the referenced test begins execution, and
		/// after <see cref="RegisterGroupStarted" /> has been called.
		/// </summary>
		public void RegisterTestStarted(string methodName)
		{
			MethodAssociation association;
			if (_methodAssociations.TryGetValue(methodName, out association))
			{
				RegisterTestStarted(association.UniqueId, association.Name);
				return;
			}

			// now test for LegiTest[AnnotationName][MethodName] convention
			if (_methodAssociations.TryGetValue(ProcessMethodNameIfProhibited(methodName), out association))
			{
				RegisterTestStarted(association.UniqueId, association.Name);
				return;
			}

			throw new InvalidOperationException(
				"Cannot register test started for a test method name without an association being created first.");
		}

		private static string ProcessMethodNameIfProhibited(string methodNameWithoutAnnotationArguments)
		{
			var lastIndex = methodNameWithoutAnnotationArguments.IndexOf('(');

			// A '(' at index 0 is not treated as an argument list; the whole name is kept.
			if (lastIndex > 0)
			{
				return methodNameWithoutAnnotationArguments.Substring(0, lastIndex);
			}

			return methodNameWithoutAnnotationArguments;
		}

		public void RegisterTestStarted(Guid testId, string testName)
		{
			if (TestGroupObjectRun == null)
			{
				throw new InvalidOperationException(
					"Cannot register test operations without registering group operations first.");
			}

			// A test id counts toward the run totals only the first time this tracker sees it;
			// starting the same test again, for example a data row, creates a new test run without
			// raising the counts.
			if (_executedTests.Add(testId))
			{
				// incremented test run
				if (AssemblyObjectRun != null)
				{
					IncrementTestRunCount(AssemblyObjectRun);
				}
				if (TestSuiteObjectRun != null)
				{
					IncrementTestRunCount(TestSuiteObjectRun);
				}
				// Unlike the assembly and suite runs, the group run is known to be non-null from
				// the check above.
				IncrementTestRunCount(TestGroupObjectRun);
			}

			// setup the test run
			TestObjectRun = new TestObjectRunModel
			{
				StartTime = DateTime.UtcNow,
				TestObjectStatus = TestObjectStatus.InProgress,
				ParentId = TestGroupObjectRun.Id,
				TestObjectUniqueId = testId
			};

			TestObjectModel to;
			TestObjectRecordModel result;
			lock (TestGroupLock)
			{
				List<ICoverageTarget> coverageTargets;
				// Locked because _coverageTargets is read while other callers may hold the shared
				// lock; coverage lists are keyed by test id as well as group id.
				if (_coverageTargets.TryGetValue(testId, out coverageTargets))
				{
					coverageTargets.Each(x => TestObjectRun.CoveredItems.Add(new TestObjectCoveredItemModel { ContextId = x.ContextId, Path = x.Path }));
				}
			}
			to = new TestObjectModel
			{
				TestObjectName = testName,
				TestObjectType = TestObjectType.Test,
				TestObjectUniqueId = testId,
				TestStepType = TestStepType.None,
				ParentId = TestGroupObjectRun.TestObjectId,
				ParentUniqueId = TestGroupObjectRun.TestObjectUniqueId
			};
			// The parent counters raised above are not sent here; they reach the server when
			// RegisterGroupEnded upserts the parents.
			result = Client.Upsert(TestObjectRun, to, GetAnnotations(testId));
			// note that the group end needs an Upsert on the parent to increase the counter of tests run

			TestObjectRun.Id = result.RunId;
			TestObjectRun.TestObjectId = result.ObjectId;
			TestObjectRun.TestObjectUniqueId = testId;
		}

		public void RegisterTestContext(IDictionary<string, object> contextObjects)
		{
			if (contextObjects == null)
			{
				throw new ArgumentNullException(nameof(contextObjects));
			}

			// build up the contexts
			var dictionary = new Dictionary<string, string>();
			var sb = new StringBuilder();
			foreach (var pair in contextObjects)
			{
				// Builds "key = value" pairs joined by ", ", e.g. {a: 1, b: null} gives "a = 1, b
				// = null"; null values are sent as the text "null" as well.
				if (sb.Length > 0)
				{
					sb.Append(", ");
				}
				sb.Append(pair.Key);
				sb.Append(" = ");
				if (pair.Value != null)
				{
					var value = pair.Value.ToString();
					sb.Append(value);
					dictionary[pair.Key] = value;
				}
				else
				{
					sb.Append("null");
					dictionary[pair.Key] = "null";
				}
			}
			CurrentTestContext = sb.ToString();
			// Sent against the current test run; with no test open, TestObjectRun is null here.
			Client.RecordTestContext(TestObjectRun, dictionary);
		}

		public string CurrentTestContext
		{
			get { return _currentTestContext; }
			private set { _currentTestContext = value; }
		}

		private static void IncrementTestRunCount(TestObjectRunModel testGroupObjectRun)
		{
			if (testGroupObjectRun.NumberOfTestsRun.HasValue)
			{
				// A null count is treated as zero, so the first increment gives 1.
				testGroupObjectRun.NumberOfTestsRun = testGroupObjectRun.NumberOfTestsRun.Value + 1;
				return;
			}
			testGroupObjectRun.NumberOfTestsRun = 1;
		}

		/// <summary>
		/// This method is called to register the test execution of the test indexed by the referenced method
		/// name has completed. This method should be called immediately after the referenced test method
		/// execution terminates.
		/// </summary>
		public void RegisterTestEnded(string methodName, bool isPassed, bool isFailed, bool isInconclusive, bool isSkipped)
		{
			MethodAssociation association;
			if (_methodAssociations.TryGetValue(methodName, out association))
			{
				RegisterTestEnded(association.UniqueId, association.Name, isPassed, isFailed, isInconclusive, isSkipped);
				return;
			}

			// now test for LegiTest[AnnotationName][MethodName] convention
			if (_methodAssociations.TryGetValue(ProcessMethodNameIfProhibited(methodName), out association))
			{
				RegisterTestEnded(association.UniqueId, association.Name, isPassed, isFailed, isInconclusive, isSkipped);
				return;
			}

			throw new InvalidOperationException(
				"Cannot register test ended for a test method name without an association being created first.");
		}

		private static TestObjectStatus GetTestObjectStatus(bool isPassed, bool isFailed, bool isInconclusive, bool isSkipped)
		{
			// Order sets precedence when several flags are true: Failed beats Passed, which beats
			// Inconclusive, which beats Skipped; no flag set gives Unknown.
			if (isFailed)
			{
				return TestObjectStatus.Failed;
			}

			if (isPassed)
			{
				return TestObjectStatus.Passed;
			}

			if (isInconclusive)
			{
				return TestObjectStatus.Inconclusive;
			}


			if (isSkipped)
			{
				// A skipped test is reported as NotStarted.
				return TestObjectStatus.NotStarted;
			}

			return TestObjectStatus.Unknown;
		}


		public void RegisterTestEnded(Guid testId, string testName, bool isPassed, bool isFailed, bool isInconclusive, bool isSkipped)
		{
			if (TestGroupObjectRun == null)
			{
				throw new InvalidOperationException(
					"Cannot register test operations without registering group operations first.");
			}

			// A test end needs a matching start on this instance, since the run id comes from the
			// start upsert.
			if (TestObjectRun == null)
			{
				throw new InvalidOperationException(
					"Cannot register test end before test start.");
			}

			var testObjectStatus = GetTestObjectStatus(isPassed, isFailed, isInconclusive, isSkipped);

			// bubble up worst status on test end
			BubbleUpStatusIfNecessary(testObjectStatus, TestGroupObjectRun, TestGroupObjectModel);
			BubbleUpStatusIfNecessary(testObjectStatus, TestSuiteObjectRun, TestSuiteObjectModel);
			BubbleUpStatusIfNecessary(testObjectStatus, AssemblyObjectRun, AssemblyObjectModel);

			TestObjectRun.TestObjectStatus = testObjectStatus;
			TestObjectRun.EndTime = DateTime.UtcNow;

			Client.Upsert(TestObjectRun, new TestObjectModel
			{
				TestObjectName = testName,
				TestObjectType = TestObjectType.Test,
				TestObjectUniqueId = testId,
				TestStepType = TestStepType.None,
				ParentId = TestGroupObjectRun.TestObjectId,
				ParentUniqueId = TestGroupObjectRun.TestObjectUniqueId
			});

			// Cleared so that elements and asserts run after the test attach to the group run
			// instead.
			TestObjectRun = null;
		}

		private void BubbleUpStatusIfNecessary(TestObjectStatus status, TestObjectRunModel testGroupObjectRun, TestObjectModel groupObject)
		{
			if (!ShouldBubbleUp(status, testGroupObjectRun.TestObjectStatus))
			{
				return;
			}

			testGroupObjectRun.TestObjectStatus = status;
			Client.Upsert(testGroupObjectRun, groupObject);
		}

		/// <summary>
		/// Business rule for dteermining if we should bubble up a test status.
		/// We only bubble up failure currently.
		/// Passed does not replace notstarted, inprogress, inconclusive or unknown, as there's no way we
		/// can retroactively determine conslusiveness based on combining results.
		/// </summary>
		private static bool ShouldBubbleUp(TestObjectStatus newStatus, TestObjectStatus existingStatus)
		{
			// Only Failed propagates upward, and only once: a parent already Failed is not
			// upserted again. Example: the first failing test marks group, suite and assembly
			// Failed; a second failure sends no parent updates.
			if (newStatus == TestObjectStatus.Failed && existingStatus != TestObjectStatus.Failed)
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// This method is called to register a test step execution
		/// </summary>
		/// <param name="elementId">The unique ID of the step to execute</param>
		/// <param name="elementName">The name of the <see cref="IElement" /> to be executed</param>
		/// <param name="stepType">The type of test step</param>
		/// <param name="action">An inline method to call to run the test step</param>
		public void RunElement(Guid elementId, string elementName, TestStepType stepType, Action action)
		{
			if (action == null)
			{
				throw new ArgumentNullException(nameof(action));
			}

			// Steps attach to the current test when one is open, otherwise to the group, so
			// fixture-level setup and teardown outside a test are still recorded.
			var object2MakeChildrenUnderneath = TestObjectRun ?? TestGroupObjectRun;
			if (object2MakeChildrenUnderneath == null)
			{
				throw new InvalidOperationException(
					"Cannot run element outside the scope of a test or test group.");
			}

			var currentRunPair = AddCurrentRunPair(elementId, elementName, stepType, object2MakeChildrenUnderneath);
			RunElement(action, currentRunPair);
		}

		private void RunElement(Action action, RunPair runPair)
		{
			var state = true;
			try
			{
				action();
			}
			catch (Exception e)
			{
				state = false;

				var ex = e;
				do
				{
					Client.Upsert(new TestExceptionModel
					{
						ExceptionMessage = ex.Message,
						SourceLocation = ex.Source,
						StackTrace = ex.StackTrace,
						TestObjectRunId = runPair.ObjectRun.Id,
						Timestamp = DateTime.UtcNow
					});
					ex = ex.InnerException;
				} while (ex != null);

				// Rethrows after recording so the test framework still sees the original failure
				// and stack.
				throw;
			}
			finally
			{
				runPair.ObjectRun.EndTime = DateTime.UtcNow;
				runPair.ObjectRun.TestObjectStatus = state ? TestObjectStatus.Passed : TestObjectStatus.Failed;
				Client.Upsert(runPair.ObjectRun, runPair.Object);
			}
		}

		private RunPair AddCurrentRunPair(Guid elementId, string elementName, TestStepType stepType, TestObjectRunModel parentRun)
		{
			var actualParentId = parentRun.TestObjectId;
			var actualParentUidd = parentRun.TestObjectUniqueId;
			// Change the parent values for setup or teardown nodes
			if (stepType == TestStepType.TestGroupSetup || stepType == TestStepType.TestGroupTeardown)
			{
				if (TestGroupObjectRun == null)
				{
					throw new InvalidOperationException(
						"Cannot run test level setup / teardown element outside the scope of a test group.");
				}
				actualParentId = TestGroupObjectRun.TestObjectId;
				actualParentUidd = TestGroupObjectRun.TestObjectUniqueId;
			}

			// record element step
			var tosr = new TestObjectRunModel
			{
				StartTime = DateTime.UtcNow,
				ParentId = parentRun.Id,
				TestObjectStatus = TestObjectStatus.InProgress,
				TestObjectUniqueId = elementId
			};
			var to = new TestObjectModel
			{
				TestObjectName = elementName,
				TestObjectType = TestObjectType.Action,
				TestObjectUniqueId = elementId,
				TestStepType = stepType,
				ParentId = actualParentId,
				ParentUniqueId = actualParentUidd
			};
			var result = Client.Upsert(tosr, to, GetAnnotations(elementId));
			// With a null result the step keeps run id and object id 0, and exceptions and asserts
			// for it are recorded against run id 0.
			if (result != null)
			{
				tosr.Id = result.RunId;
				// The object id is copied to both the model and the run so the final upsert in
				// RunElement updates the same server object.
				to.Id = tosr.TestObjectId = result.ObjectId;
			}

			var currentRunPair = new RunPair(to, tosr, elementId, elementName);
			AddRunPair(currentRunPair);
	
			return currentRunPair;
		}

		/// <summary>
		/// Register a result from within a test result extension assertion.
		/// </summary>
		public void PushAssertResult(string sourceElementName, object expected, object actual, bool passed)
		{
			var currentRunPair = FindExistingOrCurrentRunPair(sourceElementName);

			PushAssertResult(sourceElementName, currentRunPair, expected, actual, passed);
		}

		/// <summary>
		/// Register a result from within a test result extension assertion.
		/// </summary>
		public void PushAssertResult(Guid elementId, string sourceElementName, object expected, object actual, bool passed)
		{
			var currentRunPair = FindOrCurrentRunPair(elementId);

			PushAssertResult(sourceElementName, currentRunPair, expected, actual, passed);
		}

		private void PushAssertResult(string sourceElementName, RunPair currentRunPair, object expected, object actual, bool passed)
		{
			// Falls back from the matching run pair to the current test run and then to the group
			// run, so an assert result pushed with no matching element still lands on the nearest
			// open scope.
			var destinationRun = (currentRunPair?.ObjectRun ?? TestObjectRun) ?? TestGroupObjectRun;
			if (destinationRun == null)
			{
				throw new InvalidOperationException(
					"Cannot push assert result outside the scope of an assert element, test or test group.");
			}

			var actualObjectType = actual != null ? TypeHelper.UnversionedAssemblyQualifiedName(actual.GetType()) : string.Empty;
			var expectedObjectType = expected != null ? TypeHelper.UnversionedAssemblyQualifiedName(expected.GetType()) : string.Empty;

			var actualSerializedObject = SerializationHandler.Serialize(actual);
			var expectedSerializedObject = SerializationHandler.Serialize(expected);

			Client.Upsert(new TestAssertModel
			{
				AssertName = sourceElementName,
				ActualObjectType = actualObjectType,
				ActualResult = actualSerializedObject,
				ExpectedObjectType = expectedObjectType,
				ExpectedResult = expectedSerializedObject,
				Pass = passed,
				TestObjectRunId = destinationRun.Id,
				Timestamp = DateTime.UtcNow

			});
		}

		/// <summary>
		/// This method sets up the indexing of a test method by a <see cref="Guid" /> unique identifier and
		/// a <see cref="string" /> name. This method should only be called once per <see cref="Guid" />.
		/// </summary>
		/// <param name="methodName">
		/// This <see cref="string" /> is the name of the test method being registered.
		/// </param>
		/// <param name="testName">
		/// This <see cref="string" /> is the name of the test method being executed.
		/// </param>
		/// <param name="uniqueId">
		/// This <see cref="Guid" /> is the unique identifier of the test method being executed.
		/// </param>
		public void SetMethodAssociation(string methodName, string testName, Guid uniqueId)
		{
			if (string.IsNullOrEmpty(methodName))
			{
				throw new ArgumentNullException(nameof(methodName));
			}

			if (string.IsNullOrEmpty(testName))
			{
				throw new ArgumentNullException(nameof(testName));
			}

			// A repeated method name replaces the earlier association.
			_methodAssociations[methodName] = new MethodAssociation(uniqueId, testName);
		}

		/// <summary>
		/// This method runs a <paramref name="action">method</paramref> within the tracked state of an assertion.
		/// </summary>
		public void RunAssert(Guid elementId, string elementName, Action action)
		{
			if (action == null)
			{
				throw new ArgumentNullException(nameof(action));
			}

			// Asserts need an open test; unlike steps they never fall back to the group run.
			var parentRun = TestObjectRun;
			if (parentRun == null)
			{
				throw new InvalidOperationException(
					"Cannot run assert outside the scope of a test.");
			}

			var currentRunPair = AddCurrentRunPair(elementId, elementName, parentRun);

			RunAssert(action, currentRunPair);
		}

		private void RunAssert(Action action, RunPair runPair)
		{
			var state = true;
			try
			{
				action();
			}
			catch (Exception e)
			{
				state = false;

				var ex = e;
				do
				{
					Client.Upsert(new TestExceptionModel
					{
						ExceptionMessage = ex.Message,
						SourceLocation = ex.Source,
						StackTrace = ex.StackTrace,
						TestObjectRunId = runPair.ObjectRun.Id,
						Timestamp = DateTime.UtcNow
					});
					ex = ex.InnerException;
				} while (ex != null);

				throw;
			}
			finally
			{
				runPair.ObjectRun.TestObjectStatus = state ? TestObjectStatus.Passed : TestObjectStatus.Failed;
				runPair.ObjectRun.EndTime = DateTime.UtcNow;
				Client.Upsert(runPair.ObjectRun, runPair.Object);

				// Only asserts remove their run pair on completion, so lookups by name or id in
				// PushAssertResult stop matching this assert once it finishes.
				RemoveRunPair(runPair);
			}
		}

		private RunPair AddCurrentRunPair(Guid elementId, string elementName, TestObjectRunModel parentRun)
		{
			// record element step
			var tosr = new TestObjectRunModel
			{
				StartTime = DateTime.UtcNow,
				ParentId = parentRun.Id,
				TestObjectStatus = TestObjectStatus.InProgress,
				TestObjectUniqueId = elementId
			};
			var to = new TestObjectModel
			{
				TestObjectName = elementName,
				TestObjectType = TestObjectType.Assert,
				TestObjectUniqueId = elementId,
				TestStepType = TestStepType.Assert,
				ParentId = parentRun.TestObjectId,
				ParentUniqueId = parentRun.TestObjectUniqueId
			};
			var result = Client.Upsert(tosr, to, GetAnnotations(elementId));
			if (result != null)
			{
				tosr.Id = result.RunId;
				to.Id = tosr.TestObjectId = result.ObjectId;
			}

			var currentRunPair = new RunPair(to, tosr, elementId, elementName);
			AddRunPair(currentRunPair);
	
			return currentRunPair;
		}

		private void AddRunPair(RunPair pair)
		{
			lock (TestGroupLock)
			{
				_currentRunPairs.Add(pair);
			}
		}

		private void RemoveRunPair(RunPair pair)
		{
			lock (TestGroupLock)
			{
				_currentRunPairs.Remove(pair);
			}
		}

		private RunPair FindExistingOrCurrentRunPair(string elementName)
		{
			lock (TestGroupLock)
			{
				// Ordinal, case-sensitive name match; if several open pairs share a name, the
				// earliest added wins.
				return _currentRunPairs.FirstOrDefault(x => string.Equals(x.ElementName, elementName, StringComparison.Ordinal));
			}
		}

		private RunPair FindOrCurrentRunPair(Guid elementId)
		{
			lock (TestGroupLock)
			{
				// If several open pairs share an element id, the earliest added wins; none found
				// returns null and the caller falls back.
				return _currentRunPairs.FirstOrDefault(x => x.ElementId == elementId);
			}
		}

		private class RunPair
		{
			private readonly TestObjectModel _testObject;
			private readonly TestObjectRunModel _testObjectRun;
			private readonly string _elementName;

			public RunPair(TestObjectModel testObject, TestObjectRunModel testObjectRun, Guid elementId, string elementName)
			{
				_testObject = testObject;
				_testObjectRun = testObjectRun;
				ElementId = elementId;
				_elementName = elementName;
			}

			public TestObjectModel Object
			{
				get { return _testObject; }
			}

			public TestObjectRunModel ObjectRun
			{
				get { return _testObjectRun; }
			}

			public Guid ElementId { get; }

			public string ElementName
			{
				get { return _elementName; }
			}
		}
	}
}
