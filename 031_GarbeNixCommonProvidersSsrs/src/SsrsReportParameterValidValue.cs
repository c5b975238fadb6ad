namespace GarbeNix.Common.Providers.Ssrs
{
	using System;
	using System.ComponentModel;
	using System.Linq;

	using GarbeNix.Common.Helper;

	/// <summary>
	/// Represents a single valid value for a report parameter.
	/// </summary>
	public class SsrsReportParameterValidValue : INotifyPropertyChanged
	{
		/// <summary>
		/// The is checked property name
		/// </summary>
		private const string IsCheckedPropertyName = "IsChecked";

		/// <summary>
		/// The owner model
		/// </summary>
		private readonly SsrsReportParameterModel _owningModel;

		/// <summary>
		/// The is checked
		/// </summary>
		private bool _isChecked;

		/// <summary>
		/// Initializes a new instance of the <see cref="SsrsReportParameterValidValue"/> class.
		/// </summary>
		/// <param name="validValue">The valid value.</param>
		/// <param name="owningModel">The owning model.</param>
		public SsrsReportParameterValidValue(ReportServer2010WebService.ValidValue validValue, SsrsReportParameterModel owningModel)
		{
			if (validValue == null)
			{
				throw new ArgumentNullException("validValue");
			}

			if (owningModel == null)
			{
				throw new ArgumentNullException("owningModel");
			}
			_owningModel = owningModel;
			Label = validValue.Label;
			Value = validValue.Value;
		}

		/// <summary>
		/// Occurs when a property value changes.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Gets the label.
		/// </summary>
		/// <value>
		/// The label.
		/// </value>
		public string Label { get; private set; }

		/// <summary>
		/// Gets the value.
		/// </summary>
		/// <value>
		/// The value.
		/// </value>
		public string Value { get; private set; }

		/// <summary>
		/// Gets or sets a value indicating whether this instance is checked.
		/// </summary>
		/// <value>
		///   <c>true</c> if this instance is checked; otherwise, <c>false</c>.
		/// </value>
		public bool IsChecked
		{
			get
			{
				return _isChecked;
			}
			set
			{
				if (_isChecked == value)
				{
					return;
				}
				_isChecked = value;

				// Checking adds the value only if it is not already there (ordinal compare), so
				// Values holds no duplicates from check boxes.
				if (_isChecked)
				{
					//check if entry in [Values] collection already exists
					//if not add it
					if (!_owningModel.Values.Any(x => string.Equals(x, Value, StringComparison.Ordinal)))
					{
						_owningModel.Values.Add(Value);
						_owningModel.ParamterValueChanged();
					}
				}
				else
				{
					// go through the list and remove entries that match
					for (int i = _owningModel.Values.Count - 1; i >= 0; i--)
					{
						if (string.Equals(_owningModel.Values[i], Value, StringComparison.Ordinal))
						{
							_owningModel.Values.RemoveAt(i);
							_owningModel.ParamterValueChanged();
						}
					}
				}
				// Raised even when Values did not change, for example when checking a value that
				// was already present.
				RaisePropertyChanged(IsCheckedPropertyName);
			}
		}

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
		}
	}
}
