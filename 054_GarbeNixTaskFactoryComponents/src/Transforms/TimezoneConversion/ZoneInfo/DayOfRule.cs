/*
 * Holds a day type, a day of the week and a day of the month, set only through the constructor and
 * exposed through read-only properties.
 */
namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion.ZoneInfo
{
    using System;

    internal struct DayOfRule
    {
        private TypeOfDay _dwork;
        private DayOfWeek _dweek;
        private int _dmonth;


        /// <summary>
        /// No range check: any int is stored as the day of month.
        /// </summary>
        public DayOfRule(TypeOfDay dayWork, DayOfWeek dayWeek, int dayMonth)
        {
            this._dwork = dayWork;
            this._dweek = dayWeek;
            this._dmonth = dayMonth;
        }
     

        public TypeOfDay DayWork => 
            this._dwork;

        public int DayOfMonth =>
            this._dmonth;

        public DayOfWeek DayWeek =>
            this._dweek;
    }
}
