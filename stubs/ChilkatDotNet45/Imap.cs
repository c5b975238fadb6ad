// Stand-in for Chilkat.Imap, Chilkat.MessageSet, Chilkat.EmailBundle and Chilkat.Email: an IMAP session
// (connect, login, select, raw search, fetch, flags, copy, expunge) handed on to MailKit, and e-mail messages
// parsed by MimeKit.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using MailKit;
using MailKit.Net.Imap;
using MailKit.Security;
using MimeKit;

namespace Chilkat
{
    public class MessageSet
    {
        internal readonly List<uint> Ids = new List<uint>();

        /// <summary>True when the ids are UIDs, false when they are sequence numbers.</summary>
        public bool HasUids { get; set; }

        public int Count => Ids.Count;

        public int GetId(int index) => (int)Ids[index];
    }

    public class EmailBundle
    {
        internal readonly List<Email> Emails = new List<Email>();

        public int MessageCount => Emails.Count;

        public Email GetEmail(int index) => index >= 0 && index < Emails.Count ? Emails[index] : null;
    }

    public class Email : IDisposable
    {
        private readonly MimeMessage _message;
        private readonly List<MimeEntity> _attachments;
        private readonly List<MimeEntity> _related;
        private readonly Dictionary<int, string> _attachmentNames = new Dictionary<int, string>();
        private readonly Dictionary<int, string> _relatedNames = new Dictionary<int, string>();
        private readonly int _size;
        private readonly uint _uid;

        internal Email(MimeMessage message, uint uid, int size)
        {
            _message = message;
            _uid = uid;
            _size = size;
            _attachments = message.Attachments.ToList();
            _related = new List<MimeEntity>();
            foreach (var related in message.BodyParts.OfType<MimeEntity>().Where(p => p.ContentId != null || p.ContentLocation != null))
            {
                if (!_attachments.Contains(related) && !(related is TextPart))
                    _related.Add(related);
            }
        }

        public string Subject => _message.Subject ?? string.Empty;
        public string From => _message.From.ToString();
        public string FromAddress => _message.From.Mailboxes.FirstOrDefault()?.Address ?? string.Empty;
        public string FromName => _message.From.Mailboxes.FirstOrDefault()?.Name ?? string.Empty;
        public DateTime LocalDate => _message.Date.LocalDateTime;
        public DateTime EmailDate => _message.Date.UtcDateTime;
        public int Size => _size;

        /// <summary>The raw header block of the message.</summary>
        public string Header
        {
            get
            {
                using (var stream = new MemoryStream())
                {
                    _message.Headers.WriteTo(FormatOptions.Default, stream);
                    _message.Body?.Headers.WriteTo(FormatOptions.Default, stream);
                    return Encoding.UTF8.GetString(stream.ToArray());
                }
            }
        }

        public int GetImapUid() => (int)_uid;

        /// <summary>The POP3 unique id of the message (empty for IMAP messages).</summary>
        public string Uidl { get; internal set; } = string.Empty;

        /// <summary>The message's POP3 sequence index (0-based) in the session that fetched it.</summary>
        internal int Pop3Index { get; set; } = -1;

        public string GetPlainTextBody() => _message.TextBody;

        public string GetHtmlBody() => _message.HtmlBody;

        public string GetHeaderField(string fieldName) => _message.Headers[fieldName] ?? string.Empty;

        public int NumTo => _message.To.Mailboxes.Count();

        public string GetTo(int index) => _message.To.Mailboxes.ElementAtOrDefault(index)?.ToString();

        public int NumAttachments => _attachments.Count;

        public string GetAttachmentFilename(int index) =>
            _attachmentNames.TryGetValue(index, out var name) ? name : NameOf(_attachments[index], index, "attachment");

        public void SetAttachmentFilename(int index, string filename) => _attachmentNames[index] = filename;

        public bool SaveAttachedFile(int index, string directory) =>
            Save(_attachments, index, directory, GetAttachmentFilename(index));

