/*
 * Answers ordering questions between two DatabaseServerVersion values through four extension
 * methods: at least, strictly above, at most, and strictly below. Each method switches on the
 * version passed as the argument and returns true only when the receiver appears in a hand-written
 * list of members for that case, so the result never depends on the enum's underlying numbers. The
 * order the lists encode runs SqlServer2000, 2005, 2008, 2012, 2014, 2016, 2017. Adding a member
 * means extending every case in all four methods, or comparisons involving it silently return
 * false.
 */
#region

using System;

#endregion

namespace Garvibex.SchemaEngine.Enumerations
{
  /// <summary>
  /// Helper methods for version comparison
  /// </summary>
  public static class VersionHelper
  {
    /// <summary>
    /// Returns true if specified version is equal or higher than this one
    /// </summary>
    /// <param name="value">this</param>
    /// <param name="serverVersion">Version to compare to</param>
    /// <returns>True, if version is equal or higher</returns>
    public static bool IsEqualToOrHigherThan(this DatabaseServerVersion value, DatabaseServerVersion serverVersion)
    {
      // The argument picks the case, and the case lists every receiver that counts as equal or
      // newer, which is that version plus all later ones.
      switch (serverVersion)
      {
        case DatabaseServerVersion.SqlServer2000:
          // For example, SqlServer2012.IsEqualToOrHigherThan(SqlServer2008) lands here in the 2008
          // case below and returns true because SqlServer2012 is in that list.
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012 ||
                 value == DatabaseServerVersion.SqlServer2014 || value == DatabaseServerVersion.SqlServer2016 ||
                 value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2005:
          return value == DatabaseServerVersion.SqlServer2005 || value == DatabaseServerVersion.SqlServer2008 ||
                 value == DatabaseServerVersion.SqlServer2012 || value == DatabaseServerVersion.SqlServer2014 ||
                 value == DatabaseServerVersion.SqlServer2016 || value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2008:
          return value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012 ||
                 value == DatabaseServerVersion.SqlServer2014 || value == DatabaseServerVersion.SqlServer2016 ||
                 value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2012:
          return value == DatabaseServerVersion.SqlServer2012 || value == DatabaseServerVersion.SqlServer2014 ||
                 value == DatabaseServerVersion.SqlServer2016 || value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2014:
          return value == DatabaseServerVersion.SqlServer2014 || value == DatabaseServerVersion.SqlServer2016 ||
                 value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2016:
          return value == DatabaseServerVersion.SqlServer2016 || value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2017:
          // Only SqlServer2017 itself passes, since nothing later than SqlServer2017 is listed.
          return value == DatabaseServerVersion.SqlServer2017;

        // An argument outside the seven listed members yields false, and so does a receiver that
        // appears in no list.
        default:
          return false;
      }
    }

    /// <summary>
    /// Returns true if this version is higher than specified version
    /// </summary>
    /// <param name="value">this</param>
    /// <param name="serverVersion">Version to compare to</param>
    /// <returns>True, if version is higher</returns>
    public static bool IsHigherThan(this DatabaseServerVersion value, DatabaseServerVersion serverVersion)
    {
      // Each case lists the versions after the argument, excluding the argument itself, so for
      // listed values x.IsHigherThan(y) matches y.IsLowerThan(x).
      switch (serverVersion)
      {
        case DatabaseServerVersion.SqlServer2000:
          // SqlServer2000 is left out, so SqlServer2000.IsHigherThan(SqlServer2000) is false while
          // SqlServer2000.IsEqualToOrHigherThan(SqlServer2000) is true.
          return value == DatabaseServerVersion.SqlServer2005 || value == DatabaseServerVersion.SqlServer2008 ||
                 value == DatabaseServerVersion.SqlServer2012 || value == DatabaseServerVersion.SqlServer2014 ||
                 value == DatabaseServerVersion.SqlServer2016 || value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2005:
          return value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012 ||
                 value == DatabaseServerVersion.SqlServer2014 || value == DatabaseServerVersion.SqlServer2016 ||
                 value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2008:
          return value == DatabaseServerVersion.SqlServer2012 || value == DatabaseServerVersion.SqlServer2014 ||
                 value == DatabaseServerVersion.SqlServer2016 || value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2012:
          return value == DatabaseServerVersion.SqlServer2014 || value == DatabaseServerVersion.SqlServer2016 ||
                 value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2014:
          return value == DatabaseServerVersion.SqlServer2016 || value == DatabaseServerVersion.SqlServer2017;

        case DatabaseServerVersion.SqlServer2016:
          return value == DatabaseServerVersion.SqlServer2017;

        // SqlServer2017 is the newest version listed, so no receiver can be higher.
        case DatabaseServerVersion.SqlServer2017:
          return false;

        // Unlisted arguments give false here as in the other methods, so for them neither a
        // "higher" nor a "lower" test succeeds.
        default:
          return false;
      }
    }

