namespace GarbeNix.LegiTest.Ssas.Actions
{
    #region

    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq.Expressions;

    using GarbeNix.Common.Options;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.LegiTest.Contracts.Core;
    using GarbeNix.LegiTest.Contracts.Generation;
    using GarbeNix.LegiTest.Core.Actions;
    using GarbeNix.LegiTest.Core.Categories;
    using GarbeNix.LegiTest.Core.Helper;
    using GarbeNix.LegiTest.Ssas.Enums;

    #endregion

    /// <summary>
    /// Base Action that provides basic Context for Generating XMLA Code.
    /// </summary>
    public abstract class ProcessXmlaAction : TestStepAction
    {
        #region Constructors and Destructors

        /// <summary>
        /// A null or empty defaultName throws, but a whitespace-only name is accepted.
        /// </summary>
        protected ProcessXmlaAction(Guid uniqueActionTypeId, IOptionGroup options, string defaultName) : base(uniqueActionTypeId, options)
        {
            if (string.IsNullOrEmpty(defaultName))
            {
                throw new ArgumentNullException("defaultName");
            }

            this.Name = defaultName;

            // Every derived action is filed under the SSAS test category.
            this.TestCategory = SsasTestCategory.Instance;
        }

        #endregion

        #region Public Properties

        /// <summary>
        ///     Gets valid item types
        /// </summary>
        public abstract SsasItemType ItemType { get; }

        /// <summary>
        ///     Gets valid ProcessModes for this action
        /// </summary>
        public abstract Collection<ClassicProcessMode> ValidProcessModes { get; }

        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// Creates an instance of the user editor control
        /// </summary>
        /// <remarks>
        /// This will typically return a user control that will be used to configure the statement through the UI designer
        /// </remarks>
        /// <returns>
        /// An instance of a user control
        /// </returns>
        public override ElementEditor CreateUserEditorControl()
        {
            // The editor receives ItemType so it can work with the kind of item this action
            // processes.
            return new ProcessItemEditor(ItemType, this);
        }

        /// <summary>
        ///     Validates this instance.
        /// </summary>
        /// <param name="parameterProvider">
        /// The parameter Provider.
        /// </param>
        /// <returns>
        ///     A <see cref="IValidationResult" /> value
        /// </returns>
        protected sealed override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            // All checks run and add to one list, so every problem is reported together rather
            // than stopping at the first one.
            IValidationResult validationStatus =
                ValidationResultFactory.Create(
                    errors =>
                    {
                        // Values are read through the parameter provider, so a parameterized
                        // server or database is validated as resolved. Whitespace-only counts as
                        // missing.
                        if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => this.Server)))
                        {
                            errors.Add("No server selected");
                        }

                        if (string.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter<string>(this.UniqueId, () => this.DatabaseId)))
                        {
                            errors.Add("No database selected");
                        }

                        // The subclass hook runs even when server or database already failed, so
                        // its errors are added alongside those.
                        this.ValidateSpecificParameters(errors, parameterProvider);
                    });

            return validationStatus;
        }
        

        public string Server
        {
            get { return this.CreationParameters.StringOptions["Server"]; }
            set { this.CreationParameters.StringOptions["Server"] = value; }
        }

        public bool FailOnProcessFailure
        {
            get { return this.CreationParameters.BoolOptions["FailOnProcessFailure"]; }
            set { this.CreationParameters.BoolOptions["FailOnProcessFailure"] = value; }
        }

        public string DatabaseId
        {
            get { return this.CreationParameters.StringOptions["DatabaseId"]; }
            set { this.CreationParameters.StringOptions["DatabaseId"] = value; }
        }

        /// <summary>
        /// The key is "ProcessMode" even though the property is named ClassicProcessMode. Every
        /// subclass option group must register that key.
        /// </summary>
        public ClassicProcessMode ClassicProcessMode
        {
            get { return this.CreationParameters.EnumOptions<ClassicProcessMode>()["ProcessMode"]; }
            set { this.CreationParameters.EnumOptions<ClassicProcessMode>()["ProcessMode"] = value; }
        }

        /// <summary>
        /// Sealed and always empty, so no processing action can declare used assets.
        /// </summary>
        public sealed override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        /// <summary>
        /// Gets the test resources that this action declares as being generated by executing it.
        /// </summary>
        public sealed override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                // Sealed and always empty, so processing actions never declare generated test
                // resources.
                yield break;
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Additional validation for a given action
        /// </summary>
        /// <param name="errors">
        /// The errors.
        /// </param>
        /// <param name="parameterProvider">
        /// The parameter Provider.
        /// </param>
        protected abstract void ValidateSpecificParameters(IList<string> errors, IParameterProvider parameterProvider);

        #endregion
    }
}
