using System.Collections.Generic;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information needed to know to do with the result of working with a webserver.
    /// </summary>
    public class WebserverActionMessage {
        /// <summary>
        /// Both collections are created once and exposed only through getters, so callers add to
        /// them but cannot replace them.
        /// </summary>
        private readonly List<ReportItemWarning> _warnings;
        private readonly WebserverCollection _webserverCollection;

        /// <summary>
        ///     Initializes a new instance of the <see cref="WebserverActionMessage"/> class.
        /// </summary>
        public WebserverActionMessage() {
            _warnings = new List<ReportItemWarning>();
            _webserverCollection = new WebserverCollection();
        }

        /// <summary>
        ///     Gets or sets a value indicating whether this message occurred from the left hand side or not.
        /// </summary>
        public bool IsLeft { get; set; }

        /// <summary>
        ///     Gets the warnings.
        /// </summary>
        public ICollection<ReportItemWarning> Warnings {
            // This returns the live list and not a copy.
            get { return _warnings; }
        }

        /// <summary>
        ///     Gets or sets the webserver.
        /// </summary>
        public Webserver Webserver { get; set; }

        /// <summary>
        ///     Gets the webservers.
        /// </summary>
        public WebserverCollection Webservers {
            // This returns the live collection, so additions go straight into the message.
            get { return _webserverCollection; }
        }
    }
}
