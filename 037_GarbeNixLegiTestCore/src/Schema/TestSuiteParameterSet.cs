using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel.Composition;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Linq.Expressions;
using ActiproSoftware.Windows.Extensions;
using DotLiquid.Exceptions;
using DotLiquid;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.Text;
using System.Xml.Linq;

namespace GarbeNix.LegiTest.Core.Schema
{
    /// <summary>
    ///     Provides the implementation of an extensibility/test-suite-specific parameter set container.
    /// </summary>
    public class TestSuiteParameterSet : ITestSuiteParameterSet, IXElementSerializable
    {
        #region Constants

        /// <summary>
        ///     Parameter sets stored in .legitestSettings files must use this file extension.
        /// </summary>
        public const string LegiTestSettingsFileExtension = ".legitestSettings";

        /// <summary>Used for XML serialization.</summary>
        internal const string ParameterSetElementName = "ParameterSet";

        /// <summary>Used for XML serialization.</summary>
        internal const string ParametersElementName = "Parameters";

        /// <summary>Used for XML serialization.</summary>
        internal const string MappingsElementName = "Mappings";

        /// <summary>Used for XML serialization.</summary>
        internal const string ApplicableTestSuiteIdAttributeName = "applicableTestSuiteId";

		#endregion
		
		private readonly ObservableCollection<ITestSuiteParameter> _parameters;
        private readonly ObservableCollection<ITestSuiteParameterMapping> _mappings;
        private IDictionary<string, object> _resources;
        private bool _expandingParameterValues;

		#region ITestSuiteParameterSet Members

		/// <summary>
		///     Initializes a new instance of the <see cref="TestSuiteParameterSet" /> type.
		/// </summary>
		public TestSuiteParameterSet()
		{
			_parameters = new ObservableCollection<ITestSuiteParameter>();
			_mappings = new ObservableCollection<ITestSuiteParameterMapping>();
			// The handlers are attached in the constructor, before any items are added, so every
			// item added later has its property changes watched.
			Parameters.CollectionChanged += ChildCollectionChanged;
            Mappings.CollectionChanged += ChildCollectionChanged;

            // An empty set is considered valid until Revalidate is called.
            IsValid = true;
        }

        #endregion

        #region IXElementSerializable Members

        /// <summary>Serializes the current instance to an <see cref="XElement" />.</summary>
        /// <returns>An <see cref="XElement" />.</returns>
        public XElement ToXElement()
        {
            var xml = new XElement(ParameterSetElementName,
                Parameters.ToXElement(ParametersElementName),
                Mappings.ToXElement(MappingsElementName));

	        // The attribute is written only when an id is set. On load, a missing attribute leaves
	        // the current ApplicableTestSuiteId unchanged.
	        if (ApplicableTestSuiteId.HasValue)
	        {
		        xml.Add(ApplicableTestSuiteId.Value.ToXAttribute(ApplicableTestSuiteIdAttributeName));
	        }

	        return xml;
        }

        /// <summary>Deserializes the given <see cref="XElement" /> into the current instance.</summary>
        /// <param name="element">The element to deserialize.</param>
        public void FromXElement(XElement element)
        {
            Parameters.Clear();
            Mappings.Clear();

            // The parameters go into a list first, so Parameters receives them only once, already
            // sorted. Mappings are read straight into the live collection, which raises
            // ParameterSetChanged for each one.
            var readParameters = new List<ITestSuiteParameter>();
            element.DeserializeChildElements<ITestSuiteParameter>(ParametersElementName, readParameters,
                x => new TestSuiteParameter());
            element.DeserializeChildElements<ITestSuiteParameterMapping>(MappingsElementName, Mappings,
                x => new TestSuiteParameterMapping());

            element.ParseChildAttribute(ApplicableTestSuiteIdAttributeName,
                XAttributeParsers.Guid(x => ApplicableTestSuiteId = x));

            // Re-insert the parameters in sorted-order.
            Parameters.Clear();
            // The parameters are read into a temporary list and added back ordered by Name.
            // OrderBy uses the default culture-aware comparer here, which can differ from the
            // ignore-case ordering used in SortParameters.
            readParameters.OrderBy(x => x.Name).Each(Parameters.Add);
        }

        #endregion

        #region ITestSuiteParameterSet Members

        /// <summary>
        /// The resources used as the source of system/environment variables when merging parameter values.
        /// May be null, which suppresses the merging of resources. Should never be empty unless the
        /// executing environment does not support resources.
        /// </summary>
        public void SetResourcesSource(IDictionary<string, object> resources)
        {
            _resources = resources;
        }