    /// <summary>
    /// Returns true if this version is equal to or lower than specified version
    /// </summary>
    /// <param name="value">this</param>
    /// <param name="serverVersion">Version to compare to</param>
    /// <returns>True, if version is equal to or lower</returns>
    public static bool IsEqualToOrLowerThan(this DatabaseServerVersion value, DatabaseServerVersion serverVersion)
    {
      // Each case lists the argument plus every earlier version, mirroring IsEqualToOrHigherThan
      // with the direction reversed.
      switch (serverVersion)
      {
        case DatabaseServerVersion.SqlServer2000:
          // SqlServer2000 is the oldest version listed, so only an equal receiver qualifies.
          return value == DatabaseServerVersion.SqlServer2000;
        case DatabaseServerVersion.SqlServer2005:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005;
        case DatabaseServerVersion.SqlServer2008:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008;
        case DatabaseServerVersion.SqlServer2012:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012;
        case DatabaseServerVersion.SqlServer2014:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012 ||
                 value == DatabaseServerVersion.SqlServer2014;
        case DatabaseServerVersion.SqlServer2016:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012 ||
                 value == DatabaseServerVersion.SqlServer2014 || value == DatabaseServerVersion.SqlServer2016;
        case DatabaseServerVersion.SqlServer2017:
          // All seven listed members pass here, so for any listed receiver
          // IsEqualToOrLowerThan(SqlServer2017) is true.
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012 ||
                 value == DatabaseServerVersion.SqlServer2014 || value == DatabaseServerVersion.SqlServer2016 ||
                 value == DatabaseServerVersion.SqlServer2017;
        // A receiver or argument outside the listed members makes this false, so
        // IsEqualToOrLowerThan and IsHigherThan are not exact opposites for such values.
        default:
          return false;
      }
    }

    /// <summary>
    /// Returns true if this version is lower than specified version
    /// </summary>
    /// <param name="value">this</param>
    /// <param name="serverVersion">Version to compare to</param>
    /// <returns>True, if version is lower</returns>
    public static bool IsLowerThan(this DatabaseServerVersion value, DatabaseServerVersion serverVersion)
    {
      // Each case lists only the versions strictly before the argument.
      switch (serverVersion)
      {
        case DatabaseServerVersion.SqlServer2000:
          // No listed version precedes SqlServer2000, so every receiver gives false.
          return false;
        case DatabaseServerVersion.SqlServer2005:
          // For example, SqlServer2000.IsLowerThan(SqlServer2005) is true, while
          // SqlServer2005.IsLowerThan(SqlServer2005) falls outside the list and returns false.
          return value == DatabaseServerVersion.SqlServer2000;
        case DatabaseServerVersion.SqlServer2008:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005;
        case DatabaseServerVersion.SqlServer2012:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008;
        case DatabaseServerVersion.SqlServer2014:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012;
        case DatabaseServerVersion.SqlServer2016:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012 ||
                 value == DatabaseServerVersion.SqlServer2014;
        case DatabaseServerVersion.SqlServer2017:
          return value == DatabaseServerVersion.SqlServer2000 || value == DatabaseServerVersion.SqlServer2005 ||
                 value == DatabaseServerVersion.SqlServer2008 || value == DatabaseServerVersion.SqlServer2012 ||
                 value == DatabaseServerVersion.SqlServer2014 || value == DatabaseServerVersion.SqlServer2016;
        // SqlServer2017 itself is excluded, so SqlServer2017.IsLowerThan(SqlServer2017) returns
        // false.
        default:
          // Unlisted arguments give false, matching the default branch of the other three methods.
          return false;
      }
    }
  }
}
