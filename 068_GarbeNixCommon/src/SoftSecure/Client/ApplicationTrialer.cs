/*
 * Tracks evaluation trials in a persistent hidden store keyed by application code and version
 * year. GetTrial records a first-use time for an app and year, plus a shared last-use stamp, and
 * builds an evaluation LicenseDetails that shows the days left. It returns null when the trial has
 * run out or the stored stamp is ahead of the clock. AnyActiveTrialsFor scans the stored first-use
 * stamps to report whether any trial is still within a fourteen-day window.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.SoftSecure.Model;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.Common.SoftSecure.Client
{
  [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Trialer", Justification = "Is correct.")]
  public class ApplicationTrialer
  {
    #region Fields
    private const string _key = "STORE_KEY_PLACEHOLDER";
    private const string UsageKey = "USAGE_KEY_PLACEHOLDER";
    private const string Format = "DATE_FORMAT_PLACEHOLDER";
    private const int YearCount = 5;
    private const double TrialDurationDays = 14;
    private readonly PersistentHiddenStore _store = new PersistentHiddenStore(_key);
    private static readonly string[] _codes = new[] { "APP_CODE_1", "APP_CODE_2", "APP_CODE_3", "APP_CODE_4" };
    #endregion

    #region Construction
    public ApplicationTrialer()
    {
    }
    #endregion

    #region Properties
    public bool AnyActiveTrials
    {
      get { return AnyActiveTrialsFor(_codes); }
    }
    #endregion

    #region Methods
    public bool AnyActiveTrialsFor(IEnumerable<string> appCodes)
    {
      if (appCodes == null) throw new ArgumentNullException("appCodes");

      // For current year Y this gives Y, Y-1, Y-2, Y-3, Y-4 in that order, and year 1 is then
      // added as one more key suffix to check.
      var years = Enumerable.Range(DateTime.UtcNow.Year - 4, YearCount).Reverse().ToList();

      years.Add(1);

      foreach (var appCode in appCodes)
      foreach (var year in years)
      {
        string v, k = appCode + ".$" + year.ToString(CultureInfo.InvariantCulture);

        v = _store.Get(k);

        DateTime dt;

        // Missing, unparseable or expired entries are skipped. The window here is always 14 days,
        // whatever duration was passed to GetTrial.
        if (string.IsNullOrEmpty(v) || !DateTime.TryParseExact(v, Format, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt) || dt.AddDays(TrialDurationDays) <= DateTime.Now) continue;

        return true;
      }

      return false;
    }
    #endregion
    #region Methods
    public LicenseDetails GetTrial(string appCode, FileVersion version, TimeSpan duration)
    {
      if (version == null) throw new ArgumentNullException("version");

      LicenseDetails ld;

      try
      {
        string lcs;

        var year = version.Parts[0];
        var key = appCode + ".$" + year.ToString(CultureInfo.InvariantCulture);
        var initial = _store.Get(key);

        lcs = _store.Get(UsageKey);

        var now = DateTime.UtcNow;
        var s = now.ToString(Format, CultureInfo.InvariantCulture);

        // On first use the current UTC time becomes the last-use stamp.
        if (string.IsNullOrEmpty(lcs)) _store.Set(UsageKey, lcs = s);

        // On the first call for this app and year, local time is stored as the trial start. The
        // later checks compare it with DateTime.Now.
        if (string.IsNullOrEmpty(initial)) _store.Set(key, initial = (now = DateTime.Now).ToString(Format, CultureInfo.InvariantCulture));

        var lastts = DateTime.ParseExact(lcs, Format, CultureInfo.InvariantCulture);

        // This check runs before the stamp is refreshed, so a rejected call leaves the old stamp
        // in place.
        if (lastts > DateTime.UtcNow.Date)
        {
          return null;
        }

        _store.Set(UsageKey, s);
        var its = DateTime.ParseExact(initial, Format, CultureInfo.InvariantCulture);

        var ets = its + duration;

        if (ets < DateTime.Now)
        {
          return null;
        }

        // A stored start time in the future makes the remaining span longer than duration, and
        // that is refused as well.
        if (ets - DateTime.Now > duration)
        {
          return null;
        }

        // Counts whole calendar days, so a trial ending tomorrow at any hour gives 1 and picks the
        // singular resource string.
        var l = (int) (ets.Date - DateTime.Now.Date).TotalDays;

        var f = l == 1 ? Resources.LicenseDays : Resources.LicensesDays;

        var dts = string.Format(CultureInfo.CurrentCulture, f, l);

        ld = new LicenseDetails(its, new Organization(Resources.EvaluationOrganization), new AppLicense(appCode, string.Empty, dts, FileVersion.MaxValue), string.Empty, true, ets, ets);
      }
      catch
      {
        // Any failure, such as a stored value that does not parse, yields null rather than an
        // exception.
        ld = null;
      }

      return ld;
    }
    #endregion
  }
}
