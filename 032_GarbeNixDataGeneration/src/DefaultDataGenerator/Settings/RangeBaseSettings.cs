/*
 * Provides the shared base for settings that produce values of one type between a minimum and a
 * maximum, with an explicit value, a per-property error table and change notification. Subclasses
 * supply the bounds, XML conversion and GenerateTypeOutput, and GenerateOutput boxes that typed
 * result for callers working with object. Validation goes through RemoveError and AddError, which
 * keep IsErrorPresent matched to the error dictionary. Subclasses draw random values from the
 * protected Random instance, which ApplySeed replaces.
 */
namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
	#region

	using System;
	using System.Collections.Generic;
    using System.ComponentModel;
    using System.ComponentModel.DataAnnotations;
    using System.Globalization;
	using System.Xml.Linq;
	using Contracts;
	using Common.Helper;
    using GarbeNix.DataGeneration.Properties;

    #endregion

	public abstract class RangeBaseSettings<T> : IDataGeneratorOutputSettings<T>
	{
		protected const string DataGenerationColumnPropertyName = "DataGenerationColumn";

		/// <summary>
		/// Holds at most one message per property name: AddError overwrites, RemoveError deletes,
		/// and the indexer reads from it.
		/// </summary>
		private readonly Dictionary<string, string> _errors;
		private IDataGenerationColumn _dataGenerationColumn;
		private T _explicitValue;
		private bool _isErrorPresent;
		private bool _isUseExplicitValue;
		private Random _random = new Random();

		protected RangeBaseSettings()
		{
			_errors = new Dictionary<string, string>();
		}

		#region Events

		public event PropertyChangedEventHandler PropertyChanged;

		#endregion

		#region Properties

		[Browsable(false)]
		public abstract bool CanGenerateExplicitValues { get; }

		[Browsable(false)]	
		public abstract bool CanGenerateRandomValues { get; }

		[Browsable(false)]
		public abstract bool CanGenerateSequentialValues { get; }

		[Browsable(false)]
		public GarbeNix.DataGeneration.Contracts.IDataGenerationColumn DataGenerationColumn
		{
			get { return _dataGenerationColumn; }
			set {
				if (Equals(value, _dataGenerationColumn)) return;
				_dataGenerationColumn = value;
				RaisePropertyChanged(DataGenerationColumnPropertyName);
			}
		}

		[Browsable(false)]
		public Type DataType
		{
			get { return typeof(T); }
		}

		public virtual string Error
		{
			get { return null; }
		}

		[Display(ResourceType = typeof(Strings), Name = "ExplicitValue")]
		public T ExplicitValue
		{
			get { return _explicitValue; }
			set {
				if (Equals(value, _explicitValue)) return;
				_explicitValue = value;
				RaisePropertyChanged("ExplicitValue");
			}
		}

		public bool IsErrorPresent
		{
			get { return _isErrorPresent; }
			protected set
			{
				// A notification is raised only when the flag actually flips, so adding a second
				// error while one exists stays silent.
				if (value == _isErrorPresent) return;
				_isErrorPresent = value;
				RaisePropertyChanged("IsErrorPresent");
			}
		}

		[Browsable(false)]
		public virtual bool IsNullable {get {return false;}}

		[Display(ResourceType = typeof(Strings), Name = "IsUseExplicitValue")]
		public bool IsUseExplicitValue
		{
			get { return _isUseExplicitValue; }
			set {
				if (value.Equals(_isUseExplicitValue)) return;
				_isUseExplicitValue = value;
				RaisePropertyChanged("IsUseExplicitValue");
			}
		}

		protected Random Random
		{
			get { return _random; }
		}

        [Browsable(false)]
        public abstract Guid Id { get; }

		[Display(ResourceType = typeof(Strings), Name = "MaximumValue")]
		public abstract T MaxValue { get; set; }

		[Display(ResourceType = typeof(Strings), Name = "MinimumValue")]
        public abstract T MinValue { get; set; }

        /// <summary>
        /// Per-property error lookup that returns the stored message, or null when none is recorded
        /// for that name; the base Error returns null, so no whole-object error is reported.
        /// </summary>
        public virtual string this[string columnName]
		{
			get 
			{
				string error;
				return _errors.TryGetValue(columnName, out error) ? error : null; 
			}
		}

		#endregion

		public object GenerateOutput()
		{
			return GenerateTypeOutput();
		}

		/// <summary>
		/// Replaces the generator instead of reseeding it, so later draws through Random follow the
		/// sequence this seed fixes; the same seed with the same calls yields the same outputs.
		/// </summary>
		public void ApplySeed(int seed)
		{
			_random = new Random(seed);
		}

		protected void AddError(string propertyName, string errorMessage)
		{
			_errors[propertyName] = errorMessage;
			// Recomputed from the count, so the flag stays true while any other property still
			// holds an error.
			IsErrorPresent = _errors.Count > 0;
		}

		[System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Is event raiser.")]
		[NotifyPropertyChangedInvocator]
		protected virtual void RaisePropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
		{
			// With the CallerMemberName default, a setter calling this without arguments reports
			// its own name; subclasses pass null explicitly to notify every property.
			PropertyChanged.Raise(this, propertyName);
		}

		protected void RemoveError(string propertyName)
		{
			_errors.Remove(propertyName);
			IsErrorPresent = _errors.Count > 0;
		}

		protected virtual void ValidateMaxValue()
		{
			// Clears the previous result first, so a bound that has become valid loses its stale
			// error.
			RemoveError("MaxValue");
			// Comparer<T>.Default orders the typed values; e.g. MinValue 10 and MaxValue 5 compare
			// below zero and flag MaxValue.
			if (Comparer<T>.Default.Compare(MaxValue, MinValue) < 0)
			{
				AddError("MaxValue", Strings.MaxValueArgumentMessage);
			}
			// Column limits apply only when a column is attached and reports limited values.
			if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues) return;
			if (MaxValue is DateTime)
			{
				var value = MaxValue as DateTime?;
				if (Comparer<double>.Default.Compare(Convert.ToDouble(value.Value.Ticks), DataGenerationColumn.NumericMaxLimit) > 0)
				{
					AddError("MaxValue", Strings.MaxValueArgumentMessage);
				}
			}
			else
			{
				if (Comparer<double>.Default.Compare(Convert.ToDouble(MaxValue, CultureInfo.InvariantCulture), DataGenerationColumn.NumericMaxLimit) > 0)
				{
					AddError("MaxValue", Strings.MaxValueArgumentMessage);
				}
			}
		}

		/// <summary>
		/// Mirrors ValidateMaxValue: the lower bound is checked against MaxValue and, when the
		/// column is limited, flagged if it falls below NumericMinLimit.
		/// </summary>
		protected virtual void ValidateMinValue()
		{
			RemoveError("MinValue");
			if (Comparer<T>.Default.Compare(MinValue, MaxValue) > 0)
			{
				AddError("MinValue", Strings.MinValueArgumentMessage);
			}
			if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues) return;
			if (MinValue is DateTime)
			{
				var value = MinValue as DateTime?;
				if (Comparer<double>.Default.Compare(Convert.ToDouble(value.Value.Ticks), DataGenerationColumn.NumericMinLimit) < 0)
				{
					AddError("MinValue", Strings.MinValueArgumentMessage);
				}
			}
			else
			{
				if (Comparer<double>.Default.Compare(Convert.ToDouble(MinValue, CultureInfo.InvariantCulture), DataGenerationColumn.NumericMinLimit) < 0)
				{
					AddError("MinValue", Strings.MinValueArgumentMessage);
				}
			}
		}

		/// <summary>
		/// Both bounds are rechecked because changing one can make the other valid or invalid, e.g.
		/// raising MaxValue above MinValue clears an earlier MinValue error.
		/// </summary>
		protected virtual void ValidateValues()
		{
			ValidateMinValue();
			ValidateMaxValue();
		}

		#region Methods

		public abstract object Clone();

		public abstract void FromXElement(XElement element);

        public abstract void ApplyConstraintsFrom(IDataGenerationColumn column);

		public abstract T GenerateTypeOutput();

		public abstract XElement ToXElement();

		#endregion
	}
}
