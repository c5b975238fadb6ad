/*
 * Tracks runtimes for several concurrent instances, each keyed by a Guid. RegisterStart stores a
 * UTC start time, and RegisterEnd reports the elapsed seconds to the base class through
 * ApplyRuntime. GetRunData and ParseRunData save and restore the starts that have not yet ended.
 */
namespace GarbeNix.UI.Extensibility.Reporting
{
    using System;
    using System.Collections.Generic;
    using System.Xml.Linq;

    using GarbeNix.Common.Helper;

    public class MultipleInstanceUsageCatalog : UsageCatalog
    {
        #region Fields
        private readonly Dictionary<Guid, DateTime> _startTimes = new Dictionary<Guid, DateTime>();
        #endregion

        #region Public Methods
        public void RegisterEnd(Guid key)
        {
            DateTime startTime;
            if (_startTimes.TryGetValue(key, out startTime))
            {
                // An end with no matching start is ignored. The elapsed time is in seconds: a
                // start at 10:00:00 and an end at 10:00:30 apply 30.0.
                ApplyRuntime((DateTime.UtcNow - startTime).TotalSeconds);
                _startTimes.Remove(key);
            }
        }

        /// <summary>
        /// Starting an instance that is already running overwrites its start time, so the earlier
        /// start is never counted.
        /// </summary>
        public void RegisterStart(Guid key)
        {
            _startTimes[key] = DateTime.UtcNow;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Returns null when no instance is running. Otherwise there is one "StartTime" element per
        /// running instance.
        /// </summary>
        protected override XElement GetRunData()
        {
            if (_startTimes.Count == 0)
            {
                return null;
            }

            var element = new XElement("RunData");
            foreach (var kvp in _startTimes)
            {
                element.Add(new XElement("StartTime", kvp.Key.ToXAttribute("key"), kvp.Value.ToXAttribute("value")));
            }

            return element;
        }

        /// <summary>
        /// Loaded starts are merged into the existing dictionary, not substituted for it. A child
        /// is added only if both its "key" and its "value" parse.
        /// </summary>
        protected override void ParseRunData(XElement element)
        {
            if (element == null)
            {
                return;
            }

            var child = element.Elements();
            foreach (var e in child)
            {
                Guid key = Guid.Empty;
                DateTime value = DateTime.MinValue;
                if (e.ParseChildAttribute("key", XAttributeParsers.Guid(x => key = x))
                    && e.ParseChildAttribute("value", XAttributeParsers.DateTime(x => value = x)))
                {
                    _startTimes[key] = value;
                }
            }
        }
        #endregion
    }
}
