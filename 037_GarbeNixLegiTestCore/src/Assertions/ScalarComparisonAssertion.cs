/*
 * Builds a test assertion that compares one scalar test resource against either a second resource
 * or a static text value, and generates CodeDom statements that perform the check. All
 * configuration lives in an option group built by CreateOptions and passed to the base
 * constructor. Every public property reads and writes that group by string key, so the keys in
 * CreateOptions and in the accessors must agree. ValidateParameters checks the options against the
 * owning test's available resources before generation. CreateStatements then emits code that
 * unpacks the actual value, builds the expected value and hands both to the target's assert
 * emitter, with GetTypedData supplying the CLR type both paths use.
 */
#region Imports

using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using System;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using System.Collections.Generic;
using System.CodeDom;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.ComponentModel.Composition;
using GarbeNix.LegiTest.Core.Categories;


#endregion Imports

namespace GarbeNix.LegiTest.Core.Assertions
{
    /// <summary>
    /// This assertion allows the comparison of scalar values resource values.
    /// </summary>
    public class ScalarComparisonAssertion : TestAssertion
    {
        #region Public Methods / Constructors

        /// <summary>
        /// Default constructor.
        /// </summary>
        public ScalarComparisonAssertion() : base(UniqueAssertionTypeId, CreateOptions()) 
        {
            // DefaultName is a static localized string, so each new instance starts with the same
            // display name until Name is changed.
            Name = DefaultName;
            TestCategory = MiscellaneousTestCategory.Instance;

            IconGeometry = "M9.0769997,3.517 C8.8339996,3.517 8.6059999,3.6110001 8.4320002,3.784 8.0769997,4.139 8.0760002,4.718 8.4309998,5.073 8.6049995,5.2470003 8.8339996,5.3420001 9.0769997,5.3420001 9.3219995,5.3420001 9.5530005,5.2459999 9.7229996,5.0749999 9.8950005,4.9029999 9.9899998,4.6739998 9.9899998,4.4289999 9.9899998,4.1859999 9.8950005,3.9560001 9.7200003,3.7820001 9.5509996,3.612 9.3240004,3.5160001 9.0769997,3.517 z M9.0706253,1.721625 C9.7639999,1.7215001 10.4575,1.9860001 10.987,2.5150001 11.819,3.3480001 11.986,4.579 11.511,5.5840002 11.569,5.6170001 11.589,5.6370001 11.615,5.6640001 11.629,5.6770001 13.426,7.4749999 13.811,7.8610001 14.117,8.1680003 14.029,8.7220002 13.702,9.0539999 L13.698,9.0559998 C13.369,9.3839999 12.817,9.474 12.583,9.238 12.136,8.7919999 10.374,7.0260001 10.312,6.9670001 10.286,6.941 10.266,6.9239998 10.237,6.8680001 9.2299995,7.3480001 7.9889998,7.1830001 7.1550002,6.3480001 6.0960002,5.2880002 6.0970001,3.573 7.1550002,2.5160001 7.684,1.9865001 8.3772507,1.7217501 9.0706253,1.721625 z M10.047,0 L10.047,0.39799996 C9.7309999,0.32100005 9.4060001,0.27000005 9.0710001,0.27000002 7.96,0.27000005 6.915,0.70300005 6.1300001,1.4890001 5.961,1.658 5.816,1.844 5.6799998,2.0350001 L1.802,2.069 1.802,3.738 4.9640002,3.879 C4.9400001,4.0619998 4.9099998,4.2430001 4.9099998,4.4299999 4.9099998,4.8969999 5.0029998,5.3460002 5.1490002,5.7750001 L0,5.4920001 0,0.22500004 z";
        }

