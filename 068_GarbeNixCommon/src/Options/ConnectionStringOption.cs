/*
 * A string option for connection strings that passes its stored text through StringEncrypt and
 * keeps a default database name and a server-mode flag for whoever edits it. It is registered in
 * the group's string options, alongside file and folder options.
 */
using System;
using System.ComponentModel;
using GarbeNix.Common.Helper;

namespace GarbeNix.Common.Options
{
    public class ConnectionStringOption : Option<string>
    {
        public ConnectionStringOption([Localizable(false)] string elementName, string title, string description, string defaultValue, string defaultDatabaseName) : this(elementName, title, description, defaultValue, defaultDatabaseName, false)
        {
        }

        public ConnectionStringOption([Localizable(false)] string elementName, string title, string description, string defaultValue, string defaultDatabaseName, bool serverMode) : base(elementName, title, description, defaultValue)
        {
            DefaultDatabaseName = defaultDatabaseName;
            Serialize = StringEncrypt.Encrypt;
            // If Decrypt throws, the stored text is used unchanged, so a value that was not
            // written through StringEncrypt still loads instead of failing.
            Deserialize = deserializedString =>
            {
                try
                {
                    return StringEncrypt.Decrypt(deserializedString);
                }
                catch
                {
                    return deserializedString;
                }
            };
            ServerMode = serverMode;
        }

        public String DefaultDatabaseName { get; private set; }
        public bool ServerMode { get; private set; }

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

            // Filed in the shared string list, so code walking the group sees a plain string
            // option; only Accept dispatches to the connection-string overload.
            group.StringOptions.Add(this);
        }
    }
}
