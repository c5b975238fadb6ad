/*
 * Tracks the runtime of one instance through a single nullable start time. The elapsed seconds
 * between RegisterStart and RegisterEnd go to the base class through ApplyRuntime. GetRunData and
 * ParseRunData persist a start that has not yet ended.
 */
namespace GarbeNix.UI.Extensibility.Reporting
{
    using System;
    using System.Xml.Linq;

    using GarbeNix.Common.Helper;

    public class SingleInstanceUsageCatalog : UsageCatalog
    {
        #region Fields
        private DateTime? _startTime;
        #endregion

        #region Methods
        public void RegisterEnd()
        {
            // _startTime is cleared here, so each further call adds nothing until the next
            // start.
            if (_startTime != null)
            {
                ApplyRuntime((DateTime.UtcNow - _startTime.Value).TotalSeconds);
                _startTime = null;
            }
        }

        /// <summary>
        /// Calling this again before RegisterEnd replaces the pending start, so only the latest
        /// start is measured.
        /// </summary>
        public void RegisterStart()
        {
            _startTime = DateTime.UtcNow;
        }
        #endregion

        /// <summary>
        /// Returns null when no run is pending. Otherwise it returns a "RunData" element with a
        /// "startTime" attribute.
        /// </summary>
        protected override XElement GetRunData()
        {
            if (_startTime == null)
            {
                return null;
            }

            return new XElement("RunData", _startTime.Value.ToXAttribute("startTime"));
        }

        protected override void ParseRunData(XElement element)
        {
            if (element == null)
            {
                return;
            }

            var startTime = DateTime.MinValue;
            // If "startTime" is missing or fails to parse, _startTime keeps its current value.
            if (element.ParseChildAttribute("startTime", XAttributeParsers.DateTime(x => startTime = x)))
            {
                _startTime = startTime;
            }
        }
    }
}
