/*
 * Extends TransitionRule with a Year that only code in the same assembly can set.
 */
namespace InputCaching
{
    internal class DateSpec : TransitionRule
    {
        private int _year;

        internal DateSpec()
        {
        }

        public int Year
        {
            get { return _year; }
            internal set { _year = value; }
        }
    }
}
