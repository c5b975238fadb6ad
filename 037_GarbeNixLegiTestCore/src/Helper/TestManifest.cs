using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Globalization;
using System.Linq;
using System.Security.Cryptography;
using System.Xml;
using System.Xml.Linq;

using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Schema;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.Common.Helper;

namespace GarbeNix.LegiTest.Core.Helper {
	/// <summary>
	/// A test manifest describes all the information LegiTest needs to collect about tests. Such manifests are created by atomic
	/// unit test generators to map back atomic units of tests to their actual tests and groups.
	/// </summary>
	public partial class TestManifest : IXElementSerializable {
		private string _publishUrl;
		private TokenStoreEntry _initialTokens;
		private string _testSuiteName;
		private string _testGroupName;
		private readonly IList<KeyValuePair<string, string>> _testSuiteKeys;

		/// <summary>
		/// Collections are created here so every public constructor starts with empty, non-null
		/// maps and lists that later steps only add to.
		/// </summary>
		private TestManifest() {
			_testSuiteKeys = new List<KeyValuePair<string, string>>();
			MethodAssociations = new Dictionary<string, MethodAssociation>();
			CoverageTargets = new Dictionary<Guid, List<ICoverageTarget>>();
			Annotations = new Dictionary<Guid, List<IAnnotation>>();
		}

		/// <summary>
		/// Deserializes an instance of a <see cref="TestManifest"/> class from a content string.
		/// </summary>
		/// <param name="manifestContent">	The content string. </param>
		/// <exception cref="ArgumentNullException"><paramref name="manifestContent"/> is <see langword="null"/> or empty.</exception>
		public TestManifest(String manifestContent) : this() {
			// Arg check
			if (String.IsNullOrWhiteSpace(manifestContent)) {
				// Blank content is treated like null because there is nothing to parse.
				throw new ArgumentNullException("manifestContent");
			}

			// Set
			this.LoadContentFromString(manifestContent);
		}

		/// <summary>
		/// Creates a new instance of the <see cref="TestManifest"/> class.
		/// </summary>
		/// <param name="group">    The parent test group container. </param>
		/// <param name="testGroup">The test group to base the manifest on. </param>
		/// <exception cref="ArgumentNullException"><paramref name="group"/> is <see langword="null"/>. Or<para/><paramref name="testGroup"/> is <see langword="null"/>.</exception>
		/// <exception cref="InvalidOperationException">This test group has no parent suite.</exception>
		public TestManifest(ITestGroupContainer group, ITestGroup testGroup)
			: this() {
			// Arg check
			if (group == null) {
				throw new ArgumentNullException("group");
			}
			if (testGroup == null) {
				throw new ArgumentNullException("testGroup");
			}
			// The owning suite supplies the suite ID, name, publish URL and keys, so a group
			// without one cannot produce a manifest.
			if (testGroup.OwningSuite == null) {
				throw new InvalidOperationException("Cannot create a test manifest for a group that does not belong to a suite");
			}

			// Set initial information
			TestSuiteId = testGroup.OwningSuite.UniqueId;
			TestSuiteName = testGroup.OwningSuite.Name;
			TestGroupId = testGroup.UniqueId;
			TestGroupName = testGroup.Name;
			PublishUrl = testGroup.OwningSuite.ServerUrl;
			FailOnServerPublishFailure = testGroup.OwningSuite.FailOnServerPublishFailure;

			// Copy initial authentication tokens from the host storage
			if (!String.IsNullOrWhiteSpace(PublishUrl)) {
				InitialTokens = TokenStore.GetTokenFor(PublishUrl.TrimEnd('/'), TestSuiteId);
			}

			// Add custom keys
			testGroup.OwningSuite.CustomKeys.Select(x => new KeyValuePair<string, string>(x.Key, x.Value)).Each(TestSuiteKeys.Add);

			// Add revision
			TestSuiteKeys.Add(new KeyValuePair<string, string>("TestSuiteRevision", testGroup.OwningSuite.Revision.ToString(CultureInfo.InvariantCulture)));

			// Add all tests as method associations
			foreach (ITestContainer t in group.Tests.OrderBy(x => x.MethodName)) {
				// Keyed by method name, so two tests sharing a method name leave only the one that
				// sorts last in this ordered pass.
				MethodAssociations[t.MethodName] = new MethodAssociation(t.UniqueId, t.Name);
			}

			// Add coverage targets for the test group
			AddCoverageTargets(testGroup);
			AddAnnotations(testGroup);

			// Add coverage targets of tests
			foreach (ITest test in testGroup.Tests) {
				AddCoverageTargets(test);
				AddAnnotations(test);
			}

			// Add annotations
			testGroup.GetAllElements().OfType<IAnnotationTarget>().Each(AddAnnotations);
		}

