/*
 * Defines a test step that marks the start of a timed section. When test code is generated, it
 * emits a single statement that stores the current UTC time in the test resources, keyed by this
 * step's own UniqueId. The step takes no parameters, references no assets and declares no
 * generated resources or parameterizable properties, so validation always succeeds.
 */
namespace GarbeNix.LegiTest.Core.Actions
{
    using System;
    using System.CodeDom;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Linq.Expressions;

    using GarbeNix.Common.Options;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Contracts.Generation;
    using GarbeNix.LegiTest.Core.Categories;
    using GarbeNix.LegiTest.Core.Helper;
    using GarbeNix.LegiTest.Core.Options;
    using GarbeNix.LegiTest.Core.Properties;


    public class TimingStartAction : TestStepAction
    {
        internal const string DisplayName = "Timing Start";

        /// <summary>
        /// Passes the shared type id and a newly built option group to the base class, then sets
        /// the display name, category and icon.
        /// </summary>
        public TimingStartAction()
            : base(UniqueActionTypeId, DefaultGroup())
        {
            Name = DisplayName;
            TestCategory = MiscellaneousTestCategory.Instance;
            IconGeometry = "M9.8459997,77.803999 L30.846001,98.796003 9.8459997,119.804 z M52.647999,65.803999 L62.525002,65.803999 84.750004,82.455 52.647999,72.024 z M52.650002,31.747 C71.429001,31.747 86.704998,47.026999 86.704998,65.805998 86.704998,69.126001 86.174,72.320002 85.280003,75.355001 L77.274002,69.357 C77.497002,68.178999 77.625,66.99 77.625,65.805998 77.625,52.838999 70.278,37.423 52.650002,37.423 27.753,37.423 18.770001,59.333 17.603,65.805998 17.603001,54.583 26.305,31.747 52.650002,31.747 z M91.419003,0 L118.058,26.64 110.986,33.711 101.131,23.856 93.952,31.033999 C101.87,40.429999 106.649,52.558001 106.649,65.807001 106.649,95.629 82.473003,119.805 52.650002,119.805 44.281,119.805 36.357,117.899 29.286001,114.502 L36.904001,106.881 C41.797001,108.763 47.103001,109.805 52.650002,109.805 76.910999,109.805 96.648998,90.066999 96.648998,65.807001 96.648998,41.544 76.910999,21.804999 52.650002,21.805 29.467001,21.804999 10.429001,39.829 8.7780018,62.598 L0,53.823 C5.453001,29.77 26.947001,11.805 52.650002,11.805 65.623001,11.805 77.525002,16.382999 86.836002,24.008 L94.060001,16.783998 84.347004,7.0709991 z";
        }


        /// <summary>
        ///     Unique GUID
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("BF35E483-B972-401B-A7B9-FAD781F8C2CC");


        public override ElementEditor CreateUserEditorControl()
        {
            // The editor shows only an informational prompt, because there is nothing for the user
            // to configure.
            return new ElementEditorDefaultContentControl()
            {
                Text = Strings.TimingStartAction_InfoPrompt,
            };
        }


        /// <summary>
        /// Builds a new group object on each call, so instances do not share one group.
        /// </summary>
        static IOptionGroup DefaultGroup()
        {
            return new OptionGroup("TimingStart", "Timing start", "Start timing a test section");
        }


        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Text.RegularExpressions.Regex", Justification = "Object creation is for validation.")]
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // With no parameters to check, every step is valid.
            return ValidationResult.Valid;
        }


        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // This method is an iterator, so the null check runs only when the result is first
            // enumerated, not when the method is called.
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }


            // The key is UniqueId in "D" format, which is 32 hex digits in hyphenated 8-4-4-4-12
            // groups. The property name comes from a lambda rather than a string literal, so the
            // generated code references DateTime.UtcNow as evaluated at test run time.
            yield return context.TestResources.Store(UniqueId.ToString("D"),
                new CodePropertyReferenceExpression(
                    new CodeTypeReferenceExpression(typeof(DateTime)),
                    PropertyHelper.GetPropertyName(() => DateTime.UtcNow)));
        }


        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // The step uses no assets, so there are no asset ids to report.
            return Enumerable.Empty<Guid>();
        }


        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get { return Enumerable.Empty<ITestResource>(); }
        }


        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get { return Enumerable.Empty<string>(); }
        }
    }
}
