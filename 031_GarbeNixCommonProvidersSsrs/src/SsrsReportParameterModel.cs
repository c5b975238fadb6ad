namespace GarbeNix.Common.Providers.Ssrs
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Linq;

	using GarbeNix.Common.Helper;

	/// <summary>
	/// Represents a Reporting Services report parameter.
	/// </summary>
	public class SsrsReportParameterModel : SsrsReportParameter, INotifyPropertyChanged
	{
		/// <summary>
		/// The value property name.
		/// </summary>
		private const string ValuePropertyName = "Value";

		/// <summary>
		/// The selected value property name.
		/// </summary>
		private const string SelectedValuePropertyName = "SelectedValue";

		/// <summary>
		/// The on parameter value changed
		/// </summary>
		private readonly Action _onParameterValueChanged;

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsReportParameterModel"/> class.
		/// </summary>
		/// <param name="parameter">The parameter.</param>
		/// <param name="onParameterValueChanged">The on parameter value changed.</param>
		public SsrsReportParameterModel(ReportServer2010WebService.ItemParameter parameter, Action onParameterValueChanged)
			: base(parameter)
		{
			// The base constructor has already used the parameter, so a null one would throw there
			// before this check runs.
			if (parameter == null)
			{
				throw new ArgumentNullException("parameter");
			}

			if (onParameterValueChanged == null)
			{
				throw new ArgumentNullException("onParameterValueChanged");
			}

			_onParameterValueChanged = onParameterValueChanged;
			// Valid values are sorted by label for display. Each one keeps a link back to this
			// model so that its check box can change Values.
			var validValues = parameter.ValidValues ?? new ReportServer2010WebService.ValidValue[0];
			ValidValues = new List<SsrsReportParameterValidValue>(
				validValues.OrderBy(x => x.Label).Select(x => new SsrsReportParameterValidValue(x, this)));
			MultiValued = parameter.MultiValue;
			Nullable = parameter.Nullable;
			// This is a second copy of the defaults. Values holds the working copy, and
			// DefaultValues does not change.
			DefaultValues = parameter.DefaultValues ?? new string[0];

			Prompt = parameter.Prompt;
			// The required flag is the inverse of AllowBlank. It does not look at Nullable.
			Required = !parameter.AllowBlank;
			ShouldPrompt = parameter.PromptUser;
			TypeName = parameter.ParameterTypeName;
			Dependencies = parameter.Dependencies ?? new string[0];
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsReportParameterModel"/> class.
		/// </summary>
		/// <param name="parameter">The parameter.</param>
		/// <param name="onParameterValueChanged">The on parameter value changed.</param>
		public SsrsReportParameterModel(SsrsReportParameter parameter, Action onParameterValueChanged)
			: base(parameter)
		{
			if (parameter == null)
			{
				throw new ArgumentNullException("parameter");
			}

			if (onParameterValueChanged == null)
			{
				throw new ArgumentNullException("onParameterValueChanged");
			}

			_onParameterValueChanged = onParameterValueChanged;
			// A model rebuilt from a saved parameter has no valid values, defaults or
			// dependencies, so only free-text entry is possible.
			DefaultValues = new List<string>();
			Dependencies = new List<string>();
			ValidValues = new List<SsrsReportParameterValidValue>();
		}

		/// <summary>
		/// Occurs when a property value changes.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Gets or sets the value of the only entry in the Values list.
		/// </summary>
		/// <value>
		/// The value of the only entry in the Values list.
		/// </value>
		public string Value
		{
			get
			{
				// Returns an empty string, not null, when there are no values.
				return Values.Count > 0 ? Values[0] : string.Empty;
			}
			set
			{
				if (Values.Count == 0)
				{
					// Setting the value on an empty list adds it. Otherwise only the first entry
					// is replaced, and any other values stay.
					Values.Add(value);
				}
				else if (string.Equals(Values[0], value, StringComparison.Ordinal))
				{
					// An ordinal match with the current first value means no change and no
					// notification.
					return;
				}
				else
				{
					Values[0] = value;
				}

				RaisePropertyChanged(ValuePropertyName);
			}
		}

		/// <summary>
		/// Gets or sets the selected value.
		/// </summary>
		/// <value>
		/// The selected value.
		/// </value>
		/// <remarks>
		/// This property exists to support single-valued parameters.
		/// </remarks>
		public SsrsReportParameterValidValue SelectedValue
		{
			get
			{
				// Returns null when the first value is not among ValidValues, for example a
				// free-text value.
				return Values.Count > 0 ?
					ValidValues.FirstOrDefault(x => string.Equals(x.Value, Values[0], StringComparison.Ordinal)) :
					null;
			}
			set
			{
				// A null value is ignored, so a selection cannot be cleared this way.
				if (value == null)
				{
					return;
				}

				if (Values.Count == 0)
				{
					Values.Add(value.Value);
				}
				else if (string.Equals(Values[0], value.Value, StringComparison.Ordinal))
				{
					return;
				}
				else
				{
					Values[0] = value.Value;
				}

				// This reports SelectedValue as changed but not Value, although both read the same
				// first entry.
				RaisePropertyChanged(SelectedValuePropertyName);
			}
		}

		/// <summary>
		/// Gets the default values.
		/// </summary>
		/// <value>
		/// The default values.
		/// </value>
		public IList<string> DefaultValues { get; private set; }

		/// <summary>
		/// Gets a value indicating whether this instance is required.
		/// </summary>
		/// <value>
		///   <c>true</c> if this instance is required; otherwise, <c>false</c>.
		/// </value>
		public bool Required { get; private set; }

		/// <summary>
		/// Gets the dependencies.
		/// </summary>
		/// <value>
		/// The dependencies.
		/// </value>
		public IList<string> Dependencies { get; private set; }

		/// <summary>
		/// Gets a value indicating whether [multi valued].
		/// </summary>
		/// <value>
		///   <c>true</c> if [multi valued]; otherwise, <c>false</c>.
		/// </value>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi", Justification = "In keeping with SSRS.")]
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "MultiValued", Justification = "In keeping with SSRS.")]
		public bool MultiValued { get; private set; }

		/// <summary>
		/// Gets a value indicating whether this <see cref="SsrsReportParameterModel"/> is nullable.
		/// </summary>
		/// <value>
		///   <c>true</c> if nullable; otherwise, <c>false</c>.
		/// </value>
		public bool Nullable { get; private set; }

		/// <summary>
		/// Gets the name of the type.
		/// </summary>
		/// <value>
		/// The name of the type.
		/// </value>
		public string TypeName { get; private set; }

		/// <summary>
		/// Gets the prompt.
		/// </summary>
		/// <value>
		/// The prompt.
		/// </value>
		public string Prompt { get; private set; }

		/// <summary>
		/// Gets a value indicating whether this <see cref="SsrsReportParameterModel"/> should prompt.
		/// </summary>
		/// <value>
		///   <c>true</c> if should prompt; otherwise, <c>false</c>.
		/// </value>
		public bool ShouldPrompt { get; private set; }

		/// <summary>
		/// Gets the valid values.
		/// </summary>
		/// <value>
		/// The valid values.
		/// </value>
		public IList<SsrsReportParameterValidValue> ValidValues { get; private set; }

		/// <summary>
		/// Raises the property changed.
		/// </summary>
		/// <param name="propertyName">Name of the property.</param>
		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design",
			"CA1030:UseEventsWhereAppropriate",
			Justification = "Is appropriate.")]
		protected virtual void RaisePropertyChanged(string propertyName)
		{
			PropertyChanged.Raise(this, propertyName);
			// Every property change also runs the owner's callback, for example so that dependent
			// parameters can be refreshed.
			ParamterValueChanged();
		}

		/// <summary>
		/// Parameters the value changed.
		/// </summary>
		internal void ParamterValueChanged()
		{
			// Internal so that valid values can report changes they make directly to Values,
			// without raising PropertyChanged on the model.
			_onParameterValueChanged.Raise();
		}
	}
}
