using System;
using System.Collections.Generic;

namespace InputCaching
{
    /// <summary>
    /// Represents a time zone
    /// </summary>
    internal class ZoneRule : TransitionRule
    {
        private string _name;
        private TimeSpan _offset;
        private string _rule;
        private int _minYear;
        private int _maxYear;
        /// <summary>
        /// How the year range applies, kept exactly as read from the rule data.
        /// </summary>
        private ColumnType2 _yearKind;

        internal ZoneRule()
        {
        }

        public string Name
        {
            get { return _name; }
            internal set { _name = value; }
        }

        /// <summary>
        /// Standard offset from UTC.
        /// </summary>
        public TimeSpan StandardOffset
        {
            get { return _offset; }
            internal set { _offset = value; }
        }

        public string TypeOfRule
        {
            get { return _rule; }
            internal set { _rule = value; }
        }

        public int MinYear
        {
            get { return _minYear; }
            internal set { _minYear = value; }
        }

        public int MaxYear
        {
            get { return _maxYear; }
            internal set { _maxYear = value; }
        }

        public ColumnType2 YearType
        {
            get { return _yearKind; }
            internal set { _yearKind = value; }
        }
    }
    
    /// <summary>
    /// Represents a day rule
    /// </summary>
    internal struct DayRule
    {
        /// <summary>
        /// Selects how Number and Weekday combine to pick the transition day (see
        /// GetTransitionDate).
        /// </summary>
        private SortOrder _type;
        private DayOfWeek _firstWeekday;
        private int _dayOfMonth;

        /// <summary>
        /// Initializes a new instance of the <see cref="DayRule"/> structure.
        /// </summary>
        /// <param name="type">A <see cref="SortOrder"/> value</param>
        /// <param name="weekday">A <see cref="DayOfWeek"/> value</param>
        /// <param name="dayOfMonth">The day of the month.</param>
        public DayRule(SortOrder type, DayOfWeek weekday, int dayOfMonth)
        {
            // No validation is done here. Bad month/day values only fail later, when
            // GetTransitionDate builds a DateTime.
            _type = type;
            _firstWeekday = weekday;
            _dayOfMonth = dayOfMonth;
        }

        /// <summary>
        /// When the day occurs, as a <see cref="SortOrder"/> value.
        /// </summary>
        public SortOrder Kind
        {
            get { return _type; }
        }

        /// <summary>
        /// Day of month when the rule applies
        /// </summary>
        public int Number
        {
            get { return _dayOfMonth; }
        }

        /// <summary>
        /// The calendar day when the rule applies
        /// </summary>
        public DayOfWeek Weekday
        {
            get { return _firstWeekday; }
        }
    }

    /// <summary>
    /// Represents a zone rule.
    /// </summary>
    internal class TransitionRule
    {
        /// <summary>
        /// Cache of the transition date for each year. It is not synchronized, so concurrent calls
        /// on one instance can conflict.
        /// </summary>
        private readonly Dictionary<int, DateTime> _calcedDates;

        private DayRule _onRule;
        private int _inMonth;
        private TimeSpan _atTime;
        /// <summary>
        /// Stored but not used by GetTransitionDate, so At is always added as a plain clock time.
        /// </summary>
        private LoadOption _atKind;

        internal TransitionRule()
        {
            _calcedDates = new Dictionary<int, DateTime>();
        }

        /// <summary>
        /// The day rule
        /// </summary>
        public DayRule Day
        {
            get { return _onRule; }
            internal set { _onRule = value; }
        }

        /// <summary>
        /// Month when the rule occurs.
        /// </summary>
        public int Month
        {
            get { return _inMonth; }
            internal set { _inMonth = value; }
        }

        /// <summary>
        /// Time on the given day when the rule begins.
        /// </summary>
        public TimeSpan At
        {
            get { return _atTime; }
            internal set { _atTime = value; }
        }

        /// <summary>
        /// Represents how the time is to be interpreted.
        /// </summary>
        public LoadOption AtKind
        {
            get { return _atKind; }
            internal set { _atKind = value; }
        }

        /// <summary>
        /// Caclulates the rules start date, based on the rule and the year provided.
        /// </summary>
        /// <param name="year"></param>
        /// <returns></returns>
        public DateTime GetTransitionDate(int year)
        {
            if (_calcedDates.ContainsKey(year))
                return _calcedDates[year];

            var calcedDate = DateTime.MinValue;

            if (_onRule.Kind == SortOrder.Default)
            {
                // Throws if Number is not a valid day in this month.
                calcedDate = new DateTime(year, _inMonth, _onRule.Number, 0, 0, 0, DateTimeKind.Unspecified);
            }
            else if (_onRule.Kind == SortOrder.Descending)
            {
                if (_onRule.Number == -1)
                {
                    var fromDate = new DateTime(year, _inMonth, 1, 0, 0, 0, DateTimeKind.Unspecified);
                    fromDate = fromDate.AddMonths(1);
                    // Going to the 1st of the next month and back one day gives the month's last
                    // day, whatever its length.
                    var findDate = fromDate.AddDays(-1);

                    while (findDate.DayOfWeek != _onRule.Weekday)
                        findDate = findDate.AddDays(-1);

                    calcedDate = findDate;
                }
                else
                {
                    var fromDate = new DateTime(year, _inMonth, 1, 0, 0, 0, DateTimeKind.Unspecified);
                    fromDate = fromDate.AddMonths(1);
                    var findDate = fromDate.AddDays(-1);

                    while (findDate.Day > _onRule.Number ||
                           findDate.DayOfWeek != _onRule.Weekday)
                        findDate = findDate.AddDays(-1);

                    calcedDate = findDate;
                }
            }
            else
            {
                // The forward search may cross into the following month if no matching weekday is
                // left.
                var findDate = new DateTime(year, _inMonth, _onRule.Number, 0, 0, 0, DateTimeKind.Unspecified);

                while (findDate.DayOfWeek != _onRule.Weekday)
                    findDate = findDate.AddDays(1);

                calcedDate = findDate;
            }

            // MinValue is only kept if a branch failed to set a date; the time is added after
            // that.
            if (calcedDate != DateTime.MinValue)
                calcedDate = calcedDate.Add(_atTime);

            _calcedDates[year] = calcedDate;

            return calcedDate;
        }
    }
}
