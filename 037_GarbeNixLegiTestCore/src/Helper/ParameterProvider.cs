namespace GarbeNix.LegiTest.Core.Helper
{
	using System;
	using System.CodeDom;
	using System.Collections.Generic;
	using System.Diagnostics.CodeAnalysis;
	using System.Globalization;
	using System.IO;
	using System.Linq;
	using System.Linq.Expressions;
	using System.Xml;
	using System.Xml.Linq;
	using GarbeNix.Common.Helper;
	using GarbeNix.LegiTest.Contracts.Core;
	using GarbeNix.LegiTest.Core.Schema;
	using GarbeNix.LegiTest.Core.Properties;
	using log4net;

	/// <summary>
	/// Looks up typed parameter values.
	/// </summary>
	public class ParameterProvider : IParameterProvider
	{
		private static readonly ILog Log = LogManager.GetLogger("ParameterProvider");
		/// <summary>
		/// A single static lock is shared by every provider instance, so initialization of one
		/// provider also waits on any other that is initializing.
		/// </summary>
		private static readonly object SyncRoot = new object();

		private readonly Guid _testSuiteId;
		private readonly Type _testType;
		private readonly TestSuiteParameterSet _rootParameterSet;

		private bool _initialized;
		/// <summary>
		/// Starts empty so IsParameterized never meets a null set; Initialize replaces it once the
		/// merged mappings are known.
		/// </summary>
		private HashSet<Guid> _parameterizedElementIds = new HashSet<Guid>();

		/// <summary>
		/// Required initialization. The constructor must fully encapsulate the class so that parameters can be requested immediately after construction and parameter provisions are complete.
		/// </summary>
		public ParameterProvider(Guid testSuiteId, Type testType)
		{
			if (testType == null)
			{
				throw new ArgumentNullException("testType");
			}
			// Runs before any parameter file is loaded so type references in those files can be
			// resolved.
			ReferenceRetargeter.Initialize();
			_testSuiteId = testSuiteId;
			_testType = testType;
			_rootParameterSet = new TestSuiteParameterSet
			{
				ApplicableTestSuiteId = testSuiteId
			};
		}

		/// <summary>
		/// The name under which the parameter provider will be available in tests.
		/// </summary>
		public const string Name = "parameterProvider";

		/// <summary>
		/// The path, relative to a special folder, that is searched for parameter settings files.
		/// </summary>
		public const string SpecialFolderPathExtension = @"\GarbeNix\LegiTest";

		/// <summary>
		/// Returns a code expression that will evaluate parameters embedded in the string at runtime.
		/// </summary>
		public static CodeExpression GetExpandedStringLiteralExpression(string value)
		{
			// The generated call goes through the static field named by Name, so the generated
			// class must also declare FieldDeclaration and assign it with ObjectCreationStatement.
			return new CodeMethodInvokeExpression(
				new CodeMethodReferenceExpression(FieldReference, "ExpandParametersAndEnvironmentVariables"),
				new CodePrimitiveExpression(value));
		}

		/// <summary>
		/// The type of a member field containing a reference to an instance of this class.
		/// </summary>
		public static Type Type
		{
			get
			{
				return typeof(IParameterProvider);
			}
		}

		/// <summary>
		/// The code element representing a reference to a member field containing an instance of this class.
		/// </summary>
		public static CodeMemberField FieldDeclaration
		{
			get
			{
				// Static so that every test in the generated class shares one provider and one
				// lazy load of the settings files.
				return new CodeMemberField(Type, Name)
				{
					Attributes = MemberAttributes.Static,
					Comments =
					{
						new CodeCommentStatement(Strings.ParameterProvider_FieldDeclaration_Parameter_provider_used_to_find_parameters_for_individual_elements)
					}
				};
			}
		}

		/// <summary>
		/// Code expression representing a reference to a member field containing an instance of this class.
		/// </summary>
		public static CodeFieldReferenceExpression FieldReference
		{
			get
			{
				// A null target makes the reference unqualified, so the generated code must sit
				// inside the class that declares the field.
				return new CodeFieldReferenceExpression(null, Name);
			}
		}

		/// <summary>
		/// Builds a strongly typed instance of the parameter provider.
		/// </summary>
		/// <param name="implementingType">String representating a static type reference to this class.</param>
		public static CodeObjectCreateExpression ObjectCreationExpression(string implementingType, ITestGroup testGroup)
		{
			if (testGroup == null)
			{
				throw new ArgumentNullException("testGroup");
			}

			return new CodeObjectCreateExpression(
				typeof(ParameterProvider),
				new CodeObjectCreateExpression(typeof(Guid), new CodePrimitiveExpression(testGroup.OwningSuite.UniqueId.ToString("D", CultureInfo.InvariantCulture))),
				new CodeTypeOfExpression(implementingType));
		}

		/// <summary>
		/// Builds an assignment instance of the parameter provider.
		/// </summary>
		/// <param name="implementingType">String representating a static type reference to this class.</param>
		public static CodeAssignStatement ObjectCreationStatement(string implementingType, ITestGroup testGroup)
		{
			return new CodeAssignStatement(FieldReference, ObjectCreationExpression(implementingType, testGroup));
		}

		/// <summary>
		/// Returns the typed value of a parameter for a given element, element context, or element group context as calculated from the parameter sets provided in LegiTest SQL Assist project properties.
		/// </summary>
		/// <typeparam name="T">The type of the parameter. This must be included as a CLR type property in a parameter set and found in a relevant context.</typeparam>
		/// <param name="elementUniqueId">The unique identifier of the element to resolve the parameter for.</param>
		/// <param name="property">An expression describing the property and it's default value. Example: <code language="CSharp">parameterProvider.GetTypedParameter(element.UniqueId, () => property, default(int))</code></param>
		[SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Required for compiler to understand expected expression tree.")]
		public T GetTypedParameter<T>(Guid elementUniqueId, Expression<Func<T>> property)
		{
			if (property == null)
			{
				throw new ArgumentNullException("property");
			}
			// The lambda is compiled and run only to read the current value of the property, which
			// becomes the default.
			var compile = property.Compile();
			return GetTypedParameter<T>(elementUniqueId, property.GetPropertyName<T>(), compile());
		}

		/// <summary>
		/// Returns the typed value of a parameter for a given element, element context, or element group context as calculated from the parameter sets provided in LegiTest SQL Assist project properties.
		/// This version is preferred only if it is more convenient than the method that uses an expression tree, for example when called by code generated from Razor templates.
		/// </summary>
		/// <typeparam name="T">The type of the parameter. This must be included as a CLR type property in a parameter set and found in a relevant context.</typeparam>
		/// <param name="elementUniqueId">The unique identifier of the element to resolve the parameter for.</param>
		/// <param name="propertyName">The name of the CLR type property representing the parameter in a parameter set.</param>
		/// <param name="defaultValue">The value to default to in the absence of the parameter in the context of the requested element.</param>
		public T GetTypedParameter<T>(Guid elementUniqueId, string propertyName, T defaultValue)
		{
			// Since all of the parameter set contexts are defined before any code is generated, we can defer Initialize until code is actually needed at runtime.

			lock (SyncRoot)
			{
				// Reads and writes of _initialized happen under the lock, so Initialize runs at
				// most once per instance even with concurrent callers.
				if (!_initialized)
				{
					Initialize();
				}
			}

			// The lookup runs after the lock is released, so it relies on the root set not being
			// changed again after initialization.
			return _rootParameterSet.GetTypedParameter(elementUniqueId, propertyName, defaultValue);
		}

		/// <summary>
		/// Returns the typed value of a parameter described by data explicitly mapped to the test and not to an element in the test. For use with ad-hoc or programatically defined test properties.
		/// </summary>
		/// <typeparam name="T">The type of the parameter. This must be included as a CLR type property in a parameter set visible to the test.</typeparam>
		/// <param name="parameterName">The name of the parameter to look up.</param>
		/// <param name="defaultValue">The value to default to in the absence of the parameter.</param>
		public T GetTypedParameter<T>(string parameterName, T defaultValue)
		{
			lock (SyncRoot)
			{
				if (!_initialized)
				{
					Initialize();
				}
			}

			return _rootParameterSet.GetTypedParameter(parameterName, defaultValue);
		}

		public bool IsParameterized(Guid elementUniqueId)
		{
			lock (SyncRoot)
			{
				if (!_initialized)
				{
					Initialize();
				}

				// Unlike the other accessors, this read stays inside the lock because
				// _parameterizedElementIds is replaced during Initialize.
				return _parameterizedElementIds.Contains(elementUniqueId);
			}
		}

		/// <summary>
		/// Returns a string with parameter and environment variable references resolved. Parameter
		/// references are identified in the string as ${ParameterName}
		/// </summary>
		public string ExpandParametersAndEnvironmentVariables(string value)
		{
			lock (SyncRoot)
			{
				if (!_initialized)
				{
					Initialize();
				}
			}

			return _rootParameterSet.ExpandParametersAndEnvironmentVariables(value);
		}

		public void SetResourcesSource(IDictionary<string, object> resources)
		{
			// Passed straight to the root set without initializing, so resources can be supplied
			// before the first parameter lookup.
			_rootParameterSet.SetResourcesSource(resources);
		}

		/// <summary>
		/// In the constructor, all we store are subject ids and mutable state on disk can change before code is run, so we defer loading the data sources until we need to by putting all further initialization here in a way that is protected from multiple attempts at cross-thread initialization.
		/// </summary>
		private void Initialize()
		{
			// Collect the files that set the parameters...
			// ...starting with the folder of the assembly containing the test, then the common application data and personal folders
			var candidateFileNames = new List<string>();
			// The order of folders decides the load order, and with it which file's value wins
			// when sets are merged.
			AddFolderFiles(AssemblyfolderAssemblyLocation, candidateFileNames);

			AddSpecialFolderFiles(Environment.SpecialFolder.CommonApplicationData, candidateFileNames);
			AddSpecialFolderFiles(Environment.SpecialFolder.Personal, candidateFileNames);
			var availableParameterSets = LoadParameterSets(candidateFileNames);

			// Merge all global parameter sets first
			MergeParameterSets(availableParameterSets, p => p.ApplicableTestSuiteId.GetValueOrDefault(Guid.Empty) == Guid.Empty);
			// Then merge the parameter sets specific to this test suite
			MergeParameterSets(availableParameterSets, p => p.ApplicableTestSuiteId.HasValue && p.ApplicableTestSuiteId.Value == _testSuiteId);

			// Built from the fully merged set, so only elements mapped by some loaded file report
			// as parameterized.
			_parameterizedElementIds = new HashSet<Guid>(_rootParameterSet.Mappings.Select(x => x.TargetElementId));
			// Set last, so an exception earlier in this method leaves the provider uninitialized
			// and the next call tries again.
			_initialized = true;
		}

		private void MergeParameterSets(IEnumerable<ITestSuiteParameterSet> parameterSets, Func<ITestSuiteParameterSet, bool> selector)
		{
			parameterSets
				.Where(selector)
				.Each(MergeParameterSet);
		}

		private string AssemblyfolderAssemblyLocation
		{
			get
			{
				var builder = new UriBuilder(_testType.Assembly.CodeBase);
				return Path.GetDirectoryName(Uri.UnescapeDataString(builder.Path));
			}
		}

		private static void AddSpecialFolderFiles(Environment.SpecialFolder specialFolder, ICollection<string> fileNames)
		{
			try
			{
				// Plain concatenation works because the extension starts with a backslash. An
				// empty folder path becomes just the extension, which then fails the existence
				// check unless that rooted path exists.
				AddFolderFiles(Environment.GetFolderPath(specialFolder) + SpecialFolderPathExtension, fileNames);
			}
			catch (PlatformNotSupportedException)
			{
				// Intentionally do nothing and proceed to return any remaining matches
			}
		}

		private static void AddFolderFiles(string folder, ICollection<string> fileNames)
		{
			// Returning here skips folders that cannot be resolved, so a missing location never
			// stops the search.
			if (string.IsNullOrWhiteSpace(folder))
			{
				return;
			}

			try
			{
				if (!Directory.Exists(folder))
				{
					return;
				}
				Directory
					.GetFiles(folder, "*.legitestSettings", SearchOption.AllDirectories)
					.Each(fileNames.Add);
			}
			catch (IOException)
			{
				// Catch the generic IOException rather than FileNotFoundException, DirectoryNotFoundException, etc
				// Intentionally do nothing and proceed to return any remaining matches
			}
		}

		internal void MergeParameterSet(ITestSuiteParameterSet parameterSet)
		{
			// The true flag is passed on every merge, so later sets are applied over what earlier
			// ones set.
			_rootParameterSet.MergeFrom(parameterSet, true);
		}

		private static IList<ITestSuiteParameterSet> LoadParameterSets(IEnumerable<string> fileNames)
		{
			var results = new List<ITestSuiteParameterSet>();

			foreach (var fileName in fileNames)
			{
				XElement document;
				try
				{
					// A file that cannot be read or parsed is logged and skipped, so one bad
					// settings file never stops the others from loading.
					document = XElement.Parse(File.ReadAllText(fileName));
				}
				catch (XmlException e)
				{
					Log.Warn(string.Format(CultureInfo.CurrentCulture, "Could not load file '{0}' as a test suite parameter set", fileName), e);
					continue;
				}
				catch (IOException e)
				{
					Log.Warn(string.Format(CultureInfo.CurrentCulture, "Could not load file '{0}' as a test suite parameter set", fileName), e);
					continue;
				}

				var parameterSet = new TestSuiteParameterSet();
				try
				{
					parameterSet.FromXElement(document);
				}
				catch (InvalidDataException e)
				{
					Log.Warn(string.Format(CultureInfo.CurrentCulture, "Could not load file '{0}' as a test suite parameter set", fileName), e);
					continue;
				}
				// Results keep the order of the file names, which the merge relies on for
				// precedence.
				results.Add(parameterSet); 
			}

			return results;
		}
	}
}
