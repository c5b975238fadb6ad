// Stand-in for Chilkat: the error reporting shared by every Chilkat class (LastErrorText, LastErrorXml)
// and the library's own UnlockComponent call.
using System;
using System.Security;

namespace Chilkat
{
    public abstract class ChilkatBase : IDisposable
    {
        public string LastErrorText { get; protected set; } = string.Empty;

        /// <summary>The last error as &lt;ChilkatLog&gt;&lt;Method&gt;&lt;error&gt;text&lt;/error&gt;&lt;/Method&gt;&lt;/ChilkatLog&gt;.</summary>
        public string LastErrorXml { get; protected set; } = "<ChilkatLog />";

        /// <summary>
        /// Unlocks the outside library itself. The stand-in has no licence of its own, so it lets the calls run,
        /// as the library does for a valid library licence; the product's own licence check is not touched.
        /// </summary>
        public bool UnlockComponent(string unlockCode) => Succeed("UnlockComponent");

        protected bool Succeed(string method)
        {
            LastErrorText = string.Empty;
            LastErrorXml = "<ChilkatLog><" + method + " /></ChilkatLog>";
            return true;
        }

        protected bool Fail(string method, string message)
        {
            LastErrorText = method + ": " + message;
            LastErrorXml = "<ChilkatLog><" + method + "><error>" + SecurityElement.Escape(message) + "</error></" + method + "></ChilkatLog>";
            return false;
        }

        protected bool Fail(string method, Exception ex) => Fail(method, ex.Message);

        public virtual void Dispose() { }
    }
}