        public int NumRelatedItems => _related.Count;

        public string GetRelatedFilename(int index) =>
            _relatedNames.TryGetValue(index, out var name) ? name : NameOf(_related[index], index, "related");

        public void SetRelatedFilename(int index, string filename) => _relatedNames[index] = filename;

        public bool SaveRelatedItem(int index, string directory) =>
            Save(_related, index, directory, GetRelatedFilename(index));

        private static string NameOf(MimeEntity entity, int index, string prefix)
        {
            string name = (entity as MimePart)?.FileName ?? entity.ContentDisposition?.FileName ?? entity.ContentType.Name;
            if (string.IsNullOrEmpty(name) && entity.ContentLocation != null)
                name = Path.GetFileName(entity.ContentLocation.ToString());
            if (string.IsNullOrEmpty(name) && entity.ContentId != null)
                name = entity.ContentId;
            return string.IsNullOrEmpty(name) ? prefix + (index + 1).ToString(CultureInfo.InvariantCulture) : name;
        }

        private static bool Save(List<MimeEntity> items, int index, string directory, string fileName)
        {
            if (index < 0 || index >= items.Count)
                return false;
            Directory.CreateDirectory(directory);
            string safeName = Path.GetFileName(fileName.Replace('\\', '/'));
            using (var output = File.Create(Path.Combine(directory, safeName)))
            {
                if (items[index] is MimePart part)
                    part.Content.DecodeTo(output);
                else if (items[index] is MessagePart message)
                    message.Message.WriteTo(output);
                else
                    items[index].WriteTo(output);
            }
            return true;
        }

        public void Dispose() { }
    }

    public class Imap : ChilkatBase
    {
        private ImapClient _client;
        private IMailFolder _folder;
        private MemoryStream _log;

        public int Port { get; set; } = 143;
        public bool Ssl { get; set; }
        public bool StartTls { get; set; }

        /// <summary>Read timeout in seconds.</summary>
        public int ReadTimeout { get; set; } = 30;
        public bool KeepSessionLog { get; set; }
        public string LastResponse { get; private set; } = string.Empty;

        public string SessionLog => _log == null ? string.Empty : Encoding.UTF8.GetString(_log.ToArray());

        public bool IsConnected => _client != null && _client.IsConnected;

        public bool IsLoggedIn => _client != null && _client.IsAuthenticated;

        private bool Run(string method, Action action)
        {
            try
            {
                action();
                return Succeed(method);
            }
            catch (ImapCommandException ex)
            {
                LastResponse = ex.ResponseText ?? ex.Message;
                return Fail(method, ex.Message);
            }
            catch (Exception ex)
            {
                LastResponse = ex.Message;
                return Fail(method, ex.Message);
            }
        }

        public bool Connect(string hostname) => Run("Connect", () =>
        {
            Disconnect();
            _log = KeepSessionLog ? new MemoryStream() : null;
            _client = _log != null ? new ImapClient(new ProtocolLogger(_log, true)) : new ImapClient();
            if (ReadTimeout > 0)
                _client.Timeout = ReadTimeout * 1000;
            var options = Ssl ? SecureSocketOptions.SslOnConnect : StartTls ? SecureSocketOptions.StartTls : SecureSocketOptions.None;
            _client.Connect(hostname, Port, options);
        });

        public bool Login(string login, string password) => Run("Login", () =>
        {
            RequireConnection();
            _client.Authenticate(login, password);
        });

        private void RequireConnection()
        {
            if (!IsConnected)
                throw new InvalidOperationException("Not connected to an IMAP server");
        }

        private void RequireFolder()
        {
            RequireConnection();
            if (_folder == null)
                throw new InvalidOperationException("No mailbox is selected");
        }