        /// <summary>
        /// Merges the values of one parameter set into this one. Any parameters and
        /// mappings which do not exist here but exist in the source get copied into this
        /// parameter set. By default, only values which do not already exist here are
        /// considered (overwriting is enabled by setting the <paramref name="replaceExistingValues"/>
        /// flag).
        /// </summary>
        public void MergeFrom(ITestSuiteParameterSet sourceSet, bool replaceExistingValues)
        {
            if (sourceSet == null)
            {
                throw new ArgumentNullException("sourceSet");
            }

            // Copy any new/changed mappings...
            MergeMappings(sourceSet.Mappings, replaceExistingValues);
            // Copy any new/changed parameters
            MergeParameters(sourceSet.Parameters.Where(x => !string.IsNullOrWhiteSpace(x.Value)), replaceExistingValues);
        }

        /// <summary>
        /// Copies each parameter in the given source collection to the parameter set
        /// if a similarly-named parameter does not exist, or replaces it when replacing is requested.
        /// </summary>
        public void MergeParameters(IEnumerable<ITestSuiteParameter> parameters, bool replaceExistingValues)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            foreach (var newParameter in parameters)
            {
                // Names match without regard to case. Only the first existing match is considered,
                // so duplicates that are already present are left as they are.
                AddOrReplaceItem(Parameters, x => string.Equals(x.Name, newParameter.Name, StringComparison.OrdinalIgnoreCase), newParameter,
                                 replaceExistingValues);
            }
        }

        /// <summary>
        /// Copies each mapping in the given source collection to to the parameter set
        /// if a similarly-mapped target-property does not exist, or replaces it when replacing is requested.
        /// </summary>
        public void MergeMappings(IEnumerable<ITestSuiteParameterMapping> mappings, bool replaceExistingValues)
        {
            if (mappings == null)
            {
                throw new ArgumentNullException("mappings");
            }

            foreach (var newMapping in mappings)
            {
                AddOrReplaceItem(Mappings,
                                 x => x.TargetElementId == newMapping.TargetElementId &&
                                      string.Equals(x.TargetPropertyName, newMapping.TargetPropertyName,
                                                    StringComparison.OrdinalIgnoreCase), newMapping, replaceExistingValues);
            }
        }

        /// <summary>Performs an "add" in the target collection or, if an existing item matches the given predicate, an "update" of the item.</summary>
        private static void AddOrReplaceItem<T>(IList<T> targetCollection, Func<T, bool> predicate, T item, bool replaceExistingValues)
        {
            // IndexOf with a predicate is an extension method. A negative index means there was no
            // match, so the item is appended.
            var existingIndex = targetCollection.IndexOf(predicate);
            if (existingIndex < 0)
            {
                targetCollection.Add(item);
            }
            else
            {
                if (replaceExistingValues)
                {
                    // Assigning by index raises a Replace change. The handler unhooks the old
                    // item's PropertyChanged and hooks the new one.
                    targetCollection[existingIndex] = item;
                }
            }
        }

        /// <summary>An event triggered when any aspect of the parameter set changes.</summary>
        public event EventHandler<EventArgs> ParameterSetChanged;

		/// <summary>Gets whether the parameter set has any values.</summary>
		public bool HasValues
		{
			get { return Parameters.Any() || Mappings.Any(); }
		}

		/// <summary>Gets or sets the test suite to which these parameters are applicable.</summary>
        /// <value>The applicable test suite id.</value>
        public Guid? ApplicableTestSuiteId { get; set; }

        /// <summary>Is this parameter set valid?</summary>
        /// <value>
        ///     <c>true</c> if this parameter set is valid; otherwise, <c>false</c>.
        /// </value>
        public bool IsValid { get; private set; }

        /// <summary>Gets the parameters defined in this parameter set.</summary>
        public ObservableCollection<ITestSuiteParameter> Parameters { get { return _parameters; } }

        /// <summary>Gets the mappings defined in this parameter set.</summary>
        public ObservableCollection<ITestSuiteParameterMapping> Mappings { get { return _mappings; } }

