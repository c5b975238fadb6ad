/*
 * Carries the server's answer to an activation: a result code, an optional licence block and a
 * list of keys offered to the user. It is serialized and wrapped the same way as
 * ActivationRequest, with ToResponseString and FromResponseString as the encrypted Base64 pair.
 * Every constructor chains to the private one, so AvailableKeys is never null.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
  public class ActivationResponse : IXElementSerializable
  {
    public ActivationResponse(ActivationResult result)
      : this()
    {
      Result = result;
    }
    /// <summary>
    /// A supplied licence block implies a successful result.
    /// </summary>
    public ActivationResponse(LicenseBlock block)
      : this()
    {
      if (block == null)
        throw new ArgumentNullException("block");
      Result = ActivationResult.Success;
      License = block;
    }

    /// <summary>
    /// Private, so callers outside the class must give either a result or a licence;
    /// FromResponseString uses it before loading content.
    /// </summary>
    private ActivationResponse()
    {
      AvailableKeys = new List<ActivationResponseKey>();
    }

    public ActivationResult Result { get; set; }
    public LicenseBlock License { get; set; }

    public IList<ActivationResponseKey> AvailableKeys { get; private set; }

    public XElement ToXElement()
    {
      // The license and Keys elements are left out when there is no licence or the key list is
      // empty.
      var element = new XElement("response", Result.ToXAttribute("result"));
      if (License != null)
        element.Add(this.License.ToXElement("license"));
      if (AvailableKeys.Any())
        element.Add(AvailableKeys.ToXElement("Keys"));
      return element;
    }
    public void FromXElement(XElement element)
    {
      if (element == null)
        throw new ArgumentNullException("element");
      bool res = element.ParseChildAttribute("result", XAttributeParsers.Enumeration<ActivationResult>(res1 => Result = res1));
      // License is always reassigned from the result of DeserializeChild.
      License = element.DeserializeChild("license", new LicenseBlock());
      // The factory supplies a fresh ActivationResponseKey for each entry placed into
      // AvailableKeys.
      element.DeserializeChildElements("Keys", AvailableKeys, x => new ActivationResponseKey());
    }


    public string ToResponseString()
    {
      using (var ms = new MemoryStream())
      {
        using (var stream = StreamEncrypt.Encrypt(ms))
          this.SaveContentTo(stream, true);
        return Convert.ToBase64String(ms.ToArray());
      }
    }
    /// <summary>
    /// Despite its name, the request parameter holds the Base64 text that ToResponseString
    /// produced.
    /// </summary>
    public static ActivationResponse FromResponseString(string request)
    {
      using (var ms = new MemoryStream(Convert.FromBase64String(request)))
      using (Stream stream = StreamEncrypt.Decrypt(ms))
      {
        var req = new ActivationResponse();
        req.LoadContentFrom(stream, true);
        return req;
      }
    }
  }
}
