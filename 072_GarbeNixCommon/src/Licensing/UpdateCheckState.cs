/*
 * Decides whether an update check is due by comparing a date kept as yyyyMMdd text in a persistent
 * hidden store with today's local date. Recording a check writes today's date, or a given date,
 * back to the store.
 */
using System;
using System.Globalization;
using GarbeNix.Common.SoftSecure.Client;

namespace Licensing
{
  /// <summary>Keeps the date of the last update check in a persistent hidden store.</summary>
  internal static class UpdateCheckState
  {
    private static PersistentHiddenStore regKey
    {
      get { return new PersistentHiddenStore("A.c104ac496e33572a2f5a9adae8e12d90a", true); }
    }

    private static DateTime LastCheck
    {
      get { var storedCheckDate = regKey.Get("CheckDate");
        DateTime parsedCheckDate;
        // A missing or unparsable stored value yields DateTime.MinValue, so IsCheckDue is then
        // true and a check runs.
        return (!String.IsNullOrEmpty(storedCheckDate) && DateTime.TryParseExact(storedCheckDate,
          "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out parsedCheckDate))
          ? parsedCheckDate : DateTime.MinValue;
      }
    }

    public static bool IsCheckDue
    {
      get { return LastCheck.Date < DateTime.Today; }
    }

    public static void RecordCheckDate()
    {
      RecordCheckDate(DateTime.Today);
    }

    internal static void RecordCheckDate(DateTime dateTime)
    {
      regKey.Set("CheckDate", dateTime.ToString("yyyyMMdd", CultureInfo.InvariantCulture));
    }
  }
}
