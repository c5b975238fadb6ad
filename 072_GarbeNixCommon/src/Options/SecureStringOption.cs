/*
 * A secret string option whose value is kept in a SecureString and stored in settings as encrypted
 * text. Serialize exposes the characters as a plain string and passes them to
 * StringEncrypt.Encrypt. Deserialize decrypts the stored text and copies it character by character
 * into a new SecureString. When added to a group, the option registers in SecureStringOptions.
 */
using System;
using System.Security;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Options
{
    public class SecureStringOption : Option<SecureString>
    {
        public SecureStringOption(string elementName, string title, string description, SecureString defaultValue)
            : this(elementName, title, description, defaultValue, false)
        {
        }

        public SecureStringOption(string elementName, string title, string description, SecureString defaultValue, bool emptyOrNullAllowed)
            : base(elementName, title, description, defaultValue)
        {
            // EmptyOrNullAllowed is only stored here, and the four-argument constructor passes
            // false.
            EmptyOrNullAllowed = emptyOrNullAllowed;
            Serialize = v => StringEncrypt.Encrypt(v.ConvertToInsecureString());
            Deserialize = v =>
                              {
                                  SecureString ret = null;
                                  try
                                  {
                                      // The SecureString is created before decrypting so that the
                                      // outer catch can dispose a partly filled instance if
                                      // anything throws and then rethrow the original exception.
                                      ret = new SecureString();
                                      string decrypted;
                                      // In general, encrypted strings should round trip. Encryption can actually fail if
                                      // a user has been over zealous with virus protection and encryption has been silently disabled.
                                      // In that case all calls to Encrypt return zero length strings, potentially resulting in data loss.
                                      try
                                      {
                                          // An ArgumentException from Decrypt, including its
                                          // subclass ArgumentNullException, which must be caught
                                          // first, makes the stored text itself the value; any
                                          // other exception goes to the outer catch.
                                          decrypted = StringEncrypt.Decrypt(v);
                                      }
                                      catch (ArgumentNullException)
                                      {
                                          decrypted = v;
                                      }
                                      catch (ArgumentException)
                                      {
                                          decrypted = v;
                                      }
                                      foreach (var c in decrypted.ToCharArray())
                                      {
                                          ret.AppendChar(c);
                                      }
                                  }
                                  catch
                                  {
                                      if (ret != null) ret.Dispose();
                                      throw;
                                  }
                                  return ret;
                              };
        }

        public bool EmptyOrNullAllowed { get; private set; }

        public override void Accept(IOptionVisitor visitor)
        {
            if (visitor == null)
            {
                throw new ArgumentNullException("visitor");
            }
            visitor.Visit(this);
        }

        public override void AddToGroup(IOptionGroup group)
        {
            if (group == null)
            {
                throw new ArgumentNullException("group");
            }
            // Sends the option into the group's SecureStringOptions, not the string collection, so
            // it stays apart from plain string options.
            group.SecureStringOptions.Add(this);
        }
    }
}