        /// <summary>Retrieves the value of the named parameter. Throws if a supplied value cannot be interpreted at the given type.</summary>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures",
            Justification = "Required for compiler to understand expected expression tree.")]
        public T GetTypedParameter<T>(Guid elementUniqueId, Expression<Func<T>> property)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            // The expression is compiled and run to read the property's current value, which
            // becomes the default. Compiling happens on every call.
            var function = property.Compile();
            return GetTypedParameter(elementUniqueId, PropertyHelper.GetPropertyName(property), function());
        }

        /// <summary>Retrieves the value of the named parameter. Throws if a supplied value cannot be interpreted at the given type.</summary>
        [SuppressMessage("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily",
            Justification = "Control flow mandates only one cast.")]
        public T GetTypedParameter<T>(Guid elementUniqueId, string propertyName, T defaultValue)
        {
            var mapping = Mappings.FirstOrDefault(x => x.TargetElementId == elementUniqueId && string.Equals(x.TargetPropertyName, propertyName, StringComparison.OrdinalIgnoreCase));
            if (mapping == null)
            {
                // A string default is expanded like a supplied value would be. For any other type,
                // the default comes back exactly as given.
                return typeof(T) == typeof(string) ? (T)(object)(ExpandParametersAndEnvironmentVariables(defaultValue as string)) : defaultValue;
            }

            var param = Parameters.FirstOrDefault(x => string.Equals(x.Name, mapping.ParameterName, StringComparison.OrdinalIgnoreCase));
            // A parameter that is missing, null or only whitespace counts as not supplied, so the
            // expanded default is returned instead of an error.
            if (string.IsNullOrWhiteSpace(param != null ? param.Value : null))
            {
                return typeof(T) == typeof(string) ? (T)(object)(ExpandParametersAndEnvironmentVariables(defaultValue as string)) : defaultValue;
            }

            object val;
            // The value is expanded before it is converted, so "%X%" or "{{X}}" in a parameter
            // value can supply a typed number or date. Any failed conversion throws below.
            if (TestSuiteParameter.ConvertValue(ExpandParametersAndEnvironmentVariables(param.Value), typeof(T), out val))
            {
                return (T)val;
            }

            throw new InvalidOperationException(string.Format(CultureInfo.InvariantCulture,
                                                              "Value '{0}' supplied for parameter '{3}' could not be interpreted as type '{1}' for the property '{2}'",
                                                              param.Value, typeof(T).FullName, propertyName, param.Name));
        }

        /// <summary>Retrieves the value of the named parameter. Returns the default value if a supplied value cannot be interpreted at the given type.</summary>
        [SuppressMessage("Microsoft.Performance", "CA1800:DoNotCastUnnecessarily",
            Justification = "Control flow mandates only one cast.")]
        public T GetTypedParameter<T>(string parameterName, T defaultValue)
        {
            var param = Parameters.FirstOrDefault(x => string.Equals(x.Name, parameterName, StringComparison.OrdinalIgnoreCase));
            if (string.IsNullOrWhiteSpace(param != null ? param.Value : null))
            {
                return typeof(T) == typeof(string) ? (T)(object)(ExpandParametersAndEnvironmentVariables(defaultValue as string)) : defaultValue;
            }

            object val;
            // Unlike the mapped overload, a value that does not convert falls back to defaultValue
            // without being expanded, and no exception is thrown.
            if (TestSuiteParameter.ConvertValue(ExpandParametersAndEnvironmentVariables(param.Value), typeof(T), out val))
            {
                return (T)val;
            }

            return defaultValue;
        }

        /// <summary>Re-evaluates the validity of this parameter set, and generates error messages in response.</summary>
        public void Revalidate(ITestSuite suite)
        {
            Parameters.Each(x => x.Revalidate(Parameters));
            Mappings.Each(x => x.Revalidate(suite, Parameters, Mappings));
            IsValid = Parameters.All(x => x.IsValid) && Mappings.All(x => x.IsValid);
        }

        /// <summary>Gets the <see cref="ITestSuiteParameterMapping" /> which matches the given elementId and propertyName (or null if no such mapping exists).</summary>
        public ITestSuiteParameterMapping GetMappingFor(Guid elementId, string propertyName)
        {
            return
                Mappings.FirstOrDefault(
                    x =>
                    x.TargetElementId == elementId &&
                    string.Equals(x.TargetPropertyName, propertyName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Removes any mappings in the parameter set that match the given element unique Id.</summary>
        /// <param name="uniqueId">Removes all mappings that refer to data matching on the uniqueId.</param>
        public void ClearMappingsFor(Guid uniqueId)
        {
            ClearMappingsFor(new[] {uniqueId});
        }

        /// <summary>Removes any mappings in the parameter set that match any of the given element unique Ids.</summary>
        /// <param name="uniqueIds">Removes all mappings that refer to data matching on any of the uniqueIds.</param>
        public void ClearMappingsFor(IEnumerable<Guid> uniqueIds)
        {
            // The ids are put in a set so each check is constant-time. Mappings are removed from
            // the end backwards so removals do not shift the indexes still to be visited.
            var ids = new HashSet<Guid>(uniqueIds);
            for (var i = Mappings.Count - 1; i >= 0; i--)
            {
                if (ids.Contains(Mappings[i].TargetElementId))
                {
                    Mappings.RemoveAt(i);
                }
            }
        }

        /// <summary>
        /// Applies "default" database mappings to parameter values, and merges 
        /// system resources in at the source of environment variables.
        /// </summary>
        /// <param name="value">The value which must be resolved.</param>
        /// <returns>The fully resolved value.</returns>
        public string ExpandParametersAndEnvironmentVariables(string value)
        {
            // Save our effort of processing in the "nothing to do" case.
            if (string.IsNullOrWhiteSpace(value))
            {
                return value;
            }

            var containsWindowsEnvironmentTags = value.IndexOf("%", StringComparison.Ordinal) >= 0;
            var containsLiquidEnvironmentTags = value.IndexOf("{{", StringComparison.Ordinal) >= 0;
            if (!containsWindowsEnvironmentTags && !containsLiquidEnvironmentTags)
            {
                return value;
            }

            // Initially, pull-in all the parameters as potential replacements.
            IEnumerable<ITestSuiteParameter> parametersAndResources = Parameters;

            // We translate Liquid templates using known parameters and the resources dictionary.
            if (containsLiquidEnvironmentTags)
            {
                // When a resources dictionary is set, the parameter values are written into that
                // same dictionary, not into a copy. After this call it holds an entry for every
                // parameter that converts, and an entry left behind by an earlier call stays
                // there.
                var testValues = _resources ??
                                 new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                var expandValues = !_expandingParameterValues;
                _expandingParameterValues = true;
                try
                {
                    foreach (var parameter in Parameters)
                    {
                        object val;
                        // Each parameter value is expanded on its own before it is converted. Within
                        // that nested expansion the raw values are used, so a parameter whose value
                        // names itself does not recurse. A value that fails to convert is left out of the
                        // Liquid hash, so its tag renders the way Liquid renders a missing variable.
                        if (!TestSuiteParameter.ConvertValue(expandValues ? ExpandParametersAndEnvironmentVariables(parameter.Value) : parameter.Value,
                                                             parameter.Type, out val)) continue;

                        testValues[parameter.Name] = val;
                    }
                }
                finally
                {
                    if (expandValues)
                    {
                        _expandingParameterValues = false;
                    }
                }

                // The original text is kept so that invalid Liquid syntax leaves the value
                // untouched. The "%" pass below still runs on that unchanged text.
                var originalValue = value;
                try
                {
                    value = Template.Parse(value).Render(Hash.FromDictionary(testValues));
                }
                catch (LiquidException)
                {
                    // The template, itself, isn't valid for liquid syntax. We want to silently ignore this.
                    value = originalValue;
                }
            }

            // But for the first pass, we DON'T want to cast parameters. We just want to attempt substitutions.
            if (!containsWindowsEnvironmentTags) return value;

            if (_resources != null)
            {
                parametersAndResources =
                    parametersAndResources.Concat(_resources.Where(x => x.Value != null).Select(
                        x => new TestSuiteParameter()
                        {
                            Name = x.Key,
                            Type = x.Value.GetType(),
                            IsValid = true,
                            Value = x.Value.ToString(),
                        }));
            }

            // Each name is tried as a "%Name%" macro in turn, project parameters before resources,
            // and matching ignores case. Once a name is replaced, a later parameter or resource
            // with the same name finds no macro left, so the first one in this order wins.
            foreach (var parameter in parametersAndResources)
            {
                var macro = "%" + parameter.Name + "%";

                var resultStringBuilder = new StringBuilder();
                var lastPosition = 0;
                var nextPosition = value.IndexOf(macro, lastPosition, StringComparison.OrdinalIgnoreCase);
                if (nextPosition >= 0)
                {
                    // This rebuilds the string from the segments between matches. For example,
                    // with macro "%A%" and A = "x", "1%A%2%a%" becomes "1x2x". The tail after the
                    // last match is added only when text remains.
                    while(nextPosition >= 0)
                    {
                        if(nextPosition > lastPosition)
                        {
                            resultStringBuilder.Append(value.Substring(lastPosition, nextPosition - lastPosition));
                        }

                        resultStringBuilder.Append(parameter.Value);
                        lastPosition = nextPosition + macro.Length;
                        nextPosition = value.IndexOf(macro, lastPosition, StringComparison.OrdinalIgnoreCase);

                        if (nextPosition < 0 && value.Length > lastPosition)
                        {
                            resultStringBuilder.Append(value.Substring(lastPosition));
                        }
                    }
                    value = resultStringBuilder.ToString();
                }

                // This returns early once no "%" is left, which skips the remaining names and the
                // system expansion. If a stray "%" stays in the text, every name is still tried
                // and Environment.ExpandEnvironmentVariables runs on the result.
                if (value.IndexOf("%", StringComparison.Ordinal) < 0)
                {
                    return value;
                }
            }
            // Tokens that no parameter or resource matched fall through to the process
            // environment. For example, "%TEMP%\out" becomes the system temp path unless a
            // parameter named TEMP exists.
            return Environment.ExpandEnvironmentVariables(value);
        }

        /// <summary>Gets the types that are supported as parameter values.</summary>
        public static IEnumerable<Type> SupportedParameterTypes
        {
            get
            {
                return new[]
                                  {
                                      typeof (bool),
                                      typeof (byte),
                                      typeof (char),
                                      typeof (DateTime),
                                      typeof (decimal),
                                      typeof (double),
                                      typeof (float),
                                      typeof (Guid),
                                      typeof (short),
                                      typeof (int),
                                      typeof (long),
                                      typeof (string),
                                      typeof (TimeSpan),
                                  };
            }
        }

        /// <summary>Sorts this parameter set's parameters.</summary>
        /// <remarks> This is a runtime convenience sort, this is NOT a persisted sort. </remarks>
        public void SortParameters()
        {
            // The list is rebuilt only when it is not already in order ignoring case. That avoids
            // Clear/Add events, and ParameterSetChanged notifications, when nothing needs to move.
            if (!Parameters.Select(x => x.Name).OrderBy(x => x, StringComparer.OrdinalIgnoreCase)
                 .SequenceEqual(Parameters.Select(x => x.Name), StringComparer.OrdinalIgnoreCase))
            {
                var parameters = Parameters.ToList();
                Parameters.Clear();
                parameters.OrderBy(x=>x.Name).Each(Parameters.Add);
            }
        }

        /// <summary>
        /// The value is stored as invariant-culture text along with the CLR type of T. On an
        /// update, the existing entry's Type is replaced by T.
        /// </summary>
        public void AddOrUpdateParameter<T>(string parameterName, T value)
        {
            var param = Parameters.FirstOrDefault(x => string.Equals(x.Name, parameterName, StringComparison.OrdinalIgnoreCase));
            if(param == null)
            {
                Parameters.Add(new TestSuiteParameter()
                                              {
                                                  Name = parameterName, 
                                                  Type = typeof(T), 
                                                  IsValid = true, 
                                                  Value = Convert.ToString(value, CultureInfo.InvariantCulture)
                                              });
            }
            else
            {
                param.Type = typeof(T);
                param.Value = Convert.ToString(value, CultureInfo.InvariantCulture);
            }
        }

        public void RemoveParameter(string parameterName)
        {
            Parameters.RemoveAll(x => string.Equals(x.Name, parameterName, StringComparison.OrdinalIgnoreCase));
        }

        #endregion

        private void ChildCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Handlers are moved from removed items to added items, so a removed parameter or
            // mapping stops raising ParameterSetChanged. On Reset, OldItems is null, so items
            // cleared that way stay hooked.
            var oldItems = e.OldItems;
            if (oldItems != null)
            {
                oldItems.OfType<INotifyPropertyChanged>().Each(x => x.PropertyChanged -= ChildItemPropertyChanged);
            }
            var newItems = e.NewItems;
            if (newItems != null)
            {
                newItems.OfType<INotifyPropertyChanged>().Each(x => x.PropertyChanged += ChildItemPropertyChanged);
            }

            ParameterSetChanged.Raise(this);
        }

        private void ChildItemPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            // Changes that come only from validation are ignored. Otherwise Revalidate, which sets
            // IsValid on each child, would report the set as changed.
            if(propertyChangedEventArgs.PropertyName != "IsValid" && 
                propertyChangedEventArgs.PropertyName != "ValidationErrorMessage")
            {
                ParameterSetChanged.Raise(this);
            }
        }
    }
}
