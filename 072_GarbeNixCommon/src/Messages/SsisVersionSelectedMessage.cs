/*
 * Announces the SSIS version a sender selected, expressed as a SqlServerVersion value; both values
 * are read-only after construction.
 */
using GarbeNix.Common.Enums;

namespace GarbeNix.Common.Messages {
    public class SsisVersionSelectedMessage {
        public SsisVersionSelectedMessage(object sender, SqlServerVersion selectedSsisVersion) {
            SelectedSsisVersion = selectedSsisVersion;
            Sender = sender;
        }
        
        public SqlServerVersion SelectedSsisVersion { get; private set; }
        public object Sender { get; private set; }
    }
}
