/*
 * Singleton that checks for application updates on a background thread and raises UpgradeAvailable
 * when any are found. StartUpdateCheck takes a snapshot of the app list and starts a thread. The
 * thread waits three seconds, queries UpdateAdvisor, stores the results in Updates, and raises the
 * event unless the upgrade advisor is showing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using GarbeNix.Common.Helper;
using GarbeNix.Common.SoftSecure.Model;

namespace GarbeNix.Common.SoftSecure.Client
{
  public sealed class AutomaticUpgradeChecker
  {
    #region Fields
    private static readonly AutomaticUpgradeChecker _instance = new AutomaticUpgradeChecker();
    private static readonly object _lock = new object();
    #endregion

    #region Construction
    private AutomaticUpgradeChecker() { }
    #endregion

    #region Delegates
    /// <summary>
    ///   Raised when an update is available.
    ///   <remarks>Note that this event is raised from a background thread.
    /// </remarks>
    /// </summary>
    public event EventHandler<EventArgs> UpgradeAvailable;
    #endregion
    #region Properties
    public static AutomaticUpgradeChecker Instance
    {
      get { lock (_lock) { return _instance; } }
    }
    public IList<AppUpdate> Updates { get; private set; }
    #endregion

    #region Methods
    public void StartUpdateCheck(IEnumerable<AppDetails> appDetails)
    {
      // Turns the sequence into a list now, so the thread never enumerates the caller's data
      // later.
      var pairs = appDetails.ToList();

      new Thread(() => PerformThreadRun(pairs)).Start();
    }
    private void OnUpgradeAvailable()
    {
      // While the advisor is visible the event is not raised, but Updates still holds the new
      // results.
      if (UpgradeAdvisorVisibilityTracker.Instance.IsVisible) return;

      UpgradeAvailable.Raise(this);
    }
    private void PerformThreadRun(IEnumerable<AppDetails> appDetails)
    {
      Thread.Sleep(3000);

      using (var advisor = new UpdateAdvisor())
      {
        Updates = advisor.CheckForUpdates(appDetails).ToList();

        if (Updates.Any()) OnUpgradeAvailable();
      }
    }
    #endregion
  }
}
