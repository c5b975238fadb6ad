using System;
using System.Collections.Generic;
using System.CodeDom;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Properties;

using Strings = GarbeNix.LegiTest.Core.Properties.Strings;

namespace GarbeNix.LegiTest.Core.Assertions
{
	/// <summary>
	/// Represents a test assertion that produces an inconclusive value without checking any conditions.
	/// </summary>
    public class InconclusiveAssertion : TestAssertion
    {
        /// <summary>
        /// Initializes a new <see cref="InconclusiveAssertion"/>.
        /// </summary>
        public InconclusiveAssertion()
            : base(UniqueAssertionTypeId, CreateOptions())
        {
            // DefaultName is a static field, so every new instance starts with the same localized
            // name until it is changed.
            this.Name = DefaultName;
            this.TestCategory = MiscellaneousTestCategory.Instance;
            // Path geometry for the toolbox icon, drawn in a 768 by 768 coordinate space.
            this.IconGeometry = "M349.91,561.465L349.91,629.649 412.404,629.649 412.404,561.465z M386.844,138.386C348.973,138.386 318.698,149.726 295.984,172.514 263.8,204.591 247.709,245.344 247.709,294.557L313.047,294.557C313.047,256.684 322.515,228.315 341.451,209.343 352.753,198.003 366.938,192.314 384.001,192.314 404.843,192.314 420.898,198.003 432.238,209.343 445.485,222.591 452.147,242.536 452.147,268.96 452.147,289.839 444.549,307.839 429.43,322.924 402.936,349.456 384.937,370.302 375.469,385.457 362.185,406.23 355.598,437.478 355.598,479.13L406.75,479.13C406.75,445.074 415.247,419.478 432.238,402.413 454.953,379.77 472.952,361.77 486.237,348.52 508.916,325.769 520.291,298.371 520.291,266.152 520.291,228.315 507.98,197.067 483.429,172.514 460.679,149.726 428.494,138.386 386.844,138.386z M384.001,0C595.674,-5E-06 768,172.262 768,384.018 768,595.736 595.674,768 384.001,768 172.22,768 -4E-06,595.736 0,384.018 -4E-06,172.262 172.22,-5E-06 384.001,0z";
        }

        /// <summary>
        /// The unique identifier that is shared by all instances of the <see cref="InconclusiveAssertion"/>.
        /// </summary>
        public static readonly Guid UniqueAssertionTypeId = new Guid("7788CFF7-FFBC-41A7-ADD8-E979F1E6D1B5");

        /// <summary>
        /// The default display name of an <see cref="InconclusiveAssertion"/>.
        /// </summary>
        internal static String DefaultName = Strings.InconclusiveAssertion_DefaultName_Inconclusive_Assert;

        /// <summary>
        /// Static because it runs inside the base constructor call, before any instance state
        /// exists.
        /// </summary>
        private static IOptionGroup CreateOptions()
        {
            // The key "InconclusiveAssert" is the option group identifier; DefaultName supplies
            // the display text, so the name can be localized without changing the key.
            return new OptionGroup
                (
                "InconclusiveAssert",
                DefaultName,
                Strings.InconclusiveAssertion_CreateOptions_Indicates_an_assertion_is_inconclusive_without_checking_any_conditions
                );
        }

        /// <summary>
        /// Creates a collection of code statements that will emit this assertion when added to a generated test.
        /// </summary>
        /// <param name="container">The container into which code statements should be generated.</param>
        /// <param name="context">The current <see cref="IGenerationContext"/>.</param>
        /// <returns>Returns a collection of code statements that will emit this assertion when added to a generated test.</returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // The check comes before the chained member access so a missing container raises
            // ArgumentNullException rather than a NullReferenceException.
            if (container == null)
                throw new ArgumentNullException("container");

            // The emitted statement carries this instance's UniqueId and current Name, so renaming
            // the step after construction changes the generated code.
            return container.GenerationTarget.AssertEmitter.Inconclusive(this.UniqueId, this.Name, Strings.InconclusiveAssertion_CreateStatements_Test_was_inconclusive_);
        }

        /// <summary>
		/// Verifies that the parameters of this object are valid and returns a validation result.
		/// </summary>
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // Always valid, because this assertion reads no parameters.
            return ValidationResult.Valid;
        }

        /// <summary>
        /// Gets the unique identifiers for the assets used by this object.
        /// </summary>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // Empty because no assets are referenced; an empty sequence is returned, never null.
            yield break;
        }

        /// <summary>
        /// Gets the unique identifiers of the resources that this object obtains through its parameter provider.
        /// </summary>
        public override IEnumerable<String> InspectedResourceKeys
        {
			// Empty because no resources are read through the parameter provider.
			get { yield break; }
        }

		/// <summary>
		/// Gets a read-only collection of <see cref="ITestAssertValue"/> that this assertion will emit into generated code.
		/// </summary>
		public override IEnumerable<ITestAssertValue> EmittedAssertValues
		{
			// Empty because the emitted statement marks the test inconclusive and compares no
			// values.
			get { yield break; }
		}

        /// <summary>
        /// Value indicating that this is an Assert that's designed to throw another exception, ie, the InconclusiveAssert
        /// Since we know those conditions exactly, the automatic "rethrow" capture is not necessary.
        /// </summary>
        public override Boolean IsRethrowDisabled { get { return true; } }
    }
}
