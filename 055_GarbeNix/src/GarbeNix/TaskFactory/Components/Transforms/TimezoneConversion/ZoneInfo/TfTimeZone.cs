/*
 * Converts DateTime values between UTC and local wall time for one zone, and formats values with
 * that zone's offset and abbreviation. The zone is described by a list of zone entries, each tied
 * to a named rule set looked up in TfTimeZoneInfo.zoneRules. ToLocalTime and ToUniversalTime first
 * build a sorted list of transitions for the value's calendar year in UpdateZoneShifts, once per
 * year, and take the offsets from the first transition after the value. When that list yields
 * nothing they fall back to GetInfoForPoint, which finds the entry covering the instant and asks
 * FindBestRule for the rule in force. Both paths use GetMinimalOffset to learn the saving in force
 * just before a rule fires. The per-year cache is shared between threads and guarded by locking on
 * the dictionary itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using InputCaching;

namespace GarbeNix.TaskFactory.Components.Transforms.TimezoneConversion.ZoneInfo
{
    public sealed class TfTimeZone
    {
        /// <summary>
        /// Every lookup here walks this list from last to first, so when entries overlap, the one
        /// later in the list wins.
        /// </summary>
        private List<ZoneEntry> zoneRuleslist = new List<ZoneEntry>();

        /// <summary>
        /// Keeps the pre-generated zone shifts for years, to speed up ToUniversalTime/ToLocalTime
        /// </summary>
        private Dictionary<int, List<ZoneTransition>> shiftsByYear = new Dictionary<int, List<ZoneTransition>>();

        private string _Name;
        /// <summary>
        /// Name of the time zone
        /// </summary>
        public string Name
        {
            get { return _Name; }
            internal set { this._Name = value; }
        }

        /// <summary>
        /// File, where time zone info is
        /// </summary>
        private string _Filename;
        public string Filename
        {
            get { return _Filename; }
            internal set { this._Filename = value; }
        }

        /// <summary>
        /// Coordinates of the time zone
        /// </summary>
        private string _Coordinates;
        public string Coordinates
        {
            get { return _Coordinates; }
            internal set { this._Coordinates = value; }
        }
        /// <summary>
        /// Description of the time zone
        /// </summary>
        private string _Comment;
        public string Comment
        {
            get { return _Comment; }
            internal set { this._Comment = value; }
        }


        /// <summary>
        /// Gets the line number in definition file of the time zone
        /// </summary>

        private int _LineNumber;
        public int LineNumber
        {
            get { return _LineNumber; }
            internal set { this._LineNumber = value; }
        }


        /// <summary>
        /// Gets the zone entries of the time zone
        /// </summary>
        internal List<ZoneEntry> Entries
        {
            // Returns the live list rather than a copy. Years already cached in shiftsByYear are
            // not rebuilt when entries change through it.
            get { return this.zoneRuleslist; }
        }




        /// <summary>
        /// Internal constructor
        /// </summary>
        internal TfTimeZone()
        {

        }


        /// <summary>
        /// Fills shiftsByYear for one year at most once; later calls for the same year return at
        /// once, and nothing here ever clears the cache.
        /// </summary>
        private void UpdateZoneShifts(int year)
        {
            // The dictionary itself is the lock object, and the readers in ConvertToLocal and
            // ConvertToUtc take the same lock.
            lock (shiftsByYear)
            {
                if (!shiftsByYear.ContainsKey(year))
                {
                    // Keyed by UTC instant, so a transition produced twice (from neighbouring
                    // years or from two entries) is kept once, and the first one added wins.
                    var zoneShifts = new Dictionary<DateTime, ZoneTransition>();
                    // The empty list is stored before it is filled. The callers read the entry
                    // under this lock and only after this method has returned.
                    shiftsByYear.Add(year, new List<ZoneTransition>());
                    // Entries are walked from last to first, so when two entries yield the same
                    // UTC instant, the later entry's transition is the one kept.
                    for (int i = zoneRuleslist.Count - 1; i >= 0; --i)
                    {
                        var zoneRule = zoneRuleslist[i];
                        // An entry is skipped only when its range lies outside the year both by
                        // UTC year and by local year. This keeps an entry whose boundary falls in
                        // different years in the two bases, such as one ending 31 Dec 23:00 UTC
                        // that is already 1 Jan locally.
                        if (zoneRule.StartZoneRuleDate.UtcStart.Year > year || zoneRule.EndZoneRuleDate.UtcStart.Year < year)
                        {
                            if (zoneRule.StartZoneRuleDate.GetLocalDateTime().Year > year)
                                continue;
                            if (zoneRule.EndZoneRuleDate.GetLocalDateTime().Year < year)
                                continue;
                        }
                        // An entry with no known rule set adds no rule transitions here; only its
                        // end boundary can enter the list, in the second pass.
                        if (TfTimeZoneInfo.zoneRules.ContainsKey(zoneRule.RuleName))
                        {
                            var rules = TfTimeZoneInfo.zoneRules[zoneRule.RuleName];

                            foreach (var rule in rules)
                            {
                                // The years on either side are generated too. The list for a year
                                // therefore also holds the next year's first transition, so a
                                // value in late December can still find a following transition.
                                for (int ruleYear = year - 1; ruleYear <= year + 1; ++ruleYear)
                                {
                                    if (rule.MinYear <= ruleYear && rule.MaxYear >= ruleYear && TimeRules.IsYearOfType(ruleYear, rule.YearType))
                                    {
                                        // The saving in force before this rule fires is needed to
                                        // place its moment in both UTC and local time.
                                        var offset = GetMinimalOffset(ruleYear, rules, rule, zoneRule.StartZoneRuleDate, zoneRule.GmtOffset);
                                        var gmt = TimeRules.CreateDateTime(rule, ruleYear, zoneRule.GmtOffset, offset, DateTimeKind.Utc);
                                        var local = TimeRules.CreateDateTime(rule, ruleYear, zoneRule.GmtOffset, offset, DateTimeKind.Local);
                                        var item = new ZoneTransition(gmt, local, zoneRule.GmtOffset, offset);
                                        // Only occurrences inside the entry's half-open range,
                                        // start included and end excluded, are kept.
                                        if (ZoneTransition.IsGreaterOrEqual(item, zoneRule.StartZoneRuleDate))
                                        {
                                            if (ZoneTransition.IsLessThan(item, zoneRule.EndZoneRuleDate))
                                            {
                                                if (!zoneShifts.ContainsKey(item.UtcStart))
                                                {
                                                    zoneShifts.Add(item.UtcStart, item);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // The second pass adds each entry's end boundary whose UTC or local year is
                    // this year, because the offset changes there even when no rule fires. An
                    // instant already taken by a rule transition is not replaced.
                    for (int i = zoneRuleslist.Count - 1; i >= 0; --i)
                    {
                        var zoneRule = zoneRuleslist[i];
                        if (zoneRule.EndZoneRuleDate.UtcStart.Year == year || zoneRule.EndZoneRuleDate.GetLocalDateTime().Year == year)
                        {
                            if (!zoneShifts.ContainsKey(zoneRule.EndZoneRuleDate.UtcStart))
                                zoneShifts.Add(zoneRule.EndZoneRuleDate.UtcStart, zoneRule.EndZoneRuleDate);
                        }
                    }
                    // Sorted by UTC start, so the converters can stop at the first transition
                    // lying after the value.
                    shiftsByYear[year].AddRange(zoneShifts.Values.OrderBy(x => x.UtcStart));
                }
            }
        }


        /// <summary>
        /// Gets the local time for given utc time using this geographic time zone rules.
        /// </summary>
        public DateTime ToLocalTime(DateTime datetime)
        {
            return ConvertToLocal(datetime, true);
        }

        /// <summary>
        /// Gets the local time for given utc time using this geographic time zone rules.
        /// </summary>
        internal DateTime ConvertToLocal(DateTime datetime, bool allowPreGenerated)
        {
            if (datetime.Kind == DateTimeKind.Unspecified)
                throw new ArgumentException("Unspecified date time kind", "datetime");

            // A value already marked Local is returned unchanged, with no check against this zone.
            if (datetime.Kind == DateTimeKind.Local)
                return datetime;

            // When allowPreGenerated is false, the cache is bypassed and every call goes through
            // GetInfoForPoint.
            if (allowPreGenerated)
            {
                UpdateZoneShifts(datetime.Year);
                List<ZoneTransition> list;
                // UpdateZoneShifts has just made sure the key exists, so this indexer finds it.
                lock (shiftsByYear) { list = shiftsByYear[datetime.Year]; }
                if (list.Count() > 0)
                {
                    foreach (var item in list)
                    {
                        // Only Utc values reach this loop, so each transition is compared by
                        // UtcStart. The first transition starting after the value supplies the
                        // GmtOffset and RuleOffset used for the result.
                        if (datetime < item.UtcStart && datetime.Kind == DateTimeKind.Utc || datetime < item.GetLocalDateTime() && datetime.Kind == DateTimeKind.Local)
                        {
                            return TimeRules.CreateDateTime(datetime, item.GmtOffset, item.RuleOffset, DateTimeKind.Local);
                        }
                    }
                }
            }

            // Reached when caching is off, the year's list is empty, or the value lies after every
            // cached transition.
            var p = GetInfoForPoint(datetime);
            var offs = p.Rule.GmtOffset;
            // Local time is UTC plus the entry's base offset plus the rule's saving. For example,
            // 12:00 UTC with GmtOffset +1h and StandardOffset +1h gives 14:00.
            var dt = datetime.Add(offs + p.StandardOffset);
            // Rebuilt from its parts, so milliseconds and smaller ticks are dropped and the kind
            // becomes Local.
            return new DateTime(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second, DateTimeKind.Local);
        }


        /// <summary>
        /// Gets the utc time for local time using this geographic time zone rules.
        /// </summary>
        public DateTime ToUniversalTime(DateTime datetime)
        {
            return ConvertToUtc(datetime, true);
        }

        /// <summary>
        /// Gets the utc time for local time using this geographic time zone rules.
        /// </summary>
        internal DateTime ConvertToUtc(DateTime datetime, bool allowPreGeneratedTimes)
        {
            if (datetime.Kind == DateTimeKind.Unspecified)
                throw new ArgumentException("Unspecified date time kind", "datetime");

            // A value already marked Utc is returned unchanged.
            if (datetime.Kind == DateTimeKind.Utc)
                return datetime;

            if (allowPreGeneratedTimes)
            {
                UpdateZoneShifts(datetime.Year);
                List<ZoneTransition> list;
                lock (shiftsByYear) { list = shiftsByYear[datetime.Year]; }
                if (list.Count() > 0)
                {
                    foreach (var item in list)
                    {
                        // Only Local values reach this loop, so each transition is compared by its
                        // local start time.
                        if (datetime.Kind == DateTimeKind.Utc && datetime < item.UtcStart || datetime.Kind == DateTimeKind.Local && datetime < item.GetLocalDateTime())
                        {
                            var dt = TimeRules.CreateDateTime(datetime, item.GmtOffset, item.RuleOffset, DateTimeKind.Utc);
                            return dt;
                        }
                    }
                }
            }

            // GetInfoForPoint receives a Local value here, so it matches entries by their local
            // start and end times.
            var p = GetInfoForPoint(datetime);
            var offs = p.Rule.GmtOffset;
            // This reverses ConvertToLocal: 14:00 local with GmtOffset +1h and StandardOffset +1h
            // gives 12:00 UTC.
            var dt2 = datetime.Add(-offs);
            dt2 = dt2.Add(-p.StandardOffset);
            // Unlike ConvertToLocal, milliseconds are kept; only ticks below a millisecond are
            // dropped.
            return new DateTime(dt2.Year, dt2.Month, dt2.Day, dt2.Hour, dt2.Minute, dt2.Second, dt2.Millisecond, DateTimeKind.Utc);
        }

        /// <summary>
        /// Converts a date to a time as string using a specific format
        /// </summary>
        /// <param name="format"></param>
        /// <param name="datetime"></param>
        /// <returns>Formatted time zone string</returns>
        public string ToString(string format, DateTime datetime)
        {
            // An Unspecified value is formatted directly, with no zone offset applied.
            if (datetime.Kind == DateTimeKind.Unspecified)
            {
                return datetime.ToString(format);
            }
            else
            {
                // The round-trip pattern is expanded into its custom form so that its K is
                // replaced with this zone's offset below.
                if (format == "o" || format == "O")
                {
                    format = "yyyy'-'MM'-'dd'T'HH':'mm':'ss'.'fffffffK";
                }
                else if (format == "u")
                {
                    // The sortable pattern ends in a quoted literal Z and has no K, so it takes
                    // the plain path below.
                    format = "yyyy'-'MM'-'dd HH':'mm':'ss'Z'";
                }
                else if (format == "U" && datetime.Kind == DateTimeKind.Local)
                {
                    // Converting with this zone's rules first means the standard U pattern
                    // receives a value that is already UTC.
                    datetime = ToUniversalTime(datetime);
                }

                if (format.Contains("K") || format.Contains("zzz") || format.Contains("#F"))
                {
                    // The offset is looked up for the value's own kind, UTC or local.
                    var info = GetInfoForPoint(datetime);
                    TimeSpan offset = info.Rule.GmtOffset + info.StandardOffset;
                    // The sign is added separately from the absolute parts. For an offset of
                    // -5:30, Hours -5 and Minutes -30 give "05:30", which becomes "-05:30".
                    string hhmm = string.Format("{0:00}:{1:00}", Math.Abs(offset.Hours), Math.Abs(offset.Minutes));
                    hhmm = (offset >= TimeSpan.Zero ? "+" : "-") + hhmm;
                    if (datetime.Kind == DateTimeKind.Utc)
                    {
                        // UTC values show Z in place of a numeric offset.
                        format = format.Replace("K", "Z").Replace("zzz", "Z");
                    }
                    else
                    {
                        format = format.Replace("K", hhmm).Replace("zzz", hhmm);
                    }
                    // #F becomes a quoted literal built from the entry's Format, with %s replaced
                    // by the abbreviation and "-" treated as none. The quotes stop the text from
                    // being read as format specifiers.
                    format = format.Replace("#F", "'" + string.Format(info.Rule.Format.Replace("%s", "{0}"), info.Abbreviation == "-" ? "" : info.Abbreviation) + "'");
                    return datetime.ToString(format);
                }
                return datetime.ToString(format);
            }
        }

        /// <summary>
        /// Gets all the necessary data about this particular point in time
        /// </summary>
        private ZoneLookupResult GetInfoForPoint(DateTime point)
        {
            if (point.Kind == DateTimeKind.Unspecified)
                throw new ArgumentException("Unspecified date time kind", "point");

            // These defaults are what is returned when no entry contains the point: no entry and a
            // zero saving.
            var result = new ZoneLookupResult();
            result.StandardOffset = TimeSpan.Zero;
            // Holds the saving at the entry's start, used when the rule set has no rule that
            // applies.
            TimeSpan result2 = TimeSpan.Zero;

            bool toUtc = point.Kind == DateTimeKind.Utc;

            // Describes the point as if it were a rule date, so FindBestRule can place it in time
            // with the same CreateDateTime call it uses for rules.
            var atRule = new DateSpec();
            atRule.Year = point.Year;
            atRule.At = point.TimeOfDay;
            atRule.AtKind = toUtc ? LoadOption.Utc : LoadOption.Local;
            atRule.Month = point.Month;
            atRule.Day = new DayRule(SortOrder.Default, point.DayOfWeek, point.Day);

            // The first entry, counting from the end, whose range contains the point is used.
            for (int idx = zoneRuleslist.Count - 1; idx >= 0; --idx)
            {
                var zoneRule = zoneRuleslist[idx];

                // Start and end are compared in the point's own basis, UTC or local.
                DateTime start = toUtc ? zoneRule.StartZoneRuleDate.UtcStart : zoneRule.StartZoneRuleDate.GetLocalDateTime();
                if (point >= start)
                {
                    DateTime end = toUtc ? zoneRule.EndZoneRuleDate.UtcStart : zoneRule.EndZoneRuleDate.GetLocalDateTime();
                    if (point < end)
                    {
                        result2 = zoneRule.StartZoneRuleDate.RuleOffset;

                        if (TfTimeZoneInfo.zoneRules.ContainsKey(zoneRule.RuleName))
                        {
                            var rule = FindBestRule(TfTimeZoneInfo.zoneRules[zoneRule.RuleName], atRule, zoneRule.StartZoneRuleDate, zoneRule.GmtOffset);

                            result.Rule = zoneRule;
                            // If no rule in the set has fired within this entry yet, the entry's
                            // starting saving stays in force.
                            result.StandardOffset = rule == null ? result2 : rule.StandardOffset;
                            result.Abbreviation = rule == null ? string.Empty : rule.TypeOfRule;
                        }
                        else
                        {
                            result.Rule = zoneRule;
                            // Without a rule set, the entry's fixed saving applies and
                            // Abbreviation is left unset.
                            result.StandardOffset = zoneRule.StandardOffset;
                        }
                        break;
                    }
                }
            }
            return result;
        }
        #region TimeZone logic basic

        /// <summary>
        /// Gets the last-applying transition backwards from a given point in time, for a given
        /// transition year and offset.
        /// Basics are: 
        /// 1. most correct applying is found by minimal positive time, in backwards order from IN TO the point of interest
        /// 2. all conditions (if defined in rule) are applied: month, day, dayofweek, time.. 
        /// </summary>
        internal static ZoneRule FindBestRule(List<ZoneRule> rules, DateSpec point, ZoneTransition start, TimeSpan offset)
        {
            // Stays null if no occurrence of any rule lies between the entry start and the point.
            ZoneRule rule = null;

            TimeSpan minimalFound = TimeSpan.MaxValue;
            DateTimeKind kind = point.AtKind == LoadOption.Local ? DateTimeKind.Local : DateTimeKind.Utc;
            DateTime startPoint = kind == DateTimeKind.Local ? start.GetLocalDateTime() : start.UtcStart;
            // The point is placed in time in its own basis with zero saving; rule occurrences are
            // measured back from it.
            DateTime origin = TimeRules.CreateDateTime(point, point.Year, offset, TimeSpan.Zero, kind);
            // The year of the best occurrence so far. A rule ending before that year can only fire
            // earlier than that occurrence, so it cannot be nearer.
            int foundYear = -1;

            int maxYear = 0;
            for (int idx = rules.Count - 1; idx >= 0; --idx)
            {
                var candidate = rules[idx];
                if (candidate.MaxYear < foundYear)
                    continue;
                // A January rule taking effect next year in the other time basis can land in this
                // December in the point's basis, so that year is tried.
                if (candidate.MinYear == point.Year + 1 && candidate.Month == 1 && point.Month == 12 && candidate.AtKind != point.AtKind)
                {
                    maxYear = candidate.MinYear;
                }
                else
                {
                    if (candidate.MinYear > point.Year)
                        continue;
                    maxYear = Math.Min(candidate.MaxYear, point.Year);

                    // The same December/January case, for a rule that is still running after the
                    // point's year.
                    if (maxYear == point.Year && maxYear < candidate.MaxYear)
                    {
                        if (point.AtKind != candidate.AtKind)
                        {
                            if (candidate.Month == 1)
                            {
                                if (point.Month == 12)
                                    maxYear++;
                            }
                        }
                    }
                    // If the rule's date in the point's year falls after the point, its latest
                    // occurrence is a year earlier. For a point on 15 July 2020, an October rule
                    // starts from 2019 and a March rule from 2020. Days are compared only when
                    // both are fixed day numbers.
                    if (maxYear == point.Year &&
                        candidate.AtKind == point.AtKind && (candidate.Month > point.Month ||
                                                             (candidate.Month == point.Month &&
                                                              candidate.Day.Kind == SortOrder.Default &&
                                                              point.Day.Kind == SortOrder.Default &&
                                                              candidate.Day.Number > point.Day.Number)))
                    {
                        // A rule starting in this year has no earlier occurrence to fall back to,
                        // so it is skipped.
                        if (maxYear <= candidate.MinYear)
                            continue;
                        maxYear--;
                    }
                }

                for (int maxCandidateYear = maxYear; maxCandidateYear >= candidate.MinYear; --maxCandidateYear)
                {
                    if (!TimeRules.IsYearOfType(maxCandidateYear, candidate.YearType))
                        continue;

                    DateTime res;
                    // When the rule's time basis differs from the point's, the saving in force
                    // before it fires is needed to convert its moment.
                    if ((candidate.AtKind == LoadOption.Local && kind == DateTimeKind.Utc) || (candidate.AtKind != LoadOption.Local && kind == DateTimeKind.Local))
                    {
                        TimeSpan itemOffset = GetMinimalOffset(maxCandidateYear, rules, candidate, start, offset);
                        res = TimeRules.CreateDateTime(candidate, maxCandidateYear, offset, itemOffset, kind);
                    }
                    else
                    {
                        res = TimeRules.CreateDateTime(candidate, maxCandidateYear, offset, TimeSpan.Zero, kind);
                    }
                    // An occurrence after the point sends the search to the year before, unless it
                    // is the rule's first year.
                    if (res > origin && res.Year > candidate.MinYear)
                        continue;
                    // An occurrence before the entry start stops the search, since earlier years
                    // only lie further back.
                    if (res < startPoint)
                        break;
                    if (origin < res)
                        break;
                    // In the 15 July example, the March 2020 occurrence is about four months back
                    // and the October 2019 one about nine. The nine-month gap fails the next test,
                    // so March is kept.
                    var current = origin - res;
                    // On a tie, the rule found first is kept, which is the one later in the list.
                    if (minimalFound <= current)
                        break;
                    rule = candidate;
                    minimalFound = current;
                    foundYear = res.Year;
                    // Only each rule's latest qualifying occurrence is weighed.
                    break;
                }
            }
            return rule;
        }


        /// <summary>
        /// Returns the saving in force just before rule origin fires in yearOfOrigin. Among the
        /// other rules, the one whose latest occurrence at or before that moment is nearest
        /// supplies its StandardOffset. If there is none, the RuleOffset at referringTo is
        /// returned.
        /// </summary>
        private static TimeSpan GetMinimalOffset(int yearOfOrigin, List<ZoneRule> rules, ZoneRule origin, ZoneTransition referringTo, TimeSpan offset)
        {
            int minimalQueried = -1;
            TimeSpan minimalFound = TimeSpan.MaxValue;
            var result = referringTo.RuleOffset;
            int maxYear = 0;

            for (int i = rules.Count - 1; i >= 0; --i)
            {
                var item = rules[i];
                // The rule itself is left out, since what is wanted is whatever preceded it.
                if (ReferenceEquals(item, origin))
                    continue;
                if (item.MinYear > yearOfOrigin)
                    continue;
                // An occurrence in a year earlier than the best found cannot be nearer, as in
                // FindBestRule.
                if (item.MaxYear < minimalQueried)
                    continue;

                maxYear = Math.Min(item.MaxYear, yearOfOrigin);
                // The same step back a year as in FindBestRule, when this rule's date falls later
                // in the year than origin's.
                if (maxYear == yearOfOrigin && item.AtKind == origin.AtKind && (item.Month > origin.Month || (item.Month == origin.Month && item.Day.Kind == SortOrder.Default && origin.Day.Kind == SortOrder.Default && item.Day.Number > origin.Day.Number)))
                {
                    if (maxYear <= item.MinYear)
                        continue;
                    maxYear--;
                }

                for (int candidateYear = maxYear; candidateYear >= item.MinYear; --candidateYear)
                {
                    if (!TimeRules.IsYearOfType(candidateYear, item.YearType))
                        continue;

                    DateTime dt;
                    DateTime tempRule;
                    if (item.AtKind == LoadOption.Local)
                    {
                        dt = TimeRules.CreateDateTime(item, candidateYear, offset, TimeSpan.Zero, DateTimeKind.Local);
                        // Occurrences before the entry start end the search for this rule.
                        if (referringTo.GetLocalDateTime() > dt)
                            break;
                        // Origin's moment is computed in this rule's basis and with this rule's
                        // saving, so the two moments are compared like for like.
                        tempRule = TimeRules.CreateDateTime(origin, yearOfOrigin, offset, item.StandardOffset, DateTimeKind.Local);
                    }
                    else
                    {
                        dt = TimeRules.CreateDateTime(item, candidateYear, offset, TimeSpan.Zero, DateTimeKind.Utc);
                        if (referringTo.UtcStart > dt)
                            break;
                        tempRule = TimeRules.CreateDateTime(origin, yearOfOrigin, offset, item.StandardOffset, DateTimeKind.Utc);
                    }
                    // An occurrence after origin's moment sends the search to the year before.
                    if (dt > tempRule)
                        continue;

                    var difference = tempRule - dt;
                    // On a tie, the rule found first is kept, which is the one later in the list.
                    if (minimalFound <= difference)
                        break;
                    result = item.StandardOffset;
                    minimalFound = difference;
                    minimalQueried = dt.Year;
                    break;
                }
            }
            return result;
        }

        #endregion

        /// <summary>
        /// Rule and Abbreviation keep their defaults when no entry covers the point; Abbreviation
        /// also stays unset for entries without a rule set.
        /// </summary>
        private struct ZoneLookupResult
        {
            public ZoneEntry Rule;
            public TimeSpan StandardOffset;
            public string Abbreviation;
        }
    }
}
