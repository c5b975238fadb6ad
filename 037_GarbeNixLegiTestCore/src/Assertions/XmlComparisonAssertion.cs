/*
 * Defines an assertion that, at generation time, emits CodeDom statements to load two string
 * resources, build an XmlComparer from them and the configured XPath, whitespace and
 * attribute-order settings, call CompareXml, and pass the result to the generation target's assert
 * emitter. Every setting is kept in CreationParameters option collections under the names that
 * CreateOptions registers, so each property's key must match its option name there. Validation
 * checks that earlier test actions produced both resources as strings before any code is
 * generated.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Assertions
{
    /// <summary>
    /// Asserts that two Xml strings are the same.
    /// </summary>
    public class XmlComparisonAssertion : TestAssertion
    {
        /// <summary>
        ///     Gets the key of the actual Xml resource.
        /// </summary>
        public string ActualXmlResourceKey
        {
            // Reads and writes the same "ActualXmlResourceKey" entry that CreateOptions registers
            // as a string-typed test resource option.
            get { return CreationParameters.ComposedOptions<string>()["ActualXmlResourceKey"]; }
            set { CreationParameters.ComposedOptions<string>()["ActualXmlResourceKey"] = value; }
        }

        /// <summary>
        /// Gets the values emitted by this instance when the test exucutes.
        /// </summary>
        public override IEnumerable<ITestAssertValue> EmittedAssertValues
        {
            // Yields nothing, so the comparison outcome reaches the test only through the
            // statements the assert emitter produces in CreateStatements.
            get { yield break; }
        }

        /// <summary>
        /// Gets the key of the expected Xml resource.
        /// </summary>
        public string ExpectedXmlResourceKey
        {
            get { return CreationParameters.ComposedOptions<string>()["ExpectedXmlResourceKey"]; }
            set { CreationParameters.ComposedOptions<string>()["ExpectedXmlResourceKey"] = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether attribute order should be compared or not.
        /// </summary>
        /// <value>
        ///   <c>true</c> to compare attribute order; otherwise, <c>false</c>.
        /// </value>
        public bool CompareAttributeOrder
        {
            get { return CreationParameters.BoolOptions["CompareAttributeOrder"]; }
            set { CreationParameters.BoolOptions["CompareAttributeOrder"] = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to ignore whitespaces.
        /// </summary>
        /// <value>
        ///   <c>true</c> to ignore whitespaces; otherwise, <c>false</c>.
        /// </value>
        public bool IgnoreWhitespace
        {
            get { return CreationParameters.BoolOptions["IgnoreWhitespace"]; }
            set { CreationParameters.BoolOptions["IgnoreWhitespace"] = value; }
        }

        /// <summary>
        /// Gets the resource keys that this instance inspects.
        /// </summary>
        public override IEnumerable<string> InspectedResourceKeys
        {
            get
            {
                // Expected comes before actual, the same order in which CreateStatements loads the
                // two resources.
                yield return ExpectedXmlResourceKey;
                yield return ActualXmlResourceKey;
            }
        }

        /// <summary>
        /// Gets the name of the parameters.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // Only the four XPath properties are listed here; CreateStatements fetches just
                // these through GetParameterExpression, while the two flags are written into the
                // generated code as literals.
                return new[] { "XPathExcludeActual", "XPathExcludeExpected", "XPathIncludeActual", "XPathIncludeExpected" };
            }
        }

        /// <summary>
        /// Gets or sets the XPath of the actual Xml to exclude from the comparison.
        /// </summary>
        /// <value>
        /// The XPath to exclude.
        /// </value>
        public string XPathExcludeActual
        {
            // Defaults to string.Empty, as set in CreateOptions; the same holds for the other
            // three XPath properties.
            get { return CreationParameters.StringOptions["XPathExcludeActual"]; }
            set { CreationParameters.StringOptions["XPathExcludeActual"] = value; }
        }

        /// <summary>
        /// Gets or sets the XPath of the expected Xml to exclude from the comparison.
        /// </summary>
        /// <value>
        /// The XPath exclude expected.
        /// </value>
        public string XPathExcludeExpected
        {
            get { return CreationParameters.StringOptions["XPathExcludeExpected"]; }
            set { CreationParameters.StringOptions["XPathExcludeExpected"] = value; }
        }

        /// <summary>
        /// Gets or sets the XPath of the actual Xml that will be compared with the expected Xml.
        /// </summary>
        /// <value>
        /// The XPath include.
        /// </value>
        public string XPathIncludeActual
        {
            get { return CreationParameters.StringOptions["XPathIncludeActual"]; }
            set { CreationParameters.StringOptions["XPathIncludeActual"] = value; }
        }

        /// <summary>
        /// Gets or sets the XPath of the expected Xml that will be compared with the actual Xml.
        /// </summary>
        /// <value>
        /// The XPath include expected.
        /// </value>
        public string XPathIncludeExpected
        {
            get { return CreationParameters.StringOptions["XPathIncludeExpected"]; }
            set { CreationParameters.StringOptions["XPathIncludeExpected"] = value; }
        }


        /// <summary>
        /// Creates the statements.
        /// </summary>
        /// <param name="container">The container.</param>
        /// <param name="context">The context.</param>
        /// <returns></returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // The generated code declares locals named expectedXml and actualXml; those names must
            // match the variable references built further down, because CodeDom does not link
            // them.
            yield return context.TestResources.GetAsType(ExpectedXmlResourceKey, typeof(string), "expectedXml");
            yield return context.TestResources.GetAsType(ActualXmlResourceKey, typeof(string), "actualXml");

            // Each XPath is passed to GetParameterExpression as a property lambda rather than as
            // its current string value.
            CodeExpression includeExpectedXpath = GetParameterExpression(() => XPathIncludeExpected);
            CodeExpression includeActualXpath = GetParameterExpression(() => XPathIncludeActual);
            CodeExpression excludeExpectedXpath = GetParameterExpression(() => XPathExcludeExpected);
            CodeExpression excludeActualXpath = GetParameterExpression(() => XPathExcludeActual);
            // Both flags are read now and frozen as constants, so changing them afterwards only
            // matters once statements are generated again.
            var ignoreWhitespaceExpression = new CodePrimitiveExpression(IgnoreWhitespace);
            var compareAttributeOrderExpression = new CodePrimitiveExpression(CompareAttributeOrder);

            var expectedXmlExpression = new CodeVariableReferenceExpression("expectedXml");
            var actualXmlExpression = new CodeVariableReferenceExpression("actualXml");

            // Arguments follow the order expected, actual, include expected, include actual,
            // exclude expected, exclude actual, ignore whitespace, compare attribute order;
            // CodeDom does not check this, so it must match the XmlComparer constructor. With
            // default options the last two arguments are both false.
            yield return new CodeVariableDeclarationStatement(typeof(XmlComparer), "comparer",
                new CodeObjectCreateExpression(typeof(XmlComparer),
                    expectedXmlExpression, actualXmlExpression,
                    includeExpectedXpath, includeActualXpath, excludeExpectedXpath, excludeActualXpath,
                    ignoreWhitespaceExpression, compareAttributeOrderExpression));

            // CompareXml is called once, and its result is kept in xmlCompareResult so that both
            // Succeeded and Message are read from the same result.
            yield return new CodeVariableDeclarationStatement(typeof(XmlCompareResult), "xmlCompareResult",
                new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("comparer"), "CompareXml"));

            var successProperty = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("xmlCompareResult"), "Succeeded");
            var messageProperty = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("xmlCompareResult"), "Message");

            // Succeeded serves as the condition, and both XML strings plus Message are passed
            // along for reporting; the emitter's statements follow the comparer statements in the
            // order they are returned.
            foreach (var statement in container.GenerationTarget.AssertEmitter.True(UniqueId, Name, Strings.XmlComparisonAssertion_CreateStatements_XML_Comparison, successProperty, expectedXmlExpression, actualXmlExpression, messageProperty))
            {
                yield return statement;
            }
        }

        /// <summary>
        /// Gets all the asset ids that are used by the current instance.
        /// </summary>
        /// <returns></returns>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // Uses no assets; both inputs come from test resources listed in
            // InspectedResourceKeys.
            yield break;
        }

        /// <summary>
        /// Checks nothing when OwningTest is null. Otherwise the expected and actual keys are
        /// checked separately, so one run can report a problem for each. Example: if the expected
        /// key is missing and the actual resource has some type other than string, both messages
        /// are added.
        /// </summary>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create(errors =>
            {
                if (OwningTest != null)
                {
                    // Materialised once so that the presence and type queries below do not
                    // enumerate the available resources again.
                    var previousElements = GetAvailableTestResources().ToList();
                    if (previousElements.All(x => x.ResourceKey != ExpectedXmlResourceKey))
                    {
                        errors.Add("Expected Xml resource not created by any previous test actions.");
                    }
                    else if (previousElements.First(x => x.ResourceKey == ExpectedXmlResourceKey).TypeName != typeof(string).FullName)
                    {
                        errors.Add("Expected Xml resource is not of the correct type.");
                    }
                    if (previousElements.All(x => x.ResourceKey != ActualXmlResourceKey))
                    {
                        errors.Add("Actual Xml resource not created by any previous test actions.");
                    }
                    else if (previousElements.First(x => x.ResourceKey == ActualXmlResourceKey).TypeName != typeof(string).FullName)
                    {
                        errors.Add("Actual Xml resource is not of the correct type.");
                    }
                }
            });
        }

        /// <summary>
        /// The unique assertion type identifier
        /// </summary>
        public static readonly Guid UniqueAssertionTypeId = new Guid("E5D3D261-9FC5-4025-AEB0-FACEB6CC8D74");

        /// <summary>
        /// Static and not readonly; the constructor copies it into Name as the default display
        /// name.
        /// </summary>
        internal static string DisplayName = Strings.XmlComparisonAssertion_CreateOptions_Xml_Comparison;

        /// <summary>
        /// Initializes a new instance of the <see cref="XmlComparisonAssertion"/> class.
        /// </summary>
        public XmlComparisonAssertion()
            : base(UniqueAssertionTypeId, CreateOptions())
        {
            // Set after the base constructor has already received the option group from
            // CreateOptions.
            Name = DisplayName;
            TestCategory = MiscellaneousTestCategory.Instance;
            IconGeometry = "M83.859997,107.132 C84.183998,107.851 84.452999,108.393 84.695,108.836 L74.750999,127.972 67.957998,127.972 77.942997,108.756 C79.955997,108.367 81.936996,107.82899 83.859997,107.132 z M31.330997,62.576998 L32.773998,62.576998 C32.019999,66.117998 31.763998,69.741999 32.006997,73.339998 L22.920998,89.149998 36.564998,89.149998 C37.860998,91.550999 39.432998,93.838997 41.273998,95.975998 L22.897999,95.975998 34.237999,115.722 59.440998,115.722 53.657998,105.557 C58.760998,108.05099 64.389997,109.394 70.225998,109.453 L63.422998,122.546 31.330997,122.546 14.273998,92.785 14.146997,92.563 z M20.293999,57.355997 L27.115999,57.355997 6.8019981,92.549999 27.115999,127.77 20.298998,127.77 0,92.563 z M70.659248,44.625125 C63.983749,44.625498 57.307999,47.172998 52.214997,52.267997 42.028998,62.451998 42.028998,78.956997 52.214997,89.139999 62.400999,99.330997 78.917999,99.329998 89.101997,89.142998 99.292,78.954998 99.292,62.456999 89.101997,52.264998 84.009998,47.171498 77.334747,44.624748 70.659248,44.625125 z M70.660248,41.433247 C78.152248,41.432748 85.643997,44.290498 91.359997,50.005997 101.962,60.609999 102.714,77.279999 93.667,88.772999 L93.683998,88.779999 C93.683998,88.779999 103.68,92.622997 104.147,93.091999 104.617,93.559998 127.245,116.387 127.714,116.86 128.18299,117.328 128.49,121.77299 125.15499,125.128 121.83599,128.472 117.434,128.164 116.96,127.696 116.493,127.223 93.521999,104.74 93.052998,104.269 92.580997,103.801 88.740997,93.804996 88.740997,93.804996 L88.718998,93.714996 C77.230999,102.754 60.550999,101.996 49.958998,91.398998 38.526998,79.966 38.526998,61.443998 49.958998,50.009997 55.675999,44.292498 63.168247,41.433748 70.660248,41.433247 z M66.150999,5.4239998 L98.243999,5.4239998 113.824,35.409998 113.444,36.140998 104.914,52.556998 C103.146,49.216998 100.87,46.084998 98.074997,43.288998 91.257999,36.472998 82.347,32.510998 72.793999,31.996997 L83.216999,31.996997 94.296997,12.249998 69.090998,12.249998 57.741999,31.996997 68.530998,31.996997 C61.991999,32.348998 55.758998,34.321998 50.286999,37.714998 L49.093999,35.631998 48.966998,35.409998 z M55.113999,0.20299911 L61.935999,0.20299911 41.620998,35.396998 45.152999,41.519999 C44.501998,42.090998 43.859998,42.676998 43.241998,43.294998 42.402998,44.134998 41.616998,45.007998 40.870999,45.903997 L34.819998,35.409998 z M102.778,0 L109.571,0 127.971,35.409998 109.571,70.817999 109.412,70.817999 C109.422,67.382998 108.967,63.956999 108.074,60.626999 L121.177,35.409998 z";
        }

        /// <summary>
        /// Static because it is called in the base constructor's argument list, before the instance
        /// exists. It registers eight options whose names are the keys the properties use: two
        /// string-typed resource keys, four XPath strings defaulting to empty, and two flags
        /// defaulting to false.
        /// </summary>
        private static IOptionGroup CreateOptions()
        {
            // The group id is "XmlComparison"; the title and description come from localized
            // resources.
            var result = new OptionGroup("XmlComparison", Strings.XmlComparisonAssertion_CreateOptions_Xml_Comparison, Strings.XmlComparisonAssertion_CreateOptions_Compare_two_Xml_strings);

            // The last argument, typeof(string).FullName, is the same type name ValidateParameters
            // requires of the resource chosen as expected.
            result.Add(new TestResourceOption("ExpectedXmlResourceKey", Strings.XmlComparisonAssertion_CreateOptions_Expected_Xml_Resource_Key, Strings.XmlComparisonAssertion_CreateOptions_A_string_resource_that_contains_the_expected_Xml_, typeof(string).FullName));
            result.Add(new TestResourceOption("ActualXmlResourceKey", Strings.XmlComparisonAssertion_CreateOptions_Actual_Xml_Resource_Key, Strings.XmlComparisonAssertion_CreateOptions_A_string_resource_that_contains_the_Xml_to_be_compared_against_the_expected_Xml, typeof(string).FullName));
            result.Add(new StringOption("XPathIncludeExpected", Strings.XmlComparisonAssertion_CreateOptions_Expected_XPath_Comparison, Strings.XmlComparisonAssertion_CreateOptions_Specify_which_part_of_the_expected_XML_to_use_for_the_comparison_, string.Empty));
            result.Add(new StringOption("XPathIncludeActual", Strings.XmlComparisonAssertion_CreateOptions_Actual_XPath_Comparison, Strings.XmlComparisonAssertion_CreateOptions_Specify_which_part_of_the_actual_XML_to_use_for_the_comparison_, string.Empty));
            result.Add(new StringOption("XPathExcludeExpected", Strings.XmlComparisonAssertion_CreateOptions_Expected_XPath_Exclusion, Strings.XmlComparisonAssertion_CreateOptions_Spcify_which_part_of_the_Expected_XML_should_be_ignored_during_comparison_, string.Empty));
            result.Add(new StringOption("XPathExcludeActual", Strings.XmlComparisonAssertion_CreateOptions_Actual_XPath_Exclusion, Strings.XmlComparisonAssertion_CreateOptions_Spcify_which_part_of_the_Actual_XML_should_be_ignored_during_comparison_, string.Empty));
            // Default false, so whitespace differences take part in the comparison unless this
            // flag is turned on.
            result.Add(new BoolOption("IgnoreWhitespace", Strings.XmlComparisonAssertion_CreateOptions_Ignore_WhiteSpace, Strings.XmlComparisonAssertion_CreateOptions_Ignores_the_spacing_in_the_XML_, false));
            // Default false, so attribute order is not compared unless this flag is turned on.
            result.Add(new BoolOption("CompareAttributeOrder", Strings.XmlComparisonAssertion_CreateOptions_Compare_Attribute_Order, Strings.XmlComparisonAssertion_CreateOptions_Includes_order_of_attributes_in_the_comparison_, false));

            // Returned to the base constructor, after which the properties read and write the
            // values of these options.
            return result;
        }
    }
}
