namespace GarbeNix.LegiTest.Core.Actions
{
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Options;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Contracts.Generation;
    using GarbeNix.LegiTest.Core.Categories;
    using GarbeNix.LegiTest.Core.Elements;
    using GarbeNix.LegiTest.Core.Helper;
    using GarbeNix.LegiTest.Core.Options;
    using System;
    using System.CodeDom;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Action for calculating the difference between now and a timing action's timestamp, and storing the time in seconds in the specified resource key.
    /// </summary>
    public class TimingEndAction : TestStepAction
    {
        #region | Fields |

        internal const string DisplayName = "Timing End";

        /// <summary>
        /// The action type's unique id.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("D93D9B11-DB4B-4F60-8A2B-93AF7B6732CF");

        #endregion

        #region | Constructor |

        /// <summary>
        /// Initializes a new instance of the <see cref="TimingEndAction" /> class.
        /// </summary>
        public TimingEndAction()
            : base(UniqueActionTypeId, CreateCreationParameters())
        {
            Name = DisplayName;
            this.TestCategory = MiscellaneousTestCategory.Instance;
            IconGeometry = "M0.69600011,77.804002 L42.695999,77.804002 42.695999,119.804 0.69600011,119.804 z M53.999001,65.804001 L63.876,65.804001 86.100998,82.455001 53.999001,72.024001 z M54.001,31.747002 C72.779999,31.747002 88.056,47.027 88.056,65.806 88.056,69.126 87.525002,72.320001 86.630997,75.355 L78.625,69.357001 C78.848,68.179001 78.975998,66.990001 78.975998,65.806 78.975998,52.839001 71.628998,37.423 54.001,37.423 29.104,37.423 20.120999,59.333 18.953999,65.806 18.953999,54.583 27.655998,31.747002 54.001,31.747002 z M92.769997,0 L119.409,26.639999 112.337,33.711002 102.482,23.855999 95.303002,31.034 C103.221,40.43 108,52.558001 108,65.807001 108,95.629002 83.823998,119.805 54.001,119.805 53.563999,119.805 53.131001,119.782 52.695999,119.772 L52.695999,109.772 C53.131001,109.784 53.563999,109.805 54.001,109.805 78.262001,109.805 98,90.067 98,65.807001 98,41.544003 78.262001,21.805 54.001,21.805 29.737999,21.805 9.9999993,41.544003 9.9999983,65.807001 9.9999993,66.477001 10.020999,67.142001 10.049999,67.805001 L0.049999058,67.805001 C0.025999367,67.141001 -5.9604645E-07,66.477001 0,65.807001 -5.9604645E-07,35.983002 24.178,11.805 54.001,11.805 66.973999,11.805 78.876,16.382999 88.186997,24.007999 L95.410996,16.784 85.697998,7.0709991 z";
        }

        #endregion

        #region | Overrides |

        /// <summary>
        /// Gets the names of the properties that are parameterizable.
        /// </summary>
        /// <value>The names of the parameterizable properties.</value>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            // None of this step's settings can be bound to test parameters.
            get { yield break; }
        }

        /// <summary>
        /// Creates the creation parameters.
        /// </summary>
        /// <returns>The creation parameter's group.</returns>
        private static IOptionGroup CreateCreationParameters()
        {
            var parameters = new OptionGroup("TimingEnd", "Timing end", "End timing a test section");
            parameters.Add(
                new GeneratedResourceKeyOption(
                    "TargetResourceKey",
                    "Resource key",
                    "The key to give to the number of seconds placed in the test resources",
                    false));
            parameters.Add(
                new TestElementPickerOption(
                    "RelatedElementUniqueId",
                    "Timing start point",
                    "The start timing action to use as the reference point",
                    "Choose the timing start point that you wish to use as the reference point:",
                    x => x is TimingStartAction));
            return parameters;
        }

