/*
 * Checks for application updates on a background thread and raises UpgradeAvailable when any are
 * found. StartUpdateCheck copies the app list and starts a thread. That thread waits three
 * seconds, asks an UpdateAdvisor for updates and stores them in Updates. It raises the event only
 * while the upgrade advisor is not visible.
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
    #region Singleton code and members
    private static readonly object syncRoot = new object();
    private static readonly AutomaticUpgradeChecker instance = new AutomaticUpgradeChecker();
    
    private AutomaticUpgradeChecker(){}

    public static AutomaticUpgradeChecker Instance
    {
      get {
        lock (syncRoot) {
          return instance;
        }
      }
    }
    #endregion

    #region Event implementation
    public event EventHandler<EventArgs> UpgradeAvailable;

    private void OnUpgradeAvailable()
    {
      if (!UpgradeAdvisorVisibilityTracker.Instance.IsVisible) {
        UpgradeAvailable.Raise(this);
      }
    }
    #endregion
    
    public IList<AppUpdate> Updates { get; private set; }

    public void StartUpdateCheck(IEnumerable<AppDetails> appDetails)
    {
      // The list is copied now, so the thread works on a fixed list even if the caller's sequence
      // changes later.
      var appDetailsList = appDetails.ToList();
      var onAsyncCheck = new ThreadStart(delegate{ DoUpdateCheck(appDetailsList); });
      new Thread(onAsyncCheck).Start();
    }

    private void DoUpdateCheck(IEnumerable<AppDetails> appDetails)
    {
      Thread.Sleep(3000);
      
      using (var advisor = new UpdateAdvisor())
      {
        // This is set on the worker thread, so Updates stays null until the first check has
        // finished.
        Updates = advisor.CheckForUpdates(appDetails).ToList();
        if (Updates.Any()) {
          OnUpgradeAvailable();
        }
      }
    }
  }
}
