/*
 * Describes one licence key offered in an activation response, with its bundle name and an
 * optional maintenance expiry date. Each value is written to XML only when present. The private
 * setters mean only the constructor or FromXElement can change them.
 */
using System;
using System.Globalization;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
  public class ActivationResponseKey : IXElementSerializable
  {
    /// <summary>
    /// Used when deserializing: AvailableKeys entries start empty and are filled by FromXElement.
    /// </summary>
    public ActivationResponseKey()
    { }
    public ActivationResponseKey(string key, string bundleName, DateTime? maintenanceExpiry)
    {
      Key = key;
      BundleName = bundleName;
      MaintenanceExpiry = maintenanceExpiry;
    }

    public string Key { get; private set; }
    public string BundleName { get; private set; }
    public DateTime? MaintenanceExpiry { get; private set; }
    public bool HasExpiry
    {
      get { return MaintenanceExpiry.HasValue; }
    }
    /// <summary>
    /// Returns an empty string when there is no expiry; otherwise it inserts the date into a
    /// resource format string using the current culture.
    /// </summary>
    public string MaintenanceExpiryText
    {
      get
      {
        if (!MaintenanceExpiry.HasValue)
          return string.Empty;
        return string.Format(CultureInfo.CurrentCulture, Resources.ActivationResponseKey_MaintenanceExpiryText__Maintenance_expires__0_d__, MaintenanceExpiry.Value);
      }
    }

    public XElement ToXElement()
    {
      // An element with none of the three attributes is possible when every value is empty.
      var element = new XElement("Key");
      if (!string.IsNullOrEmpty(Key))
        element.Add(Key.ToXAttribute("key"));
      if (!string.IsNullOrEmpty(BundleName))
        element.Add(BundleName.ToXAttribute("bundleName"));
      if (MaintenanceExpiry.HasValue)
        element.Add(MaintenanceExpiry.Value.ToXAttribute("expiry"));
      return element;
    }
    public void FromXElement(XElement element)
    {
      if (element == null)
        throw new ArgumentNullException("element");

      Key = element.GetChildAttributeValue("key");
      BundleName = element.GetChildAttributeValue("bundleName");
      // The expiry is set only through the parser callback, so when no expiry is read the current
      // value remains.
      element.ParseChildAttribute("expiry", XAttributeParsers.DateTime(dt => MaintenanceExpiry = dt));
    }
  }
}
