/*
 * Defines a test-step action that does not run the XPath lookup itself but emits CodeDom
 * statements for the generated test to run. The generated code reads a stored test resource,
 * converts it to a string, and passes it with the configured XPath to XPathExtractor.ExtractNode.
 * It stores the found node's InnerText under the target key, or else fails or stores null. The
 * four settings live in CreationParameters under the keys declared in
 * CreateConfigurationDescription. ValidateParameters checks those settings before generation, and
 * GeneratedTestResources tells later steps that the target key will hold a string.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.Xml.XPath;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Assertions;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Actions
{
    public class XPathExtractAction : TestStepAction
    {
        internal const string ActionName = "XPath Extract";
        public static readonly Guid UniqueActionTypeId = new Guid("5B410AFE-16E7-4337-8E49-5885BEE3BD23");

        /// <summary>
        /// The type id and option schema go to the base constructor, so CreationParameters already
        /// holds the four options when the property setters below run.
        /// </summary>
        public XPathExtractAction()
            : base(XPathExtractAction.UniqueActionTypeId, CreateConfigurationDescription())
        {
            this.Name = XPathExtractAction.ActionName;
            this.TestCategory = MiscellaneousTestCategory.Instance;
            this.IconGeometry = "M0.83000004,6.676 C1.199,6.7810001 1.563,6.8170001 1.872,6.8169999 L2.675,6.8169999 1.164,7.479 1.164,7.498 4.7740002,9.0800002 4.7740002,10.135 0,7.916 0,7.061 z M9.2259998,4.8430002 L14,7.0320001 14,7.9460001 9.2259998,10.135 9.2259998,9.0810001 12.916,7.4990001 12.916,7.479 9.2259998,5.8980002 z M4.7740002,4.8420002 L4.7740002,5.8970002 4.4819999,6.025 4.4819999,4.978 z M7.6430001,3.322 L8.6479998,3.322 6.5190001,10.532 5.5139999,10.532 z M2.7869999,0 L4.3270001,0 5.723,1.3959999 4.3270001,2.7930002 2.7869999,2.7930002 3.7130001,1.868 1.8710002,1.868 C1.275,1.868 0.94499999,2.566 0.94499993,3.2450001 0.94499999,3.9250002 1.291,4.6220002 1.8710002,4.6220002 L3.2320001,4.6220002 3.2320001,5.5680001 1.8710002,5.5680001 C0.113,5.5680001 0,4.1240001 0,3.2110002 0,2.2990003 0.113,0.92300034 1.8710002,0.92300034 L3.7130001,0.92300034 z";
        }

        /// <summary>
        /// Each option's first argument is the key that the properties read back from
        /// CreationParameters, so renaming one here breaks the matching property.
        /// FailIfNodeNotFound defaults to true.
        /// </summary>
        private static IOptionGroup CreateConfigurationDescription()
        {
            var group = new OptionGroup("XPathExtract", ActionName, "Execute a value from XML and place it in the test resources");

            group.Add(new TestResourceOption("ResourceKey",
                "Resource key",
                "The resource key of the XML to inspect",
                typeof (string).FullName, typeof(object).FullName));
            group.Add(new StringOption("Path", "Path", "The XPath to apply to the XML to retrieve the value", String.Empty, true));            
            group.Add(new BoolOption("FailIfNodeNotFound", 
                "Fail if node not found", 
                "True if the test should fail if the given XPath is not found in the supplied XML", 
                true));
            group.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Target resource key", "The key to give to the retrieved value placed in the test resources", true));
            return group;
        }

        /// <summary>
        /// Errors accumulate rather than stopping at the first one, so one call can report a
        /// missing key, target and path together.
        /// </summary>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
            {
                // The resource checks run only when the action is attached to a test or group,
                // because only then are earlier steps' resources available to search. A detached
                // action skips straight to the target and path checks.
                if (this.OwningTest != null || this.OwningGroup != null)
                {
                    var availableResources = this.GetAvailableTestResources().ToList();

                    // This check uses IsNullOrEmpty, so a key of only spaces passes here and is
                    // then looked up among the available resources.
                    if (String.IsNullOrEmpty(this.ResourceKey))
                    {
                        errors.Add("No resource key specified for the value to compare");
                    }
                    else if (!availableResources.Any(x => x.ResourceKey == this.ResourceKey))
                    {
                        errors.Add("Resource to compare not created by any previous test actions");
                    }
                }

                if (String.IsNullOrWhiteSpace(this.TargetResourceKey))
                {
                    errors.Add("No target resource key specified");
                }

                if (String.IsNullOrWhiteSpace(this.Path))
                {
                    errors.Add("No path specified");
                }
                else
                {
                    // Compiling against a navigator over an empty XmlDocument checks only the
                    // XPath syntax, and no XML is needed. A malformed expression throws
                    // XPathException, which becomes a validation error.
                    var navigator = new XmlDocument().CreateNavigator();

                    try
                    {
                        navigator.Compile(this.Path);
                    }
                    catch (XPathException)
                    {
                        errors.Add("The specified path is not valid");
                    }
                }
            });
        }

        /// <summary>
        /// Unlike the other settings, this key is read through ComposedOptions&lt;string&gt;,
        /// matching the TestResourceOption registered for it.
        /// </summary>
        public string ResourceKey
        {
            get
            {
                return this.CreationParameters.ComposedOptions<string>()["ResourceKey"];
            }
            set
            {
                this.CreationParameters.ComposedOptions<string>()["ResourceKey"] = value;
            }
        }

        public string Path
        {
            get { return this.CreationParameters.StringOptions["Path"]; }
            set { this.CreationParameters.StringOptions["Path"] = value; }
        }

        public string TargetResourceKey
        {
            get { return this.CreationParameters.StringOptions["TargetResourceKey"]; }
            set { this.CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        public bool FailIfNodeNotFound
        {
            get { return this.CreationParameters.BoolOptions["FailIfNodeNotFound"]; }
            set { this.CreationParameters.BoolOptions["FailIfNodeNotFound"] = value; }
        }

        /// <summary>
        /// This is an iterator, so a null context throws only when the sequence is first
        /// enumerated, not when the method is called. The emitted variable names sourceRaw, source
        /// and node are fixed, and later statements refer to them by name.
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container,
           IGenerationContext context)
        {
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }

            // The resource is fetched as object because the option accepts both string and object
            // resources.
            yield return context.TestResources.GetAsType(ResourceKey, typeof(object), "sourceRaw");

            // Convert.ChangeType to string turns whatever was stored into text that the generated
            // code can hand to the extractor.
            CodeMethodInvokeExpression convertCallExpression = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(Convert)), "ChangeType", new CodeExpression[] { new CodeVariableReferenceExpression("sourceRaw"), new CodeTypeOfExpression(typeof(string)) });
            yield return new CodeVariableDeclarationStatement(typeof(string), "source", new CodeCastExpression(typeof(string), convertCallExpression));

            // Path is emitted as a literal, so the XPath is fixed when the code is generated and
            // later edits need regeneration.
            CodeMethodInvokeExpression extractNodeExpression =
                new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof (XPathExtractor)),
                    "ExtractNode",
                    new CodeVariableReferenceExpression("source"), new CodePrimitiveExpression(Path));
            yield return new CodeVariableDeclarationStatement(typeof (XmlNode), "node", extractNodeExpression);

            var variable = new CodeVariableReferenceExpression("node");
            // The generated null test picks the branch at run time. For a found node, its
            // InnerText is stored. For a missing node with FailIfNodeNotFound false, the else
            // branch stores null under the same key. With it true, the assert emitter's fail
            // statements run instead.
            yield return new CodeConditionStatement(
                new CodeBinaryOperatorExpression(variable, CodeBinaryOperatorType.IdentityInequality, new CodePrimitiveExpression(null)),
                new CodeStatement[]
                {
                    context.TestResources.Store(this.TargetResourceKey, new CodePropertyReferenceExpression(variable, "InnerText"))
                },
                this.FailIfNodeNotFound ? container.GenerationTarget.AssertEmitter.Fail(this.UniqueId, this.Name, "Node Found", string.Format(CultureInfo.CurrentCulture, Strings.XPathExtractAction_Could_not_find_the_XPath___0___in_the_supplied_XML_, this.Path)).ToArray()
                    : new CodeStatement[] { context.TestResources.Store(this.TargetResourceKey, new CodePrimitiveExpression(null)) });
        }

        /// <summary>
        /// The action depends on no test assets, so the sequence is empty.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        /// <summary>
        /// Reports one string resource under TargetResourceKey, matching the InnerText the
        /// generated code stores. Validation of later steps finds the key here.
        /// </summary>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                yield return new TestResource(this, this.TargetResourceKey, typeof(string).FullName, "String");
            }
        }
    }
}
