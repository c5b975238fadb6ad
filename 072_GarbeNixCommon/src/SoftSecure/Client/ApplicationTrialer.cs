using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using Licensing;
using GarbeNix.Common.SoftSecure.Model;
using GarbeNix.Common.Wrappers;
using StaticTextAccessor = Licensing.TrialMessages;

namespace GarbeNix.Common.SoftSecure.Client
{
  [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Trialer", Justification = "Is correct.")]
  public class ApplicationTrialer
  {
    private readonly PersistentHiddenStore phs = new PersistentHiddenStore("GarbeNix.SoftSecure.Client.ApplicationTrialer");

    [System.ComponentModel.Localizable(false)]
    private static readonly string[] DefaultCheckedAppCodes = new[] { "BIX", "DOCX", "TF", "DBAX" };
    public bool AnyActiveTrials
    {
      get { return AnyActiveTrialsFor(DefaultCheckedAppCodes); }
    }
    public bool AnyActiveTrialsFor(IEnumerable<string> appCodes)
    {
      if (appCodes == null) throw new ArgumentNullException("appCodes");
      // For current UTC year Y this checks Y, Y-1 down to Y-4, newest first, then year 1.
      var yearsCheckRange = Enumerable.Range(DateTime.UtcNow.Year - 4, 5).Reverse().ToList();
      yearsCheckRange.Add(1);
      foreach (var appCode in appCodes)
      {
        foreach (var year in yearsCheckRange)
        {
          var version = appCode + "_" + year.ToString(CultureInfo.InvariantCulture);
          // Keys are appCode_year, the same form GetTrial builds from the first version part.
          var firstUseString = this.phs.Get(version);
          if (String.IsNullOrEmpty(firstUseString)) continue;

          DateTime firstUse;
          if (!DateTime.TryParseExact(firstUseString, "yyyyMMdd", CultureInfo.InvariantCulture,
                                      DateTimeStyles.None, out firstUse))
          {
            continue;
          }
          // A fixed 14-day window, independent of the duration given to GetTrial.
          if (firstUse.AddDays(14) > DateTime.Now) {
            return true;
          }
        }
      }
      return false;
    }

    // DOCX_2013
    [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Important to catch any exception to deter hacking.")]
    public LicenseDetails GetTrial(string appCode, FileVersion version, TimeSpan duration)
    {
      if (version == null) throw new ArgumentNullException("version");

      try
      {
        // Every version sharing this first part shares one trial start.
        var year = version.Parts[0];
        var versionKey = appCode + "_" + year.ToString(CultureInfo.InvariantCulture);
        
        var firstUse = this.phs.Get(versionKey);
        var systemDate = this.phs.Get("SystemDate");

        // Generate date in a very specific format.
        var todaysDate = DateTime.UtcNow.ToString("yyyyMMdd", CultureInfo.InvariantCulture);

        // If it doesn't exist, set the system date to today (it's the first time someone used the app)
        if (String.IsNullOrEmpty(systemDate)) {
          systemDate = todaysDate;
          this.phs.Set("SystemDate", systemDate);
        }
        
        if (String.IsNullOrEmpty(firstUse)) {
          firstUse = DateTime.Now.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
          this.phs.Set(versionKey, firstUse);
        }

        // Now for some hacker deterrence, convert the string to a date.
        var systemDateValue = DateTime.ParseExact(systemDate, "yyyyMMdd", CultureInfo.InvariantCulture);
        
        // To detect clock tampering, fail if the stored system date is later than today.
        if (systemDateValue > DateTime.UtcNow.Date) {
          return null;
        }
        // Advanced only after the check passes, so setting the clock back later fails until real
        // time catches up.
        this.phs.Set("SystemDate", todaysDate);


        // Some other nice deterrence, especially regarding client-storable dates:
        // Check if first use + the duration is less than right now
        // This will be for a 'lightweight expire' so that the apps won't start
        // getting used a second after expiring.
        var firstUseValue = DateTime.ParseExact(firstUse, "yyyyMMdd", CultureInfo.InvariantCulture);
        var expireDate = firstUseValue + duration;
        if (expireDate < DateTime.Now) {
          return null;
        }

        // Rejects a first-use date stored in the future: with a 30-day duration and first use 5
        // days ahead, 35 days remain, which exceeds 30.
        if (expireDate - DateTime.Now > duration) {
          return null;
        }
        // Counts calendar days: first use on day D with 14 days, checked on D+3 at noon, gives 11.
        var daysLeft = (int)(expireDate.Date - DateTime.Now.Date).TotalDays;
        var trialMessage = daysLeft == 1 ? StaticTextAccessor.ApplicationTrialer_Trial_SingularDayLeft
                                         : StaticTextAccessor.ApplicationTrialer_Trial_PluralDaysLeft;
        trialMessage = String.Format(CultureInfo.CurrentCulture, trialMessage, daysLeft);
        return new LicenseDetails(firstUseValue, new Organization(StaticTextAccessor.ApplicationTrialer_N_A),
          new AppLicense(appCode, String.Empty, trialMessage, FileVersion.MaxValue), String.Empty, true, expireDate, expireDate);
      }
      catch
      {
        // Any failure, such as an unparsable stored date, is treated like an expired trial.
        return null;
      }
    }
  }
}
