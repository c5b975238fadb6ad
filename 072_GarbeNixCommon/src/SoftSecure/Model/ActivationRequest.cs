/*
 * Carries a licence activation request in one of three forms, each tied to an environment key and
 * identifier: a user email plus access token, a hashed activation key, or a legacy key string.
 * ToXElement always writes the environment and floating-session attributes and adds the
 * form-specific ones only when they are set, and FromXElement reads them back. ToRequestString
 * writes that XML through StreamEncrypt.Encrypt into memory and Base64-encodes the bytes.
 * FromRequestString reverses this into an instance made by the parameterless constructor.
 */
using System;
using System.IO;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.Common.SoftSecure.Model
{
  public class ActivationRequest : IXElementSerializable
  {
    /// <summary>
    /// Email and access token are required, but requestedApplication may be null; ToXElement then
    /// leaves out its rA attribute.
    /// </summary>
    public ActivationRequest(string userEmail, EnvironmentKey environmentKey, string environmentIdentifier, string accessToken, string requestedApplication)
    {
      if (string.IsNullOrEmpty(userEmail))
        throw new ArgumentNullException("userEmail");
      if (environmentKey == null)
        throw new ArgumentNullException("environmentKey");
      if (string.IsNullOrEmpty(accessToken))
        throw new ArgumentNullException("accessToken");

      UserEmail = userEmail;
      EnvironmentKey = environmentKey;
      AccessToken = accessToken;
      RequestedApplication = requestedApplication;
      // A null identifier becomes empty, so after any of the three main constructors ToXElement's
      // unconditional eId attribute has a string to write.
      EnvironmentIdentifier = environmentIdentifier ?? string.Empty;
    }
    /// <summary>
    /// Only the hashed key is set here, so the serialized form carries aKey in place of uE and aT.
    /// </summary>
    public ActivationRequest(HashedKey activationKey, EnvironmentKey environmentKey, string environmentIdentifier)
    {
      if (activationKey == null)
        throw new ArgumentNullException("activationKey");
      if (environmentKey == null)
        throw new ArgumentNullException("environmentKey");

      ActivationKey = activationKey;
      EnvironmentKey = environmentKey;
      EnvironmentIdentifier = environmentIdentifier ?? string.Empty;
    }
    /// <summary>
    /// The plain-string key is written as lKey, kept apart from the hashed aKey.
    /// </summary>
    public ActivationRequest(string legacyActivationKey, EnvironmentKey environmentKey, string environmentIdentifier)
    {
      if (string.IsNullOrEmpty(legacyActivationKey))
        throw new ArgumentNullException("legacyActivationKey");
      if (environmentKey == null)
        throw new ArgumentNullException("environmentKey");

      LegacyActivationKey = legacyActivationKey;
      EnvironmentKey = environmentKey;
      EnvironmentIdentifier = environmentIdentifier ?? string.Empty;
    }

    /// <summary>
    /// Used by FromRequestString, and it leaves every key field null until FromXElement fills them.
    /// ToXElement needs EnvironmentKey to be set first because it calls EnvironmentKey.ToString().
    /// </summary>
    public ActivationRequest()
    { }
    private bool activatedFloatingSession;
    /// <summary>
    /// Default of 15 × 60 = 900 seconds, kept unless set or read from the fss attribute.
    /// </summary>
    private int floatingSessionSeconds = 15 * 60; //15 minutes
    public bool ActivateFloatingSession
    {
      get { return activatedFloatingSession; }
      set { activatedFloatingSession = value; }
    }
    public int FloatingSessionSeconds
    {
      get { return floatingSessionSeconds; }
      set { floatingSessionSeconds = value; }
    }

    private string userEmail;
    private HashedKey activationKey;
    private string legacyActivationKey;
    private EnvironmentKey environmentKey;
    private string accessToken;
    private string requestedApplication;
    private string environmentIdentifier;
    public string UserEmail
    {
      get { return userEmail; }
      set { userEmail = value; }
    }
    public HashedKey ActivationKey
    {
      get { return activationKey; }
      set { activationKey = value; }
    }
    public string LegacyActivationKey
    {
      get { return legacyActivationKey; }
      set { legacyActivationKey = value; }
    }
    public EnvironmentKey EnvironmentKey
    {
      get { return environmentKey; }
      set { environmentKey = value; }
    }
    public string AccessToken
    {
      get { return accessToken; }
      set { accessToken = value; }
    }
    public string RequestedApplication
    {
      get { return requestedApplication; }
      set { requestedApplication = value; }
    }
    public string EnvironmentIdentifier
    {
      get { return environmentIdentifier; }
      set { environmentIdentifier = value; }
    }

    /// <summary>
    /// eKey, eId, afs and fss are always written, while the others appear only when non-null or
    /// non-empty. A request built from a hashed key therefore yields eKey, eId, afs, fss and aKey.
    /// </summary>
    public XElement ToXElement()
    {
      var element = new XElement("request",
          EnvironmentKey.ToString().ToXAttribute("eKey"),
          EnvironmentIdentifier.ToXAttribute("eId"),
          ActivateFloatingSession.ToXAttribute("afs"),
          FloatingSessionSeconds.ToXAttribute("fss")
        );
      if (ActivationKey != null)
        element.Add(ActivationKey.ToString().ToXAttribute("aKey"));
      if (!string.IsNullOrEmpty(LegacyActivationKey))
        element.Add(LegacyActivationKey.ToXAttribute("lKey"));
      if (!string.IsNullOrEmpty(UserEmail))
        element.Add(UserEmail.ToXAttribute("uE"));
      if (!string.IsNullOrEmpty(RequestedApplication))
        element.Add(RequestedApplication.ToXAttribute("rA"));
      if (!string.IsNullOrEmpty(AccessToken))
        element.Add(AccessToken.ToXAttribute("aT"));
      return element;
    }
    public void FromXElement(XElement element)
    {
      // When aKey is missing, ActivationKey keeps its current value, which is null on a fresh
      // instance.
      string ak = element.GetChildAttributeValue("aKey");
      if (ak != null)
        ActivationKey = new HashedKey(ak);
      // Each property is set only inside its parser callback, so it changes only when that
      // callback runs; otherwise the defaults of false and 900 stay.
      bool afs = element.ParseChildAttribute("afs", XAttributeParsers.Boolean(b => ActivateFloatingSession = b));
      bool fss = element.ParseChildAttribute("fss", XAttributeParsers.Int32(i => FloatingSessionSeconds = i));

      // Unlike aKey, these are assigned unconditionally, replacing any earlier value with whatever
      // the lookup returns.
      LegacyActivationKey = element.GetChildAttributeValue("lKey");
      UserEmail = element.GetChildAttributeValue("uE");
      RequestedApplication = element.GetChildAttributeValue("rA");
      AccessToken = element.GetChildAttributeValue("aT");
      // EnvironmentKey is always rebuilt from the eKey attribute.
      EnvironmentKey = new EnvironmentKey(element.GetChildAttributeValue("eKey"));
      EnvironmentIdentifier = element.GetChildAttributeValue("eId");
    }


    public string ToRequestString()
    {
      // The inner using closes the encrypting stream before ms.ToArray(), so the Base64 text is
      // built only after writing has finished.
      using (var ms = new MemoryStream())
      {
        using (var stream = StreamEncrypt.Encrypt(ms))
          this.SaveContentTo(stream, true);
        return Convert.ToBase64String(ms.ToArray());
      }
    }
    public static ActivationRequest FromRequestString(string request)
    {
      // Text that is not valid Base64 makes Convert.FromBase64String throw FormatException before
      // any decryption.
      using (var ms = new MemoryStream(Convert.FromBase64String(request)))
      using (Stream stream = StreamEncrypt.Decrypt(ms))
      {
        var req = new ActivationRequest();
        req.LoadContentFrom(stream, true);
        return req;
      }
    }
  }
}
