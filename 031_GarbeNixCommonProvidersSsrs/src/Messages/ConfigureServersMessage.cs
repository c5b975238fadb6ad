using System.Collections.ObjectModel;
using GarbeNix.Common.Providers.Ssrs.Models;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to update the list of servers to use as options to check.
    /// </summary>
    public class ConfigureServersMessage {
        /// <summary>
        ///     Initializes a new instance of the <see cref="ConfigureServersMessage"/> class.
        /// </summary>
        public ConfigureServersMessage() : this(new ObservableCollection<Webserver>()) {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="ConfigureServersMessage"/> class.
        /// </summary>
        /// <param name="webservers">The collection of Webservers that need to be considered.</param>
        public ConfigureServersMessage(ObservableCollection<Webserver> webservers) {
            // The caller's collection is kept by reference, not copied, so later changes to it
            // show through this message.
            this.Webservers = webservers;
        }

        /// <summary>
        ///     Gets the collection of webservers that need to be considered.
        /// </summary>
        public ObservableCollection<Webserver> Webservers { get; private set; }
    }
}
