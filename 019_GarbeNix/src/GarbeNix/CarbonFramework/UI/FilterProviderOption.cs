/*
 * Defines a composed option whose value is an IFilterProvider, with a fixed localized title and
 * description and a SessionFilterProvider as the default value. Each constructor that takes a
 * factory builds a FilterProviderEditor from the same arguments and hands it to the base class,
 * and the two shorter constructors supply a SessionFilterProvider factory. The option also keeps
 * its own copies of the types, the loader and the provider name. CreateFilterEditor uses those
 * copies to build a ProviderFilterWindow over the option's DirtyValue without calling the editor.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using ComparisonDocumentation;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.CarbonFramework.UI.Properties;
using GarbeNix.CarbonFramework.UI.Views;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using TypeDescriptor = GarbeNix.CarbonFramework.Providers.TypeDescriptor;

namespace GarbeNix.CarbonFramework.UI
{
	public class FilterProviderOption : ComposedOption<IFilterProvider>
	{
        /// <summary>
        /// These are copies of the constructor arguments, used by the public properties and
        /// CreateFilterEditor. Each instance sets just one of the two loader fields.
        /// </summary>
        readonly IList<TypeDescriptor> _availableTypes;
        readonly string _providerName;
        readonly Func<IList<string>, ICarbonObjectRoot> _browseRootLoader;
        readonly Func<ISet<string>, DynamicCarbonObjectNode> _dynamicBrowseRootLoader;

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "As it should be.")]
        public FilterProviderOption(
            [Localizable(false)] string elementName,
            IList<TypeDescriptor> availableTypes,
            Func<IList<string>, ICarbonObjectRoot> browseRootLoader,
            Func<ValidationResult> validate,
            string providerName)
            : this(
                elementName,
                availableTypes,
                browseRootLoader,
                validate,
                providerName,
                () => new SessionFilterProvider())
	    {}

        /// <summary>
        /// The FilterProviderEditor is built while the base arguments are evaluated, so null types,
        /// validator, loader or factory, or a blank provider name, throw before any field here is
        /// assigned. The base always receives a SessionFilterProvider as its default value,
        /// whichever factory is passed.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "As it should be.")]
        public FilterProviderOption(
            [Localizable(false)] string elementName,
            IList<TypeDescriptor> availableTypes,
            Func<IList<string>, ICarbonObjectRoot> browseRootLoader,
            Func<ValidationResult> validate,
            string providerName,
            Func<IFilterProvider> factory
             )
            : base(
                elementName,
                Strings.FilterProviderOption_Title,
                Strings.FilterProviderOption_Description,
                new SessionFilterProvider(),
                new FilterProviderEditor(availableTypes, browseRootLoader, providerName, validate, factory))
        {
            _availableTypes = availableTypes;
            _browseRootLoader = browseRootLoader;
            _providerName = providerName;
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "As it should be.")]
        public FilterProviderOption(
            [Localizable(false)] string elementName,
            IList<TypeDescriptor> availableTypes,
            Func<ISet<string>, DynamicCarbonObjectNode> browseRootLoader,
            Func<ValidationResult> validate,
            string providerName)
            : this(
                elementName,
                availableTypes,
                browseRootLoader,
                validate,
                providerName,
                () => new SessionFilterProvider())
        { }

        /// <summary>
        /// This is the set-based counterpart of the constructor above. It follows the same argument
        /// checks and stores the loader in _dynamicBrowseRootLoader, which leaves BrowseRootLoader
        /// null.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "As it should be.")]
        public FilterProviderOption(
            [Localizable(false)] string elementName,
            IList<TypeDescriptor> availableTypes,
            Func<ISet<string>, DynamicCarbonObjectNode> browseRootLoader,
            Func<ValidationResult> validate,
            string providerName,
            Func<IFilterProvider> factory
             )
            : base(
                elementName,
                Strings.FilterProviderOption_Title,
                Strings.FilterProviderOption_Description,
                new SessionFilterProvider(),
                new FilterProviderEditor(availableTypes, browseRootLoader, providerName, validate, factory))
        {
            _availableTypes = availableTypes;
            _dynamicBrowseRootLoader = browseRootLoader;
            _providerName = providerName;
        }

        /// <summary>
        /// The list passed to the constructor is returned as it is, typed as IEnumerable.
        /// </summary>
        public IEnumerable<TypeDescriptor> AvailableTypes { get { return _availableTypes; } }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Required")]
        public Func<IList<string>, ICarbonObjectRoot> BrowseRootLoader { get { return _browseRootLoader; } }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Required")]
        public Func<ISet<string>, DynamicCarbonObjectNode> DynamicBrowseRootLoader { get { return _dynamicBrowseRootLoader; } }

        public string ProviderName { get { return _providerName; } }

        /// <summary>
        /// The window is built around DirtyValue but is neither owned nor shown here, and no
        /// validation runs. The caller must set the owner and call ShowDialog, which ShowEditor
        /// does for itself.
        /// </summary>
        public ProviderFilterWindow CreateFilterEditor()
        {
            // Follows the same choice as the editor: the list-based loader if it is non-null,
            // otherwise the dynamic loader.
            return BrowseRootLoader != null
                ? new ProviderFilterWindow(_availableTypes, BrowseRootLoader, DirtyValue, _providerName)
                : new ProviderFilterWindow(_availableTypes, DynamicBrowseRootLoader, DirtyValue, _providerName);
        }
	}
}