		private void AddAnnotations<T>(T item)
			where T : IAnnotationTarget {
			// Targets without annotations get no entry, so an ID missing from the map means it has
			// no annotations.
			if (item.Annotations.Any()) {
				// Each annotation is cloned so the manifest does not share annotation objects with
				// the live test group.
				Annotations[item.UniqueId] = item.Annotations.Select(x => x.Clone()).ToList();
			}
		}

		/// <summary>
		/// Gets the publish URL to publish test results at.
		/// </summary>
		/// <value>The publish URL. </value>
		[SuppressMessage("Microsoft.Design", "CA1056:UriPropertiesShouldNotBeStrings", Justification = "Considered.")]
		public String PublishUrl {
			get { return _publishUrl; }
			private set { _publishUrl = value; }
		}

		/// <summary>
		/// Gets a value indicating whether should fail when the client is unable to successfully publish a test run to the server.
		/// </summary>
		/// <value><c>true</c> if the test should fail on server publish failure; otherwise, <c>false</c>.</value>
		public Boolean FailOnServerPublishFailure {
			get; private set;
		}

		/// <summary>
		/// Gets the initial publish tokens to use, if any.
		/// </summary>
		/// <value>The initial tokens. </value>
		public TokenStoreEntry InitialTokens {
			get { return _initialTokens; }
			private set { _initialTokens = value; }
		}

		/// <summary>
		/// Gets the unique identifier of the parent test suite of the test group.
		/// </summary>
		/// <value>Unique ID of the test suite. </value>
		public Guid TestSuiteId {
			get;
			private set;
		}

		/// <summary>
		/// Gets the name of the parent test suite of the test group.
		/// </summary>
		/// <value>The name of the test suite. </value>
		public String TestSuiteName {
			get { return _testSuiteName; }
			private set { _testSuiteName = value; }
		}

		/// <summary>
		/// Gets the unique identifier of the test group the manifest is for.
		/// </summary>
		/// <value>Unique ID of the test group. </value>
		public Guid TestGroupId {
			get;
			private set;
		}

		/// <summary>
		/// Gets the name of the test group the manifest is for.
		/// </summary>
		/// <value>The name of the test group. </value>
		public String TestGroupName {
			get { return _testGroupName; }
			private set { _testGroupName = value; }
		}

		/// <summary>
		/// Gets the test suite keys.
		/// </summary>
		/// <value>The test suite keys.</value>
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
		public IList<KeyValuePair<string, string>> TestSuiteKeys {
			get { return _testSuiteKeys; }
		}

		/// <summary>
		/// Gets the method associations of the group. Maps a method name to a pair of test name and UUID.
		/// </summary>
		/// <value>The method associations. </value>
		public IDictionary<String, MethodAssociation> MethodAssociations {
			get;
		}

		/// <summary>
		/// Gets all known coverage targets in the test group.
		/// </summary>
		/// <value>All coverage targets. </value>
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
		public IDictionary<Guid, List<ICoverageTarget>> CoverageTargets {
			get;
		}

		/// <summary>
		/// Gets all known annotations in the test group.
		/// </summary>
		/// <value>All annotations. </value>
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is correct.")]
		public IDictionary<Guid, List<IAnnotation>> Annotations {
			get;
		}