        /// <summary>
        /// Validates the parameters.
        /// </summary>
        /// <param name="parameterProvider">The provider of the parameter values.</param>
        /// <returns>The parameter validation result.</returns>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "System.Text.RegularExpressions.Regex", Justification = "Object creation is for validation.")]
        protected override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            return ValidationResultFactory.Create((errors) =>
            {
                if (string.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No resource key specified");
                }

                var relatedId = RelatedElementUniqueId;
                // Without a start point nothing else can be checked, so validation stops after
                // this error; a missing resource key is still reported along with it.
                if (relatedId == Guid.Empty)
                {
                    errors.Add("No timing start point specified");
                    return;
                }

                // The start step must come before this one; a start step placed later, or removed,
                // fails here, because the generated code would read a timestamp that is not yet
                // stored.
                if (this.GetPrecedingElements().None(x => x.UniqueId == relatedId))
                {
                    errors.Add("Timing start point specified could not be found");
                }
            });
        }

        #endregion

        #region | Configuration Properties |

        /// <summary>
        /// Gets or sets the target resource key.
        /// </summary>
        /// <value>The target resource key.</value>
        public string TargetResourceKey
        {
            // The option is read straight from the creation parameters, so changes through the
            // option group and through this property stay in step.
            get { return this.CreationParameters.StringOptions["TargetResourceKey"]; }
            set { this.CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }

        /// <summary>
        /// Gets or sets the related element's unique id.
        /// </summary>
        /// <value>The element's unique id.</value>
        public Guid RelatedElementUniqueId
        {
            // Guid.Empty means no start point is chosen, which validation reports as an error.
            get { return this.CreationParameters.ComposedOptions<Guid>()["RelatedElementUniqueId"]; }
            set { this.CreationParameters.ComposedOptions<Guid>()["RelatedElementUniqueId"] = value; }
        }

        #endregion

        #region | IGeneratingTestComponent |

        /// <summary>
        /// Creates the statements.
        /// </summary>
        /// <param name="container">The container of the statements.</param>
        /// <param name="context">The context of generation.</param>
        /// <returns>The code statements for test generation.</returns>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // The check runs on the first enumeration, not at the call, since this is an iterator
            // method.
            if (context == null)
            {
                throw new ArgumentNullException("context");
            }

            // The start step must have stored a DateTime under its unique id in "D" form
            // (hyphenated, no braces); this key format has to match the one that step stores
            // under, or the lookup finds nothing.
            yield return context.TestResources.GetAsType(RelatedElementUniqueId.ToString("D"), typeof(DateTime), "startTime");
            // Subtracting from DateTime.UtcNow assumes the start timestamp was also taken in UTC;
            // mixing local and UTC times would shift the result by the zone offset. The property
            // name is taken from an expression so a rename is caught at compile time.
            yield return new CodeVariableDeclarationStatement(typeof(TimeSpan), "elapsed", new CodeBinaryOperatorExpression(new CodePropertyReferenceExpression(new CodeTypeReferenceExpression(typeof(DateTime)), PropertyHelper.GetPropertyName(() => DateTime.UtcNow)), CodeBinaryOperatorType.Subtract, new CodeVariableReferenceExpression("startTime")));
            // TotalSeconds is fractional, so 1.5 seconds is stored as 1.5, not 1. Its double type
            // must agree with the type declared in GeneratedTestResources.
            yield return context.TestResources.Store(
                this.TargetResourceKey,
                new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("elapsed"), PropertyHelper.GetPropertyName(() => TimeSpan.Zero.TotalSeconds)));
        }

        #endregion

        #region | IContributingTestComponent |

        /// <summary>
        /// Gets the unique test asset ids that are used by this <see cref="ITestComponent" />.
        /// </summary>
        /// <returns>The unique ids.</returns>
        public override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            // This step refers to no test assets; the start step it uses is a test element, not an
            // asset.
            yield break;
        }

        #endregion

        #region | IRequiredTestResource |

        /// <summary>
        /// Gets the test resources generated by the component.
        /// </summary>
        /// <value>The generated test resources.</value>
        public override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // Later steps see the elapsed time as a double under the chosen key, matching the
                // TotalSeconds value stored by the generated code.
                yield return new TestResource(
                    this,
                    this.TargetResourceKey,
                    typeof(double).FullName,
                    "Double");
            }
        }

        #endregion

        public enum Mode
        {
            Lines,
            Matches,
        }
    }
}
