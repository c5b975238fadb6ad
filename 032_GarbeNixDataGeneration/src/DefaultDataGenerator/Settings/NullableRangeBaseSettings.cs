/*
 * Adds null handling on top of RangeBaseSettings: an IsIncludeNullValues switch that starts on,
 * IsNullable fixed at true, and bound checks that skip a null bound. Each check clears its
 * previous error first and then flags a bound that crosses the other bound or lies past the
 * attached column's numeric limit when that column is limited.
 */
namespace GarbeNix.DataGeneration.DefaultDataGenerator.Settings
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.ComponentModel.DataAnnotations;
    using System.Globalization;
    using DataGeneration.Properties;

    #endregion

    public abstract class NullableRangeBaseSettings<T> : RangeBaseSettings<T>
    {
        private bool _isIncludeNullValues;

        protected NullableRangeBaseSettings()
        {
            _isIncludeNullValues = true;
        }

        [Display(ResourceType = typeof (Strings), Name = "IsIncludeNullValues")]
        public bool IsIncludeNullValues
        {
            get { return _isIncludeNullValues; }
            set
            {
                // Only a real change raises the notification, and it names this property alone,
                // unlike the bound setters in the derived classes, which pass null.
                if (value.Equals(_isIncludeNullValues))
                    return;

                _isIncludeNullValues = value;

                RaisePropertyChanged("IsIncludeNullValues");
            }
        }

        [Browsable(false)]
        public override bool IsNullable
        {
            get { return true; }
        }

        protected override void ValidateMaxValue()
        {
            // Clearing first means an error from an earlier value does not stay once the value is
            // corrected.
            RemoveError("MaxValue");

            // object.Equals sees a null nullable bound as null, so an unset maximum means no limit
            // and no error.
            if (Equals(MaxValue, null))
                return;

            // Example: MaxValue 10 with MinValue 20 compares below zero and is flagged; a null
            // MinValue skips this check.
            if (!Equals(MinValue, null) && (Comparer<T>.Default.Compare(MaxValue, MinValue) < 0))
                AddError("MaxValue", Strings.MaxValueArgumentMessage);

            if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues)
                return;

            // A DateTime bound is compared by its tick count as a double, so the column limit is
            // read as ticks for it; other types are converted to double with the invariant
            // culture.
            if (MaxValue is DateTime)
            {
                var dateMax = MaxValue as DateTime?;
                if (Comparer<double>.Default.Compare(Convert.ToDouble(dateMax.Value.Ticks), DataGenerationColumn.NumericMaxLimit) > 0)
                    AddError("MaxValue", Strings.MaxValueArgumentMessage);
            }
            else
            {
                if (Comparer<double>.Default.Compare(Convert.ToDouble(MaxValue, CultureInfo.InvariantCulture), DataGenerationColumn.NumericMaxLimit) > 0)
                    AddError("MaxValue", Strings.MaxValueArgumentMessage);
            }
        }

        /// <summary>
        /// Mirrors ValidateMaxValue: a null minimum passes, and one above MaxValue or below the
        /// column's NumericMinLimit is flagged, e.g. MinValue -5 against a limit of 0.
        /// </summary>
        protected override void ValidateMinValue()
        {
            RemoveError("MinValue");

            if (Equals(MinValue, null))
                return;

            if (!Equals(MaxValue, null) && Comparer<T>.Default.Compare(MinValue, MaxValue) > 0)
                AddError("MinValue", Strings.MinValueArgumentMessage);

            if (DataGenerationColumn == null || !DataGenerationColumn.IsLimitedValues)
                return;

            if (MinValue is DateTime)
            {
                var dateMin = MinValue as DateTime?;
                if (Comparer<double>.Default.Compare(Convert.ToDouble(dateMin.Value.Ticks), DataGenerationColumn.NumericMinLimit) < 0)
                    AddError("MinValue", Strings.MinValueArgumentMessage);
            }
            else
            {
                if (Comparer<double>.Default.Compare(Convert.ToDouble(MinValue, CultureInfo.InvariantCulture), DataGenerationColumn.NumericMinLimit) < 0)
                    AddError("MinValue", Strings.MinValueArgumentMessage);
            }
        }
    }
}
