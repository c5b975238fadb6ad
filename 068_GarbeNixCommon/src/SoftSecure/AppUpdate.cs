/*
 * Holds one application's update offer, fixed at construction: its code, name, version,
 * availability flag and the items it contains.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.SoftSecure.Model;

namespace GarbeNix.Common.SoftSecure
{
  public class AppUpdate
  {
    #region Construction
    public AppUpdate(string appCode, string appName, UpdateVersion version, IEnumerable<UpdateItem> updateItems, bool isAvailable)
    {
      // Empty strings are rejected the same way as null, and both report ArgumentNullException.
      if (string.IsNullOrEmpty(appName)) throw new ArgumentNullException("appName");
      if (string.IsNullOrEmpty(appCode)) throw new ArgumentNullException("appCode");
      if (version == null) throw new ArgumentNullException("version");

      ApplicationCode = appCode;
      ApplicationName = appName;
      Version = version;
      IsAvailable = isAvailable;
      // Copies the items into a new list, so later changes to the caller's sequence do not show
      // here. A null sequence gives an empty list, never null.
      UpdateItems = new List<UpdateItem>(updateItems ?? Enumerable.Empty<UpdateItem>());
    }
    #endregion

    #region Properties
    public string ApplicationCode { get; private set; }
    public string ApplicationName { get; private set; }
    public bool IsAvailable { get; private set; }
    public IList<UpdateItem> UpdateItems { get; private set; }
    public UpdateVersion Version { get; private set; }
    #endregion
  }
}