		/// <summary>
		/// Serializes this instance to an XElement.
		/// </summary>
		/// <returns>An XElement that contains the values of this serializable element. </returns>
		public XElement ToXElement() {
			XElement result = new XElement("TestManifest",
				XAttributeProducers.ToXAttribute(FailOnServerPublishFailure, "failOnServerPublishFailureExpression"),
				XAttributeProducers.ToXAttribute(TestSuiteId, "testSuiteId"),
				XAttributeProducers.ToXAttribute(TestSuiteName, "testSuiteName"),
				XAttributeProducers.ToXAttribute(TestGroupId, "testGroupId"),
				XAttributeProducers.ToXAttribute(TestGroupName, "testGroupName"));

			// Add publish URL (optional)
			if (!String.IsNullOrWhiteSpace(PublishUrl)) {
				result.Add(XAttributeProducers.ToXAttribute(PublishUrl, "publishUrl"));
			}

			// Add keys
			XElement keys = new XElement("Keys");
			foreach (KeyValuePair<string, string> keyPair in TestSuiteKeys) {
				keys.Add(new XElement("Key", XAttributeProducers.ToXAttribute(keyPair.Key, "key"), XAttributeProducers.ToXAttribute(keyPair.Value, "value")));
			}
			result.Add(keys);

			// Add method associations
			XElement methodAssociations = new XElement("MethodAssociations");
			foreach (KeyValuePair<string, MethodAssociation> methodAssociationPair in MethodAssociations) {
				methodAssociations.Add(new XElement("MethodAssociation",
					XAttributeProducers.ToXAttribute(methodAssociationPair.Key, "methodName"),
					XAttributeProducers.ToXAttribute(methodAssociationPair.Value.Name, "testName"),
					XAttributeProducers.ToXAttribute(methodAssociationPair.Value.UniqueId, "testUniqueId")));
			}
			result.Add(methodAssociations);

			// Add coverage targets
			if (CoverageTargets.Any()) {
				XElement coverageTargets = new XElement("CoverageTargets");
				foreach (KeyValuePair<Guid, List<ICoverageTarget>> coverageTargetPair in CoverageTargets) {
					coverageTargets.Add(new XElement("CoverageItem",
						XAttributeProducers.ToXAttribute(coverageTargetPair.Key, "uniqueId"),
						coverageTargetPair.Value.ToXElement("Targets")));
				}
				result.Add(coverageTargets);
			}

			// Add annotations
			if (Annotations.Any()) {
				XElement annotations = new XElement("Annotations");
				foreach (KeyValuePair<Guid, List<IAnnotation>> annotationPair in Annotations) {
					annotations.Add(new XElement("AnnotationItem",
						XAttributeProducers.ToXAttribute(annotationPair.Key, "uniqueId"),
						annotationPair.Value.ToXElement("Annotations")));
				}
				result.Add(annotations);
			}

			// Add authentication tokens
			if (InitialTokens != null) {
				// Add access token
				result.Add(XAttributeProducers.ToXAttribute(StringEncrypt.Encrypt(InitialTokens.AccessToken), "accessToken"));

				// Add refresh token
				result.Add(XAttributeProducers.ToXAttribute(StringEncrypt.Encrypt(InitialTokens.RefreshToken), "refreshToken"));
			}

			// Done
			return result;
		}

		/// <summary>
		/// Restores the properties of this instance from the specified XElement.
		/// </summary>
		/// <param name="element">The element from which to restore.</param>
		/// <exception cref="ArgumentNullException"><paramref name="element"/> is <see langword="null"/>.</exception>
		/// <exception cref="InvalidDataException">The element could not be deserialized.</exception>
		public void FromXElement(XElement element) {
			// Arg check
			if (element == null) {
				throw new ArgumentNullException("element");
			}

			// Set properties
			PublishUrl = element.GetChildAttributeValue("publishUrl");
			// A manifest without this attribute is restored as failing on publish failure, so
			// older or hand-written manifests default to strict behaviour.
			if (!element.ParseChildAttribute("failOnServerPublishFailureExpression", XAttributeParsers.Boolean(x => { FailOnServerPublishFailure = x; }))) {
				FailOnServerPublishFailure = true;
			}

			// Suite and group IDs and names are required; any of them missing or blank makes the
			// whole manifest invalid.
			if (!element.ParseChildAttribute("testSuiteId", XAttributeParsers.Guid(x => { TestSuiteId = x; }))) {
				throw new InvalidDataException("No test suite ID could be found");
			}

			TestSuiteName = element.GetChildAttributeValue("testSuiteName");
			if (String.IsNullOrWhiteSpace(TestSuiteName)) {
				throw new InvalidDataException("No test suite name could be found");
			}

			if (!element.ParseChildAttribute("testGroupId", XAttributeParsers.Guid(x => { TestGroupId = x; }))) {
				throw new InvalidDataException("No test group ID could be found");
			}

			TestGroupName = element.GetChildAttributeValue("testGroupName");
			if (String.IsNullOrWhiteSpace(TestGroupName)) {
				throw new InvalidDataException("No test group name could be found");
			}

			// Read keys
			DeserializeKeys(element);

			// Read method associations
			DeserializeMethodAssociations(element);

			// Read coverage targets
			DeserializeCoverageTargets(element);

			// Read annotations
			DeserializeAnnotations(element);

			// Read tokens
			DeserializeTokens(element);
		}

