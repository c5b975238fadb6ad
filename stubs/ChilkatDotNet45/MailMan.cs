// Stand-in for Chilkat.MailMan (POP3 part): a POP3 session (begin, copy all messages, delete, end) handed on to
// MailKit's Pop3Client, with messages parsed by MimeKit.
using System;
using System.IO;
using System.Net;
using System.Text;
using MailKit;
using MailKit.Net.Pop3;
using MailKit.Security;

namespace Chilkat
{
    public class MailMan : ChilkatBase
    {
        private Pop3Client _client;
        private MemoryStream _log;

        public string MailHost { get; set; } = string.Empty;
        public int MailPort { get; set; } = 110;
        public string PopUsername { get; set; } = string.Empty;
        public string PopPassword { get; set; } = string.Empty;
        public bool PopSsl { get; set; }

        /// <summary>Secure Password Authentication (NTLM) in place of USER/PASS.</summary>
        public bool Pop3SPA { get; set; }

        /// <summary>Read timeout in seconds.</summary>
        public int ReadTimeout { get; set; } = 30;
        public bool KeepSessionLog { get; set; }

        public string SessionLog => _log == null ? string.Empty : Encoding.UTF8.GetString(_log.ToArray());

        private bool Run(string method, Action action)
        {
            try
            {
                action();
                return Succeed(method);
            }
            catch (Exception ex)
            {
                return Fail(method, ex);
            }
        }

        public bool Pop3BeginSession() => Run("Pop3BeginSession", () =>
        {
            EndSession();
            _log = KeepSessionLog ? new MemoryStream() : null;
            _client = _log != null ? new Pop3Client(new ProtocolLogger(_log, true)) : new Pop3Client();
            if (ReadTimeout > 0)
                _client.Timeout = ReadTimeout * 1000;
            _client.Connect(MailHost, MailPort, PopSsl ? SecureSocketOptions.SslOnConnect : SecureSocketOptions.None);
            if (Pop3SPA)
                _client.Authenticate(new SaslMechanismNtlm(new NetworkCredential(PopUsername, PopPassword)));
            else
                _client.Authenticate(PopUsername, PopPassword);
        });

        /// <summary>Ends the session; messages marked for deletion are removed by the server.</summary>
        public bool Pop3EndSession() => Run("Pop3EndSession", EndSession);

        private void EndSession()
        {
            if (_client == null)
                return;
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
        }

        private void RequireSession()
        {
            if (_client == null || !_client.IsConnected || !_client.IsAuthenticated)
                throw new InvalidOperationException("No POP3 session");
        }

        /// <summary>Downloads every message and leaves them on the server; null on failure.</summary>
        public EmailBundle CopyMail()
        {
            EmailBundle result = null;
            Run("CopyMail", () =>
            {
                RequireSession();
                var bundle = new EmailBundle();
                var uids = (_client.Capabilities & Pop3Capabilities.UIDL) != 0 ? _client.GetMessageUids() : null;
                for (int i = 0; i < _client.Count; i++)
                {
                    var email = new Email(_client.GetMessage(i), 0, _client.GetMessageSize(i))
                    {
                        Uidl = uids != null ? uids[i] : string.Empty,
                        Pop3Index = i
                    };
                    bundle.Emails.Add(email);
                }
                result = bundle;
            });
            return result;
        }

        /// <summary>Marks a message fetched by CopyMail for deletion, found by its UIDL when the server has UIDL.</summary>
        public bool DeleteEmail(Email email) => Run("DeleteEmail", () =>
        {
            RequireSession();
            int index = email.Pop3Index;
            if (!string.IsNullOrEmpty(email.Uidl) && (_client.Capabilities & Pop3Capabilities.UIDL) != 0)
                index = _client.GetMessageUids().IndexOf(email.Uidl);
            if (index < 0 || index >= _client.Count)
                throw new InvalidOperationException("Message not found on the server");
            _client.DeleteMessage(index);
        });

        public override void Dispose() => EndSession();
    }
}