        /// <summary>Opens a mailbox for reading and writing; an empty name selects the inbox.</summary>
        public bool SelectMailbox(string mailbox) => Run("SelectMailbox", () =>
        {
            RequireConnection();
            var folder = string.IsNullOrEmpty(mailbox) || mailbox.Equals("INBOX", StringComparison.OrdinalIgnoreCase)
                ? _client.Inbox : _client.GetFolder(mailbox);
            folder.Open(FolderAccess.ReadWrite);
            _folder = folder;
        });

        /// <summary>Runs an IMAP SEARCH with the criteria as written (e.g. ALL, FROM "x", SINCE 01-Jan-2020).</summary>
        public MessageSet Search(string criteria, bool bUid)
        {
            MessageSet result = null;
            Run("Search", () =>
            {
                RequireFolder();
                var uids = ((ImapFolder)_folder).Search(string.IsNullOrWhiteSpace(criteria) ? "ALL" : criteria).UniqueIds;
                var set = new MessageSet { HasUids = bUid };
                if (bUid)
                    set.Ids.AddRange(uids.Select(u => u.Id));
                else if (uids.Count > 0)
                    set.Ids.AddRange(_folder.Fetch(uids, new FetchRequest(MessageSummaryItems.UniqueId)).Select(s => (uint)(s.Index + 1)));
                result = set;
            });
            return result;
        }

        public EmailBundle FetchBundle(MessageSet messageSet)
        {
            EmailBundle result = null;
            Run("FetchBundle", () =>
            {
                RequireFolder();
                var bundle = new EmailBundle();
                if (messageSet.Count > 0)
                {
                    var summaries = messageSet.HasUids
                        ? _folder.Fetch(messageSet.Ids.Select(i => new UniqueId(i)).ToList(), new FetchRequest(MessageSummaryItems.UniqueId | MessageSummaryItems.Size))
                        : _folder.Fetch(messageSet.Ids.Select(i => (int)i - 1).ToList(), new FetchRequest(MessageSummaryItems.UniqueId | MessageSummaryItems.Size));
                    foreach (var summary in summaries)
                    {
                        var message = _folder.GetMessage(summary.UniqueId);
                        bundle.Emails.Add(new Email(message, summary.UniqueId.Id, (int)(summary.Size ?? 0)));
                    }
                }
                result = bundle;
            });
            return result;
        }

        /// <summary>Sets (value 1) or clears (value 0) a system flag such as "Deleted" or "Seen", or a keyword.</summary>
        public bool SetMailFlag(Email email, string flagName, int value) => Run("SetMailFlag", () =>
        {
            RequireFolder();
            var uid = new UniqueId((uint)email.GetImapUid());
            string name = (flagName ?? string.Empty).TrimStart('\\');
            var action = value != 0 ? StoreAction.Add : StoreAction.Remove;
            StoreFlagsRequest request;
            if (Enum.TryParse(name, true, out MessageFlags flag) && flag != MessageFlags.None && flag != MessageFlags.UserDefined)
                request = new StoreFlagsRequest(action, flag) { Silent = true };
            else
                request = new StoreFlagsRequest(action, new HashSet<string> { flagName }) { Silent = true };
            _folder.Store(new[] { uid }, request);
        });

        public bool Expunge() => Run("Expunge", () =>
        {
            RequireFolder();
            _folder.Expunge();
        });

        public bool Copy(int msgId, bool bUid, string copyToMailbox) => Run("Copy", () =>
        {
            RequireFolder();
            var target = _client.GetFolder(copyToMailbox);
            if (bUid)
                _folder.CopyTo(new UniqueId((uint)msgId), target);
            else
                _folder.CopyTo(msgId - 1, target);
        });

        public bool Disconnect()
        {
            _folder = null;
            if (_client == null)
                return Succeed("Disconnect");
            return Run("Disconnect", () =>
            {
                try
                {
                    if (_client.IsConnected)
                        _client.Disconnect(true);
                }
                finally
                {
                    _client.Dispose();
                    _client = null;
                }
            });
        }

        public override void Dispose() => Disconnect();
    }
}