		/// <summary>
		/// Leaves InitialTokens untouched when either attribute is missing, so tokens already set
		/// on the instance survive.
		/// </summary>
		private void DeserializeTokens(XElement element) {
			String accessToken = element.GetChildAttributeValue("accessToken");
			String refreshToken = element.GetChildAttributeValue("refreshToken");
			// Both tokens must be present; a manifest carrying only one of them restores with no
			// initial tokens at all.
			if (!String.IsNullOrWhiteSpace(accessToken) && !String.IsNullOrWhiteSpace(refreshToken)) {
				try {
					// Tokens are kept only when both decrypt; a value that is not valid ciphertext
					// or cannot be decrypted leaves the manifest without tokens instead of failing
					// the whole load.
					InitialTokens = new TokenStoreEntry(StringEncrypt.Decrypt(accessToken), StringEncrypt.Decrypt(refreshToken));
				} catch (FormatException) {
					InitialTokens = null;
				} catch (CryptographicException) {
					InitialTokens = null;
				}
			}
		}

		private void DeserializeAnnotations(XContainer element) {
			XElement annotationCollection = element.Elements("Annotations").FirstOrDefault();
			if (annotationCollection != null) {
				foreach (XElement annotationItem in annotationCollection.Elements("AnnotationItem")) {
					Guid itemUniqueId = Guid.Empty;
					// Items without a parseable unique ID are skipped silently instead of failing
					// the load.
					if (annotationItem.ParseChildAttribute("uniqueId", XAttributeParsers.Guid(x => itemUniqueId = x))) {
						List<IAnnotation> annotations = new List<IAnnotation>();
						annotationItem.DeserializeChildElements("Annotations", annotations, x => new Annotation());
						// A repeated unique ID replaces the earlier list rather than merging with
						// it.
						Annotations[itemUniqueId] = annotations;
					}
				}
			}
		}

		private void DeserializeCoverageTargets(XContainer element) {
			XElement coverageTargetCollection = element.Elements("CoverageTargets").FirstOrDefault();
			if (coverageTargetCollection != null) {
				foreach (XElement targetItem in coverageTargetCollection.Elements("CoverageItem")) {
					Guid coverageItemUniqueId = Guid.Empty;
					// Items without a parseable unique ID are skipped; a repeated ID keeps only
					// the last list read.
					if (targetItem.ParseChildAttribute("uniqueId", XAttributeParsers.Guid(x => coverageItemUniqueId = x))) {
						List<ICoverageTarget> coverageTargets = new List<ICoverageTarget>();
						targetItem.DeserializeChildElements("Targets", coverageTargets, x => new CoverageTarget());
						CoverageTargets[coverageItemUniqueId] = coverageTargets;
					}
				}
			}
		}

		private void DeserializeMethodAssociations(XContainer element) {
			XElement methodAssociationCollection = element.Elements("MethodAssociations").FirstOrDefault();
			if (methodAssociationCollection != null) {
				foreach (XElement methodAssociation in methodAssociationCollection.Elements("MethodAssociation")) {
					String methodName = methodAssociation.GetChildAttributeValue("methodName");
					String testName = methodAssociation.GetChildAttributeValue("testName");
					Guid testUniqueId = Guid.Empty;
					// An association is kept only when method name, test name and a parseable test
					// ID are all present; otherwise the entry is dropped without error.
					if (!String.IsNullOrWhiteSpace(methodName) && !String.IsNullOrWhiteSpace(testName) && methodAssociation.ParseChildAttribute("testUniqueId", XAttributeParsers.Guid(x => testUniqueId = x))) {
						MethodAssociations[methodName] = new MethodAssociation(testUniqueId, testName);
					}
				}
			}
		}

		private void DeserializeKeys(XContainer element) {
			XElement keyCollection = element.Elements("Keys").FirstOrDefault();
			if (keyCollection != null) {
				// Parse each key
				foreach (XElement keyPair in keyCollection.Elements("Key")) {
					String key = keyPair.GetChildAttributeValue("key");
					String value = keyPair.GetChildAttributeValue("value");
					// A blank key drops the entry, but an empty value is accepted; only a missing
					// value attribute is rejected.
					if (!String.IsNullOrWhiteSpace(key) && value != null) {
						// Keys are appended, so restoring into an instance that already holds keys
						// adds to them rather than replacing them.
						TestSuiteKeys.Add(new KeyValuePair<string, string>(key, value));
					}
				}
			}
		}

		/// <summary>
		/// Returns a <see cref="String"/> that represents this instance.
		/// </summary>
		/// <returns>A <see cref="String"/> that represents this instance.</returns>
		public override String ToString() {
			return this.SaveContentAsString();
		}
	}
}
