/*
 * Connects a filter-provider option to XML storage and to a modal filter window. Four public
 * constructors take either a list-based or a set-based browse loader, and all of them chain into
 * one private constructor that checks the shared arguments. Deserialize and Serialize convert
 * between providers and XML text, using the factory to create new instances. ShowEditor runs the
 * validate callback before opening ProviderFilterWindow. On failure it reports the errors that
 * GetErrorMessage formats and returns Invalid; otherwise it returns the provider from the window's
 * view model once the dialog is confirmed.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.Common.Options;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;
using GarbeNix.UI.Dialog;
using System.Windows.Interop;
using System.Windows.Forms;
using System.Text;

namespace ComparisonDocumentation
{
        internal class FilterProviderEditor : IComposedOptionEditor<IFilterProvider>
        {
            readonly IList<TypeDescriptor> _availableTypes;
            /// <summary>
            /// Only one of the two loaders is non-null for any instance, because each public
            /// constructor pair sets just its own kind; ShowEditor chooses the window overload by
            /// testing _browseRootLoader.
            /// </summary>
            readonly Func<IList<string>, ICarbonObjectRoot> _browseRootLoader;
            readonly Func<ISet<string>, DynamicCarbonObjectNode> _dynamicBrowseRootLoader;

            readonly string _providerName;
            readonly Func<ValidationResult> _validate;
            readonly Func<IFilterProvider> _factory;

            /// <summary>
            /// When no factory is passed, new and default providers are created as
            /// SessionFilterProvider instances.
            /// </summary>
            public FilterProviderEditor(
                IList<TypeDescriptor> availableTypes,
                Func<IList<string>, ICarbonObjectRoot> browseRootLoader,
                string providerName,
                Func<ValidationResult> validate
                )
                : this(availableTypes, browseRootLoader, providerName, validate, () => new SessionFilterProvider())
            { }

            public FilterProviderEditor(
                IList<TypeDescriptor> availableTypes,
                Func<IList<string>, ICarbonObjectRoot> browseRootLoader,
                string providerName,
                Func<ValidationResult> validate,
                Func<IFilterProvider> factory
                )
                : this(availableTypes, providerName, validate, factory)
            {
                // The loader is checked here and not in the private constructor because its type
                // differs between the two overloads; the chained constructor's checks have already
                // run by this point.
                if (null == browseRootLoader)
                    throw new ArgumentNullException("browseRootLoader");

                _browseRootLoader = browseRootLoader;
            }

            public FilterProviderEditor(
                IList<TypeDescriptor> availableTypes,
                Func<ISet<string>, DynamicCarbonObjectNode> browseRootLoader,
                string providerName,
                Func<ValidationResult> validate
                )
                : this(availableTypes, browseRootLoader, providerName, validate, () => new SessionFilterProvider())
            { }

            public FilterProviderEditor(
                IList<TypeDescriptor> availableTypes,
                Func<ISet<string>, DynamicCarbonObjectNode> browseRootLoader,
                string providerName,
                Func<ValidationResult> validate,
                Func<IFilterProvider> factory
                 )
                : this(availableTypes, providerName, validate, factory)
            {
                if (null == browseRootLoader)
                    throw new ArgumentNullException("browseRootLoader");

                _dynamicBrowseRootLoader = browseRootLoader;
            }

            private FilterProviderEditor(
                IList<TypeDescriptor> availableTypes,
                string providerName,
                Func<ValidationResult> validate,
                Func<IFilterProvider> factory
                )
            {
                if (availableTypes == null) throw new ArgumentNullException("availableTypes");
                if (validate == null) throw new ArgumentNullException("validate");
                if (factory == null) throw new ArgumentNullException("factory");
                // A blank name such as "  " is also rejected, although it is reported as
                // ArgumentNullException.
                if (string.IsNullOrWhiteSpace(providerName)) throw new ArgumentNullException("providerName");

                _availableTypes = availableTypes;
                _providerName = providerName;
                _validate = validate;
                _factory = factory;
            }

            public Func<IFilterProvider> Factory { get { return _factory; } }

            public IFilterProvider Deserialize(string value)
            {
                // XElement.Parse throws on null or malformed text, so a bad stored value fails
                // before any provider exists. After that, each call fills a new factory-made
                // provider from the parsed root.
                var root = XElement.Parse(value);
                var provider  = Factory();
                provider.FromXElement(root);
                return provider;
            }

            public string GetShownValue(IFilterProvider value)
            {
                // The value is ignored, so every provider is shown with the same localized label.
                return Strings.FilterProviderEditor_Filter_settings;
            }

            public string Serialize(IFilterProvider value)
            {
                // A null value is stored as a new default provider, so Serialize always produces
                // XML that Deserialize can read back.
                value = value ?? Factory();
                return value.ToXElement().ToString();
            }

            public ComposedEditorResult<IFilterProvider> ShowEditor(IFilterProvider filterProvider, IntPtr owner)
            {
                // Validation runs before any window opens. On failure the user sees the errors in
                // a dialog, and the caller receives Invalid carrying the same text.
                var validationResult = _validate();
                if (!validationResult.IsValid)
                {
                    var errorStr = GetErrorMessage(validationResult);
                    ErrorDialog.Show(Strings.NewCompareScenario_Validation_Error, errorStr, Application.ProductName, null);
                    return ComposedEditorResult<IFilterProvider>.Invalid(errorStr);
                }


                // Uses the list-based loader when one was supplied, and otherwise the set-based
                // dynamic loader.
                var filterWindow = _browseRootLoader != null
                    ? new ProviderFilterWindow(_availableTypes, _browseRootLoader, filterProvider, _providerName)
                    : new ProviderFilterWindow(_availableTypes, _dynamicBrowseRootLoader, filterProvider, _providerName);

                // Setting the native owner handle makes the modal WPF window a child of the
                // caller's window, so the dialog stays in front of it.
                var interopHelper = new WindowInteropHelper(filterWindow);
                interopHelper.Owner = owner;

                var dialogResult = filterWindow.ShowDialog();
                // ShowDialog returns bool?. Only true yields the view model's provider; false and
                // null are both treated as a cancellation.
                return dialogResult.HasValue && dialogResult.Value ? ComposedEditorResult<IFilterProvider>.Valid(filterWindow.ViewModel.FilterProvider) : ComposedEditorResult<IFilterProvider>.Invalid(Strings.FilterProviderEditor_Operation_cancelled);
            }

            private static string GetErrorMessage(IValidationResult validationResult)
            {
                // With errors "A" and "B", the result is the header line, then a blank line, then
                // "A" and "B" on their own lines.
                var output = new StringBuilder();

                output.AppendLine(Strings.NewCompareScenario_The_following_configuration_errors_must_be_resolved_before_continuing_).AppendLine();
                validationResult.ValidationErrorMessages.Each(x => output.AppendLine(x));

                return output.ToString();
            }
        }
}
