/*
 * Builds a test assertion that reads a test resource, converts it to a 64-bit integer, and
 * compares it with either a fixed number or a second resource. The constructor passes an option
 * group from CreateOptions to the base class. The typed properties then read and write those
 * options in CreationParameters by the same key strings. ValidateParameters checks that the chosen
 * resource keys were produced by earlier test actions. CreateStatements emits CodeDOM statements
 * that declare actualValue and expectedValue, then hands them to the generation target's assert
 * emitter according to ComparisonMode.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Globalization;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.DataComparison.Comparison;

namespace GarbeNix.LegiTest.Core.Assertions
{
	public class IntegerComparisonAssertion : TestAssertion
	{
        /// <summary>
        /// Localized default display name, which the constructor assigns to Name on every new
        /// instance.
        /// </summary>
        static internal String DefaultName = Strings.IntegerComparisonAssertion_DefaultName_Integer_Comparison;

		/// <summary>
		/// The base receives this type's fixed id and a freshly built option group, so each
		/// instance owns its own option values.
		/// </summary>
		public IntegerComparisonAssertion()
			: base(UniqueAssertionTypeId, CreateOptions())
		{
			Name = DefaultName;
			TestCategory = MiscellaneousTestCategory.Instance;
			IconGeometry = "M5.3180001,11.105 C5.4950002,11.533 5.7560002,11.926 6.0940002,12.264 6.2280002,12.398 6.3780001,12.51 6.528,12.622 L5.103,12.622 z M8.6160002,8.96 C8.4080002,8.96 8.2100003,9.0400002 8.0620003,9.1900001 7.7550001,9.4950001 7.7540002,9.9930001 8.0600002,10.299 8.2090001,10.451 8.4080002,10.532 8.6160002,10.532 8.8270001,10.532 9.0270002,10.45 9.1730003,10.301 9.322,10.153 9.4040003,9.955 9.4040003,9.7440002 9.4040003,9.5350001 9.322,9.3380001 9.171,9.1880001 9.0260003,9.0410001 8.8290002,8.9590001 8.6160002,8.96 z M8.6116252,7.412375 C9.2090001,7.41225 9.8065,7.6405001 10.262,8.0970001 10.979,8.8140001 11.122,9.8740001 10.714,10.741 10.763,10.768 10.781,10.785 10.803,10.809 10.815,10.82 12.364,12.368 12.694,12.701 12.958,12.964 12.882,13.442 12.6,13.726 L12.596,13.729 C12.314,14.011 11.838,14.089 11.636,13.886 11.252,13.502 9.7340002,11.983 9.6800003,11.931 9.658,11.909 9.6410003,11.893 9.6160002,11.845 8.7480001,12.259 7.6800001,12.117 6.9620001,11.398 6.0490001,10.486 6.0500002,9.0080001 6.9620001,8.098 7.4170003,7.641 8.0142503,7.4124999 8.6116252,7.412375 z M3.9650003,5.2390003 L3.6690001,7.3380001 5.8520001,7.3380001 6.148,5.2390003 z M2.9740002,0 L4.7050001,0 4.174,3.691 6.3640002,3.691 6.8870002,0 8.6080003,0 8.0780001,3.691 9.8070002,3.691 9.8070002,5.2390003 7.8690002,5.2390003 7.7170002,6.3130002 C7.1090002,6.4700003 6.5480002,6.7740002 6.0950001,7.2290001 5.6330001,7.6900001 5.3260002,8.2580001 5.1700001,8.8760002 L3.4530002,8.8760002 2.9390001,12.621 1.2090001,12.621 1.7320001,8.8760002 0,8.8760002 0,7.3380001 1.9390001,7.3380001 2.2430003,5.2390003 0.44300032,5.2390003 0.44300032,3.691 2.4600003,3.691 z";
		}

		/// <summary>
		/// Fixed identity of this assertion type, passed to the base constructor.
		/// </summary>
		public static readonly Guid UniqueAssertionTypeId = new Guid("C750085A-2332-4BFB-A5A4-84CB95CF2E28");

	    private static IOptionGroup CreateOptions()
	    {
	        // Resource types accepted for both key options, given as full type names. Non-integer
	        // types such as string, double and object are allowed because the generated code
	        // converts at run time with Convert.ChangeType. For example, the string "42" becomes
	        // 42, a double 2.5 rounds to even and becomes 2, and a non-numeric string throws when
	        // the generated test runs.
	        var supportedValueTypes = new[]
	        {
	            typeof (object).FullName,
	            typeof (decimal).FullName,
	            typeof (float).FullName,
	            typeof (double).FullName,
	            typeof (byte).FullName,
	            typeof (short).FullName,
	            typeof (int).FullName,
	            typeof (long).FullName,
	            typeof (string).FullName
	        };

	        var optionGroup = new OptionGroup("IntegerComparison", Strings.IntegerComparisonAssertion_CreateOptions_Integer_comparison,
                Strings.IntegerComparisonAssertion_CreateOptions_Compare_two_integers);

	        optionGroup.Add(new TestResourceOption("ResourceKey", Strings.IntegerComparisonAssertion_CreateOptions_Resource_key, Strings.IntegerComparisonAssertion_CreateOptions_The_resource_key_to_compare,
	            supportedValueTypes));

	        optionGroup.Add(new TestResourceOption("ComparableResourceKey", Strings.IntegerComparisonAssertion_CreateOptions_Comparable_resource_key, Strings.IntegerComparisonAssertion_CreateOptions_The_resource_key_to_compare_against__will_be_used_in_preference_to_comparison_value_,
                supportedValueTypes));

	        // Defaults: ComparisonValue 0, Tolerance 0, mode Equal, source StaticValue. An
	        // unedited assertion therefore checks that the resource equals 0.
	        optionGroup.Add(new Int64Option("ComparisonValue", Strings.IntegerComparisonAssertion_CreateOptions_Comparison_value, Strings.IntegerComparisonAssertion_CreateOptions_The_value_to_compare, 0));
	        optionGroup.Add(new DoubleOption("Tolerance", Strings.IntegerComparisonAssertion_CreateOptions_Tolerance, Strings.IntegerComparisonAssertion_CreateOptions_The_tolerance_to_use_in_fixed_or_percentage_comparisons, 0));
	        optionGroup.Add(new EnumOption<IntegerComparisonMode>("ComparisonMode", Strings.IntegerComparisonAssertion_CreateOptions_Comparison_mode, Strings.IntegerComparisonAssertion_CreateOptions_The_mode_in_which_comparison_should_be_made_, IntegerComparisonMode.Equal));
	        optionGroup.Add(new EnumOption<ComparableValueSource>("ComparableValueSource", Strings.IntegerComparisonAssertion_CreateOptions_Comparable_value_source,
	            Strings.IntegerComparisonAssertion_CreateOptions_Whether_to_use_a_static_value_or_resource_to_compare_against_,
	            ComparableValueSource.StaticValue));

	        return optionGroup;
	    }


        /// <summary>
        /// Only ResourceKey, ComparisonValue and Tolerance are offered for parameterization.
        /// ComparableResourceKey, ComparisonMode and ComparableValueSource are always taken as
        /// configured.
        /// </summary>
        public override IEnumerable<String> ParameterizablePropertyNames
		{
			get
			{
				yield return PropertyHelper.GetPropertyName(() => ResourceKey);
				yield return PropertyHelper.GetPropertyName(() => ComparisonValue);
				yield return PropertyHelper.GetPropertyName(() => Tolerance);
			}
		}

		/// <summary>
		/// Adds no errors while the assertion has no owning test. Otherwise it checks each key
		/// against the resources made available by earlier actions.
		/// </summary>
		protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
		{
			return ValidationResultFactory.Create(errors =>
			{
				if (OwningTest != null)
				{
					// Materialized once so that both key lookups reuse the same list.
					var available = GetAvailableTestResources().ToList();

					// An empty key and an unknown key yield different messages. At most one error
					// is added for the primary key.
					if (String.IsNullOrEmpty(ResourceKey))
						errors.Add(Strings.IntegerComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_compare);
					else if (!available.Any(x => x.ResourceKey == ResourceKey))
						errors.Add(Strings.IntegerComparisonAssertion_ValidateParameters_Resource_to_compare_not_created_by_any_previous_test_actions);

					// The comparable key is checked only in Resource mode, so a stale
					// ComparableResourceKey is ignored while StaticValue is selected.
					if (ComparableValueSource == ComparableValueSource.Resource)
					{
						if (String.IsNullOrEmpty(ComparableResourceKey))
						{
							errors.Add(Strings.IntegerComparisonAssertion_ValidateParameters_No_resource_key_specified_for_the_value_to_compare_against);
							// Leaves the lambda early, since there is no key to look up. The
							// primary key was already checked, so with both keys empty in Resource
							// mode exactly two errors are reported.
							return;
						}
						if (!available.Any(x => x.ResourceKey == ComparableResourceKey))
							errors.Add(Strings.IntegerComparisonAssertion_ValidateParameters_Resource_to_compare_against_not_created_by_any_previous_test_actions);
					}
				}
			});
		}

        /// <summary>
        /// Each property below is a view over CreationParameters. Its key string must match the
        /// name registered in CreateOptions, and its accessor must match the option type added
        /// there.
        /// </summary>
        public String ResourceKey
        {
            get { return CreationParameters.ComposedOptions<String>()["ResourceKey"]; }
            set { CreationParameters.ComposedOptions<String>()["ResourceKey"] = value; }
        }

        public String ComparableResourceKey
        {
            get { return CreationParameters.ComposedOptions<String>()["ComparableResourceKey"]; }
            set { CreationParameters.ComposedOptions<String>()["ComparableResourceKey"] = value; }
        }

	    public Int64 ComparisonValue
	    {
            get { return CreationParameters.Int64Options["ComparisonValue"]; }
            set { CreationParameters.Int64Options["ComparisonValue"] = value; }
	    }

	    public Double Tolerance
	    {
            get { return CreationParameters.DoubleOptions["Tolerance"]; }
            set { CreationParameters.DoubleOptions["Tolerance"] = value; }
	    }

	    public IntegerComparisonMode ComparisonMode
	    {
            get { return CreationParameters.EnumOptions<IntegerComparisonMode>()["ComparisonMode"]; }
            set { CreationParameters.EnumOptions<IntegerComparisonMode>()["ComparisonMode"] = value; }
	    }

	    public ComparableValueSource ComparableValueSource
	    {
            get { return CreationParameters.EnumOptions<ComparableValueSource>()["ComparableValueSource"]; }
            set { CreationParameters.EnumOptions<ComparableValueSource>()["ComparableValueSource"] = value; }
	    }

        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
		{
			// Fetches the resource as Object into actualValueRaw. This lets any of the supported
			// resource types reach the conversion below.
			yield return context.TestResources.GetAsType(ResourceKey, typeof(Object), "actualValueRaw");
			// Convert.ChangeType returns object, so the cast unboxes the converted value to Int64.
			// A value outside the Int64 range throws an OverflowException in the generated test.
			yield return new CodeVariableDeclarationStatement(typeof (Int64), "actualValue",
					new CodeCastExpression(typeof (Int64), new CodeMethodInvokeExpression(
						new CodeTypeReferenceExpression(typeof (Convert)), "ChangeType",
						new CodeVariableReferenceExpression("actualValueRaw"), new CodeTypeOfExpression(typeof (Int64)))));

		    // In StaticValue mode, ComparisonValue goes through GetParameterExpression and may
		    // therefore be parameterized. In Resource mode, the second resource is fetched and
		    // converted exactly as the actual value is, and ComparisonValue is not used.
		    if (ComparableValueSource == ComparableValueSource.StaticValue)
		    {
		        yield return new CodeVariableDeclarationStatement(typeof (Int64), "expectedValue",
		            GetParameterExpression(() => ComparisonValue));
		    }
		    else
		    {
		        yield return context.TestResources.GetAsType(ComparableResourceKey, typeof (Object), "expectedValueRaw");
		        yield return new CodeVariableDeclarationStatement(typeof (Int64), "expectedValue",
		            new CodeCastExpression(typeof (Int64), new CodeMethodInvokeExpression(
		                new CodeTypeReferenceExpression(typeof (Convert)), "ChangeType",
		                new CodeVariableReferenceExpression("expectedValueRaw"), new CodeTypeOfExpression(typeof (Int64)))));
		    }

		    // Text describing the expected side in failure messages. ComparisonValue 5 gives
		    // "'5'", and a comparable key "total" gives "test resource value 'total'".
		    var userDescription = ComparableValueSource == ComparableValueSource.StaticValue ? string.Format(CultureInfo.CurrentCulture, "'{0}'", ComparisonValue)
				: string.Format(CultureInfo.CurrentCulture, "test resource value '{0}'", ComparableResourceKey);

			// Both references name the variables declared above, so these names must stay in step
			// with those declarations.
			var expected = new CodeVariableReferenceExpression("expectedValue");
			var actual = new CodeVariableReferenceExpression("actualValue");

			// A ComparisonMode value matching none of these cases emits only the declarations and
			// no assertion.
			switch (ComparisonMode)
			{
				// Equal and NotEqual pass expected before actual.
				case IntegerComparisonMode.Equal:
					var message = String.Format(CultureInfo.CurrentCulture, Strings.IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_equal_to__1_, ResourceKey, userDescription);
					foreach (var statement in container.GenerationTarget.AssertEmitter.Equal(UniqueId, Name, Strings.IntegerComparisonAssertion_CreateStatements_Equality, expected, actual, message))
					{
						yield return statement;
					}
					break;
				case IntegerComparisonMode.NotEqual:
					message = String.Format(CultureInfo.CurrentCulture, Strings.IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_not_to_be_equal_to__1_, ResourceKey, userDescription);
					foreach (var statement in container.GenerationTarget.AssertEmitter.NotEqual(UniqueId, Name, Strings.IntegerComparisonAssertion_CreateStatements_Inequality, expected, actual, message))
					{
						yield return statement;
					}
					break;
				// Ordering checks pass actual first, so the check reads "actual < expected".
				// Actual 3 against expected 5 passes here and fails under GreaterThan.
				case IntegerComparisonMode.LessThan:
					message = String.Format(CultureInfo.CurrentCulture, Strings.IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_less_than__1_, ResourceKey, userDescription);
					foreach (var statement in container.GenerationTarget.AssertEmitter.LessThan(UniqueId, Name, Strings.IntegerComparisonAssertion_CreateStatements_Less_Than, actual, expected, message))
					{
						yield return statement;
					}
					break;
				case IntegerComparisonMode.GreaterThan:
					message = String.Format(CultureInfo.CurrentCulture, Strings.IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_to_be_greater_than__1_, ResourceKey, userDescription);
					foreach (var statement in container.GenerationTarget.AssertEmitter.GreaterThan(UniqueId, Name, Strings.IntegerComparisonAssertion_CreateStatements_Greater_Than, actual, expected, message))
					{
						yield return statement;
					}
					break;
                // The message embeds Tolerance as configured now. The generated condition instead
                // reads it through GetParameterExpression.
                case IntegerComparisonMode.WithinFixedTolerance:
			        message = String.Format(CultureInfo.CurrentCulture, Strings.IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_within_fixed_tolerance___2___of__1_,
			            ResourceKey, userDescription, Tolerance);
			        // Emits a call to ValueComparerFactory.IsWithinFixedTolerance(expected,
			        // actual, tolerance) into the generated code. The True emitter asserts on that
			        // call's result and also receives actual and expected.
			        var condition = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof (ValueComparerFactory)), "IsWithinFixedTolerance", expected, actual,
			            GetParameterExpression(() => Tolerance));
			        foreach (var statement in container.GenerationTarget.AssertEmitter.True(UniqueId, Name, Strings.IntegerComparisonAssertion_CreateStatements_Within_Fixed_Tolerance, condition, actual, expected, message))
			        {
			            yield return statement;
			        }
			        break;
                // Same shape as the fixed-tolerance case, but it calls IsWithinPercentageTolerance
                // with the same argument order.
                case IntegerComparisonMode.WithinPercentageTolerance:
                    message = String.Format(CultureInfo.CurrentCulture, Strings.IntegerComparisonAssertion_CreateStatements_Test_resource_value___0___was_expected_within_percentage_tolerance___2___of__1_,
                        ResourceKey, userDescription, Tolerance);
                    var condition2 = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(typeof(ValueComparerFactory)), "IsWithinPercentageTolerance", expected, actual,
                        GetParameterExpression(() => Tolerance));
                    foreach (var statement in container.GenerationTarget.AssertEmitter.True(UniqueId, Name, Strings.IntegerComparisonAssertion_CreateStatements_Within_Percentage_Tolerance, condition2, actual, expected, message))
                    {
                        yield return statement;
                    }
                    break;

			}
		}

		/// <summary>
		/// Refers to no assets, so the sequence is empty.
		/// </summary>
		public override IEnumerable<Guid> GetUsedAssetUniqueIds()
		{
			yield break;
		}

		/// <summary>
		/// Reports only ResourceKey; the comparable resource key is not listed.
		/// </summary>
		public override IEnumerable<String> InspectedResourceKeys
		{
			get { yield return ResourceKey; }
		}

		/// <summary>
		/// Exposes a single Int64 value associated with this assertion.
		/// </summary>
		public override IEnumerable<ITestAssertValue> EmittedAssertValues
		{
			get
			{
				yield return new TestAssertValue(Strings.IntegerComparisonAssertion_EmittedAssertValues_Integer_value, typeof(Int64), this);
			}
		}
	}
}