        /// <summary>
        /// Gets the type of comparison to perform for this assertion given
        /// a run time type.
        /// </summary>
        /// <param name="runtimeType">
        /// A <see cref="Type"/> to return a <see cref="ScalarComparisonType"/> for.
        /// </param>
        /// <returns>
        /// One of the <see cref="ScalarComparisonType"/> values indicating the type
        /// of comparison that should be performed.
        /// </returns>
        public static ScalarComparisonType GetComparisonType(Type runtimeType)
        {
            // The lookup is by exact runtime type, and any type missing from the table falls back
            // to Text. For example, typeof(Single) and typeof(Double) both give FloatingPoint,
            // while typeof(UInt32), typeof(char) or a nullable int give Text because they are not
            // listed.
            ScalarComparisonType type;
            return ComparisonTypes.TryGetValue(runtimeType, out type) ? type : ScalarComparisonType.Text;
        }

        /// <summary>
        /// Gets the names of all properties on this assertion that
        /// should be included in the parameterization user interface.
        /// </summary>
        /// <remarks>
        /// The property name does not need to match the corresponding
        /// option name (see also <see cref="ITestAssertion.CreationParameters"/>).
        /// </remarks>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // Only Tolerance and ComparisonValue are offered for parameterization. These are
                // the two properties that CreateStatements and GetExpected pass through
                // GetParameterExpression, and ValidateParameters reads ComparisonValue back
                // through the parameter provider under this assertion's UniqueId.
                yield return PropertyHelper.GetPropertyName(() => Tolerance);
                yield return PropertyHelper.GetPropertyName(() => ComparisonValue);
            }
        }

        /// <summary>
        /// Validates the specified parameters vs. this <see cref="ITestAssertion"/>
        /// implementation's operating logic and returns an
        /// <see cref="IValidationResult"/> containing the outcome. 
        /// </summary>
        /// <param name="parameterProvider">
        /// An <see cref="IParameterProvider"/> implementation.
        /// </param>
        /// <returns>
        /// An <see cref="IValidationResult"/> that includes the outcome of the
        /// validation operation.
        /// </returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Necessary - TypeDescriptor throws Exception()")]
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // Every check inside the callback appends to errors and none returns early, so one
            // call can report several problems at once, for instance a missing ResourceKey
            // together with an unconvertible static value.
            return ValidationResultFactory.Create(errors =>
                                                      {
                                                          // When the assertion is not attached to a test, the
                                                          // callback adds no errors at all, because every
                                                          // check below depends on the owning test's
                                                          // resources.
                                                          if (OwningTest != null)
                                                          {
                                                              // The available resources are materialized once with
                                                              // ToList because both the ResourceKey check and the
                                                              // ComparableResourceKey check below enumerate them.
                                                              var resources = GetAvailableTestResources().ToList();
                                                              // An empty key and a key that no earlier action
                                                              // created produce different messages. The else-if
                                                              // keeps the resource search from running on an empty
                                                              // key.
                                                              if (string.IsNullOrEmpty(ResourceKey))
                                                              {
                                                                  errors.Add(Strings.ScalarComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_compare);
                                                              }
                                                              else if (!resources.Any(x => x.ResourceKey == ResourceKey))
                                                              {
                                                                  errors.Add(Strings.ScalarComparisonAssertion_ValidateParameters_Resource_for_the_value_to_compare_not_created_by_any_previous_test_actions);
                                                              }

                                                              // Only one source for the expected value is
                                                              // validated: the static text when
                                                              // ComparableValueSource is StaticValue, otherwise
                                                              // the comparable resource key. This matches the
                                                              // branch CreateStatements takes.
                                                              if (ComparableValueSource == ComparableValueSource.StaticValue)
                                                              {
                                                                  // The value is read through the parameter provider
                                                                  // for this UniqueId rather than from the
                                                                  // ComparisonValue property, so a parameterized value
                                                                  // is what gets validated. A null result becomes an
                                                                  // empty string, so the conversion and the Length
                                                                  // check below never see null.
                                                                  var value = parameterProvider.GetTypedParameter(UniqueId, () => ComparisonValue) ?? String.Empty;
                                                                  // GetTypedData gives the widened CLR type, so an
                                                                  // Integer comparison validates the text as Int64 and
                                                                  // a FloatingPoint comparison validates it as Double.
                                                                  var type = GetTypedData(ComparisonType);
                                                                  try
                                                                  {
                                                                      // The converted result is discarded; the call only
                                                                      // proves the text can be converted. For Boolean,
                                                                      // Decimal, Double and Int64 this is the same
                                                                      // TypeDescriptor conversion that GetExpected emits,
                                                                      // so text such as "12.5" for an Integer comparison
                                                                      // fails here instead of when the generated test
                                                                      // runs.
                                                                      TypeDescriptor.GetConverter(type).ConvertFromString(value);
                                                                      // Empty text is rejected for DateTime and Guid even
                                                                      // when the converter call above returned normally.
                                                                      // GetExpected emits DateTime.Parse and new
                                                                      // Guid(string) for those two types, and both reject
                                                                      // empty text.
                                                                      if (value.Length == 0 && (type == typeof(DateTime) || type == typeof(Guid)))
                                                                      {
                                                                          errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, value, type));
                                                                      }
                                                                  }
                                                                  catch (InvalidCastException)
                                                                  {
                                                                      // The three specific conversion failures caught here
                                                                      // all produce the same message, naming the text and
                                                                      // the target type.
                                                                      errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, value, type));
                                                                  }
                                                                  catch (OverflowException)
                                                                  {
                                                                      errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, value, type));
                                                                  }
                                                                  catch (NotSupportedException)
                                                                  {
                                                                      errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_type___1__, value, type));
                                                                  }
                                                                  catch (Exception e) // Something REALLY wrong is happening! - TypeDescriptor throws Exception
                                                                  {
                                                                      // Because this handler comes last, it receives only
                                                                      // exception types not matched above, for example a
                                                                      // FormatException. Its message passes e.Message as a
                                                                      // third format argument.
                                                                      errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_ValidateParameters_Could_not_interpret_source_value___0___as_type___1_____2_, value, type, e.Message));
                                                                  }
                                                              }
                                                              else
                                                              {
                                                                  // In resource mode the comparable key gets the same
                                                                  // two checks as ResourceKey, against the same
                                                                  // resource list.
                                                                  if (string.IsNullOrEmpty(ComparableResourceKey))
                                                                  {
                                                                      errors.Add(Strings.ScalarComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_compare_against);
                                                                  }
                                                                  else if (!resources.Any(x => x.ResourceKey == ComparableResourceKey))
                                                                  {
                                                                      errors.Add(Strings.ScalarComparisonAssertion_ValidateParameters_Resource_for_the_value_to_compare_against_not_created_by_any_previous_test_actions);
                                                                  }
                                                              }

                                                              // Tolerance comparisons are accepted only for
                                                              // numeric comparison types. For example,
                                                              // WithinPercentageTolerance with ComparisonType Text
                                                              // adds an error, while with Decimal the switch
                                                              // simply breaks. Equal and NotEqual pass this check
                                                              // with every comparison type.
                                                              if (EqualityType == ScalarEqualityType.WithinFixedTolerance || EqualityType == ScalarEqualityType.WithinPercentageTolerance)
                                                              {
                                                                  switch (ComparisonType)
                                                                  {
                                                                      case ScalarComparisonType.Boolean:
                                                                      case ScalarComparisonType.DateTime:
                                                                      case ScalarComparisonType.Guid:
                                                                      case ScalarComparisonType.Text:
                                                                          errors.Add(String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_ValidateParameters_Cannot_use_an_equality_type_of___0___with_a_comparison_type_of___1__, EqualityType, ComparisonType));
                                                                          break;
                                                                      case ScalarComparisonType.Decimal:
                                                                      case ScalarComparisonType.FloatingPoint:
                                                                      case ScalarComparisonType.Integer:
                                                                          break;
                                                                  }
                                                              }
                                                          }
                                                      }
                );
        }

        #endregion Public Methods / Constructors

        #region Public Properties
        /// <summary>
        /// Gets/sets the <see cref="IGenerationContext"/> resource key to use for the actual value
        /// to compare.
        /// </summary>
        public string ResourceKey
        {
            // There is no backing field: the value lives in CreationParameters under the key
            // "ResourceKey", the same key CreateOptions registers, so renaming either side breaks
            // the link.
            get { return CreationParameters.ComposedOptions<string>()["ResourceKey"]; }
            set { CreationParameters.ComposedOptions<string>()["ResourceKey"] = value; }
        }

        /// <summary>
        /// Gets/sets the <see cref="IGenerationContext"/> resource key to use for the expected value
        /// to compare if <see cref="ScalarComparisonAssertion.ComparableValueSource"/> is set to resource. If <see cref="ScalarComparisonAssertion.ComparableValueSource"/> is
        /// set to value then this value is ignored.
        /// </summary>
        public string ComparableResourceKey
        {
            // The value is still stored and returned when the source is StaticValue. It is
            // ValidateParameters, CreateStatements and InspectedResourceKeys that skip it in that
            // mode.
            get { return CreationParameters.ComposedOptions<string>()["ComparableResourceKey"]; }
            set { CreationParameters.ComposedOptions<string>()["ComparableResourceKey"] = value; }
        }

        /// <summary>
        /// Gets/sets the static comparison value to use to compare the value specified by 
        /// <see cref="ScalarComparisonAssertion.ResourceKey"/> property to if the <see cref="ComparableValueSource"/> is set to Static.
        /// </summary>
        public string ComparisonValue
        {
            // The value is kept as raw text, which defaults to empty in CreateOptions. Conversion
            // to the comparison type happens only in the code GetExpected generates.
            get { return CreationParameters.StringOptions["ComparisonValue"]; }
            set { CreationParameters.StringOptions["ComparisonValue"] = value; }
        }

        /// <summary>
        /// Gets/sets a value indicating the type of equality that should be satisfied between the
        /// two compared parameters.
        /// </summary>
        public ScalarEqualityType EqualityType
        {
            // This defaults to Equal. ValidateParameters accepts the two tolerance values only
            // with Decimal, FloatingPoint and Integer comparisons.
            get { return CreationParameters.EnumOptions<ScalarEqualityType>()["EqualityType"]; }
            set { CreationParameters.EnumOptions<ScalarEqualityType>()["EqualityType"] = value; }
        }

        /// <summary>
        /// Gets/sets a double value representing the tolerance for floating point comparisons.
        /// </summary>
        public double Tolerance
        {
            // This defaults to 0. The value reaches the generated comparer call through
            // GetParameterExpression and is also formatted directly into the failure message as it
            // stands at generation time.
            get { return CreationParameters.DoubleOptions["Tolerance"]; }
            set { CreationParameters.DoubleOptions["Tolerance"] = value; }
        }

        /// <summary>
        /// Gets/sets a value indicating the type of comparison that should be
        /// made.
        /// </summary>
        public ScalarComparisonType ComparisonType
        {
            // This defaults to Text. GetTypedData turns it into the CLR type used for the casts,
            // the expected declaration and the emitted assert value.
            get { return CreationParameters.EnumOptions<ScalarComparisonType>()["ComparisonType"]; }
            set { CreationParameters.EnumOptions<ScalarComparisonType>()["ComparisonType"] = value; }
        }

        /// <summary>
        /// Gets/sets a value indicating if the comparable value should be retrieved from 
        /// a resource or from a static value.
        /// </summary>
        public ComparableValueSource ComparableValueSource
        {
            // This defaults to StaticValue. Any other value makes CreateStatements read the
            // expected value from ComparableResourceKey.
            get { return CreationParameters.EnumOptions<ComparableValueSource>()["ComparableValueSource"]; }
            set { CreationParameters.EnumOptions<ComparableValueSource>()["ComparableValueSource"] = value; }
        }

        /// <inheritdoc />
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // un-pack the actual value
            yield return context.TestResources.GetAsType(ResourceKey, typeof(Object), "actualRaw");

            // cast the actual value to the scalar type
            var castActual = new CodeMethodInvokeExpression(
                             new CodeTypeReferenceExpression(typeof(Convert)),
                             "ChangeType",
                             new CodeVariableReferenceExpression("actualRaw"),
                             new CodeTypeOfExpression(GetTypedData(ComparisonType)));

            // Convert.ChangeType returns object, so the generated code casts its result. For an
            // Integer comparison this declares long actual = (long)Convert.ChangeType(actualRaw,
            // typeof(long)), even when the resource holds an Int32. The name actual must match the
            // reference built further down.
            yield return new CodeVariableDeclarationStatement(GetTypedData(ComparisonType), "actual", new CodeCastExpression(GetTypedData(ComparisonType), castActual));

            // A null ComparisonValue becomes an empty string, so GetExpected always receives text.
            var comparisonValue = ComparisonValue ?? String.Empty;
            var typeReferenceExpression = GetTypedData(ComparisonType);
            
            // un-pack a value to compare to if we are using a resource
            if (ComparableValueSource != ComparableValueSource.StaticValue)
            {
                // Any source other than StaticValue is handled as a resource here. The expected
                // value is unpacked into expectedRaw and converted exactly like the actual value.
                yield return context.TestResources.GetAsType(ComparableResourceKey, typeof(Object), "expectedRaw");

				// cast the expected value to the scalar type
				var castedExpected = new CodeMethodInvokeExpression(
	                                 new CodeTypeReferenceExpression(typeof(Convert)),
	                                 "ChangeType",
	                                 new CodeVariableReferenceExpression("expectedRaw"),
	                                 new CodeTypeOfExpression(GetTypedData(ComparisonType)));

				// expected is declared with the same type as actual, so the assert emitter always
				// receives two operands of one type.
				yield return new CodeVariableDeclarationStatement(GetTypedData(ComparisonType), "expected", new CodeCastExpression(GetTypedData(ComparisonType), castedExpected));
            }
            else
            {
	            // GetExpected yields one or two statements, and they are forwarded in order. When
	            // there are two, the second uses the typeDescriptor variable the first one
	            // declares.
	            foreach (var expectedStatement in GetExpected(comparisonValue, typeReferenceExpression))
	            {
	                yield return expectedStatement;
	            }
            }

            // These references depend on the generated declarations being named actual and
            // expected. Renaming either declaration without changing it here would produce code
            // that refers to an undeclared variable.
            var actualValueReference = new CodeVariableReferenceExpression("actual");
            var expectedValueReference = new CodeVariableReferenceExpression("expected");

            // errorValue describes the expected side in failure messages: the comparable resource
            // key wrapped in text for a resource, otherwise the raw ComparisonValue, which
            // String.Format renders as empty if it is null.
            var errorValue = ComparableValueSource != ComparableValueSource.StaticValue
                                 ? String.Format(CultureInfo.CurrentCulture, "test resource value '{0}'", ComparableResourceKey)
                                 : ComparisonValue;

            // Each case forwards the emitter's statements in order. The switch has no default, so
            // an EqualityType outside these four values emits the value declarations but no
            // assertion.
            switch (EqualityType)
            {
                case ScalarEqualityType.Equal:
                    // Expected is passed before actual. In the message, ResourceKey fills {0} and
                    // errorValue fills {1}.
                    foreach (var statement in container.GenerationTarget.AssertEmitter.Equal(UniqueId, Name, Strings.ScalarComparisonAssertion_CreateStatements_Equality,
                                                                                             expectedValueReference, actualValueReference,
                                                                                             String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_equal_to__1_, ResourceKey, errorValue)))
                    {
                        yield return statement;
                    }
                    break;
                case ScalarEqualityType.NotEqual:
                    // NotEqual mirrors Equal, with the same argument order and message slots.
                    foreach (var statement in container.GenerationTarget.AssertEmitter.NotEqual(UniqueId, Name, Strings.ScalarComparisonAssertion_CreateStatements_Inequality,
                                                                                                expectedValueReference, actualValueReference,
                                                                                                String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_not_equal_to__1_, ResourceKey, errorValue)))
                    {
                        yield return statement;
                    }
                    break;
                case ScalarEqualityType.WithinFixedTolerance:
                    // The generated code evaluates
                    // ValueComparerFactory.IsWithinFixedTolerance(actual, expected, tolerance),
                    // and True asserts that it holds. Expected and actual are also handed over for
                    // reporting, and the message formats the Tolerance value as {2}.
                    var expressionFixed = new CodeMethodInvokeExpression(
                                            new CodeTypeReferenceExpression(typeof(GarbeNix.LegiTest.DataComparison.Comparison.ValueComparerFactory)),
                                            "IsWithinFixedTolerance",
                                            new[]
                                                {
                                                    actualValueReference,
                                                    expectedValueReference,
                                                    GetParameterExpression(() => Tolerance)
                                                });
                    foreach (var statement in container.GenerationTarget.AssertEmitter.True(UniqueId, Name, Strings.ScalarComparisonAssertion_CreateStatements_Within_Fixed_Tolerance,
                                                                                            expressionFixed, expectedValueReference, actualValueReference,
                                                                                            String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_within_fixed_tolerance___2___of__1_, ResourceKey, errorValue, Tolerance)))
                    {
                        yield return statement;
                    }
                    break;
                case ScalarEqualityType.WithinPercentageTolerance:
                    // The percentage case mirrors the fixed one but calls
                    // IsWithinPercentageTolerance. Both cases take the tolerance argument through
                    // GetParameterExpression, while the message shows the Tolerance value at
                    // generation time.
                    var expressionPercent = new CodeMethodInvokeExpression(
                                            new CodeTypeReferenceExpression(typeof(GarbeNix.LegiTest.DataComparison.Comparison.ValueComparerFactory)),
                                            "IsWithinPercentageTolerance",
                                            new[]
                                                {
                                                    actualValueReference,
                                                    expectedValueReference,
                                                    GetParameterExpression(() => Tolerance)
                                                });
                    foreach (var statement in container.GenerationTarget.AssertEmitter.True(UniqueId, Name, Strings.ScalarComparisonAssertion_CreateStatements_Within_Percentage_Tolerance,
                                                                                            expressionPercent, expectedValueReference, actualValueReference,
                                                                                            String.Format(CultureInfo.CurrentCulture, Strings.ScalarComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_within_percentage_tolerance___2___of__1_, ResourceKey, errorValue, Tolerance)))
                    {
                        yield return statement;
                    }
                    break;
            }
        }

        private IEnumerable<CodeStatement> GetExpected(string comparisonValue, Type type)
        {
            // Every branch below builds expected from this single parameter expression, made from
            // the ComparisonValue selector and the already null-coalesced text.
            var parameterExpression = GetParameterExpression(() => ComparisonValue, comparisonValue);
            // DateTime text is parsed with DateTime.Parse in the generated code, and yield break
            // stops the method so no converter statements follow.
            if (type == typeof(DateTime))
            {
                yield return new CodeVariableDeclarationStatement(type, "expected", new CodeMethodInvokeExpression(
                                                             new CodeTypeReferenceExpression(typeof(DateTime)), "Parse", parameterExpression));
                yield break;
            }
            else if (type == typeof(Guid))
            {
                // Guid text is passed to the Guid(string) constructor in the generated code.
                yield return new CodeVariableDeclarationStatement(type, "expected", new CodeObjectCreateExpression(
                                                             typeof(Guid), parameterExpression));
                yield break;
            }
            else if (type == typeof(string))
            {
                // Text needs no conversion, so expected is declared directly from the parameter
                // expression.
                yield return new CodeVariableDeclarationStatement(type, "expected", parameterExpression);
                yield break;
            }

            // Boolean, Decimal, Double and Int64 reach this point. The generated code first
            // declares typeDescriptor holding TypeDescriptor.GetConverter(typeof(T)), for example
            // typeof(long) for an Integer comparison.
            var statement = new CodeVariableDeclarationStatement(typeof(TypeConverter),
                             "typeDescriptor", new CodeMethodInvokeExpression(
                                new CodeTypeReferenceExpression(typeof(TypeDescriptor)),
                                "GetConverter",
                                new CodeTypeOfExpression(type)
                                ));
            yield return statement;

            // ConvertFromString returns object, so the declaration below casts it to the target
            // type. This is the same converter call ValidateParameters uses to check the text.
            var expression = new CodeMethodInvokeExpression(new CodeVariableReferenceExpression("typeDescriptor"), "ConvertFromString", parameterExpression);
            
            yield return new CodeVariableDeclarationStatement(type, "expected", new CodeCastExpression(type, expression));

        }

        /// <inheritdoc />
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // The method yields an empty sequence, so nothing in this assertion is reported as a
            // used asset.
            yield break;
        }

        /// <inheritdoc />
        public override IEnumerable<string> InspectedResourceKeys
        {
            get
            {
                // ResourceKey is yielded unconditionally, even when null or empty. The comparable
                // key is added only for the Resource source, so a StaticValue assertion reports
                // exactly one key.
                yield return ResourceKey;
                if (ComparableValueSource == ComparableValueSource.Resource)
                {
                    yield return ComparableResourceKey;
                }
            }
        }
        /// <inheritdoc />
        public override IEnumerable<ITestAssertValue> EmittedAssertValues 
        { 
            get 
            {
                // A single assert value is reported, typed with the CLR type for ComparisonType.
                // An Integer comparison therefore reports Int64 whatever the resource's own
                // integer type.
                yield return new TestAssertValue(Strings.ScalarComparisonAssertion_EmittedAssertValues_Scalar_value, GetTypedData(ComparisonType), this);
            } 
        }
        #endregion Public Properties

        #region Global Constants / Static Fields
        /// <summary>
        /// A <see cref="Guid"/> containing the unique identifier for this <see cref="ITestAssertion"/>.
        /// </summary>
        public static readonly Guid UniqueAssertionTypeId = new Guid("231ABFDF-C27B-4A39-A34C-95E8B670176E");
        
        /// <summary>
        /// This value is shared by all instances and is copied into Name by the constructor.
        /// </summary>
        internal static string DefaultName = Strings.ScalarComparisonAssertion_DefaultName_Scalar_Comparison;
        /// <summary>
        /// The table is keyed by exact Type for GetComparisonType. Byte and the signed integer
        /// types collapse into Integer, and both floating types collapse into FloatingPoint;
        /// GetTypedData later widens those to Int64 and Double.
        /// </summary>
        private static readonly Dictionary<Type, ScalarComparisonType> ComparisonTypes = new Dictionary<Type, ScalarComparisonType>
                                                        {
                                                            { typeof(bool), ScalarComparisonType.Boolean },
                                                            { typeof(DateTime), ScalarComparisonType.DateTime },
                                                            { typeof(decimal), ScalarComparisonType.Decimal },
                                                            { typeof(Single), ScalarComparisonType.FloatingPoint },
                                                            { typeof(Double), ScalarComparisonType.FloatingPoint },
                                                            { typeof(Guid), ScalarComparisonType.Guid },
                                                            { typeof(byte), ScalarComparisonType.Integer },
                                                            { typeof(Int16), ScalarComparisonType.Integer },
                                                            { typeof(Int32), ScalarComparisonType.Integer },
                                                            { typeof(Int64), ScalarComparisonType.Integer },
                                                            { typeof(string), ScalarComparisonType.Text }
                                                        };

        #endregion Global Constants / Static Fields

        #region Private Methods / Methods

        /// <summary>
        /// The method is static because it runs in the base constructor call, before the instance
        /// is constructed. Each option key added here must equal the string key the matching
        /// property uses with CreationParameters.
        /// </summary>
        private static IOptionGroup CreateOptions()
        {
            // The type-name list holds the types keyed in ComparisonTypes plus System.Object, and
            // both resource options receive this same list.
            var testTypes = new[]
                                {
                                    typeof(object).FullName,
                                    typeof(bool).FullName,
                                    typeof(DateTime).FullName,
                                    typeof(decimal).FullName,
                                    typeof(Single).FullName,
                                    typeof(Double).FullName,
                                    typeof(Guid).FullName,
                                    typeof(byte).FullName,
                                    typeof(Int16).FullName,
                                    typeof(Int32).FullName,
                                    typeof(Int64).FullName,
                                    typeof(string).FullName
                                };
            var options = new OptionGroup("ScalarComparison", Strings.ScalarComparisonAssertion_CreateOptions_Scalar_comparison,
                                     Strings.ScalarComparisonAssertion_CreateOptions_Compare_scalar_values);
                
            options.Add(new TestResourceOption("ResourceKey", Strings.ScalarComparisonAssertion_CreateOptions_Resource_key,
                                Strings.ScalarComparisonAssertion_CreateOptions_The_resource_key_to_compare,
                                testTypes));
            options.Add(new TestResourceOption("ComparableResourceKey", Strings.ScalarComparisonAssertion_CreateOptions_Comparable_resource_key,
                                Strings.ScalarComparisonAssertion_CreateOptions_The_resource_key_to_compare_against__if_using_a_resource_for_the_comparable_value_,
                                testTypes));
            // The static comparison text defaults to empty, which ValidateParameters rejects for
            // DateTime and Guid comparisons.
            options.Add(new StringOption("ComparisonValue", Strings.ScalarComparisonAssertion_CreateOptions_Comparison_value,
                                Strings.ScalarComparisonAssertion_CreateOptions_The_value_to_compare__if_using_a_static_value_for_the_comparable_value_,
                                String.Empty));
            options.Add(new EnumOption<ScalarComparisonType>("ComparisonType",
                                Strings.ScalarComparisonAssertion_CreateOptions_Comparison_type,
                                Strings.ScalarComparisonAssertion_CreateOptions_The_data_type_in_which_the_comparison_should_be_made_,
                                ScalarComparisonType.Text));
            // Tolerance defaults to 0, which matters only for the two tolerance equality types.
            options.Add(new DoubleOption("Tolerance", Strings.ScalarComparisonAssertion_CreateOptions_Tolerance,
                                Strings.ScalarComparisonAssertion_CreateOptions_The_tolerance_to_use_in_fixed_or_percentage_comparisons, default(double)));
            options.Add(new EnumOption<ScalarEqualityType>("EqualityType",
                                Strings.ScalarComparisonAssertion_CreateOptions_Equality_type,
                                Strings.ScalarComparisonAssertion_CreateOptions_The_type_of_equality_to_satisfy_the_comparison_,
                                ScalarEqualityType.Equal));
            // A static value is the default source, so a fresh assertion validates ComparisonValue
            // rather than ComparableResourceKey.
            options.Add(new EnumOption<ComparableValueSource>("ComparableValueSource",
                                Strings.ScalarComparisonAssertion_CreateOptions_Comparable_value_source,
                                Strings.ScalarComparisonAssertion_CreateOptions_Whether_to_use_a_static_value_or_resource_to_compare_against_,
                                ComparableValueSource.StaticValue));

            return options;
        }

		/// <summary>
		/// Each comparison type maps to the one CLR type used in validation and in generated code.
		/// Integer always becomes Int64 and FloatingPoint always becomes Double, so a byte resource
		/// is compared as a long. Values other than the seven handled members throw
		/// ArgumentOutOfRangeException.
		/// </summary>
		private static Type GetTypedData(ScalarComparisonType comparisonType)
        {
            switch (comparisonType)
            {
                case ScalarComparisonType.Boolean:
                    return typeof(Boolean);
                case ScalarComparisonType.DateTime:
                    return typeof(DateTime);
                case ScalarComparisonType.Decimal:
                    return typeof(Decimal);
                case ScalarComparisonType.FloatingPoint:
                    return typeof(Double);
                case ScalarComparisonType.Guid:
                    return typeof(Guid);
                case ScalarComparisonType.Integer:
                    return typeof(Int64);
                case ScalarComparisonType.Text:
                    return typeof(String);
                default:
                    throw new ArgumentOutOfRangeException("type");
            }
        }

        #endregion Private Methods / Methods
    }
}
