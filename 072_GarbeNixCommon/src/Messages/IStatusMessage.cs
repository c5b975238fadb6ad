/*
 * A read-only status message: its type, text, optional extra info and whether it persists.
 */
using System;

namespace GarbeNix.Common.Messages
{
    public interface IStatusMessage
    {
        StatusMessageType MessageType { get; }

        String Text { get; }

        Boolean HasExtraInfo { get; }

        String ExtraInfoMessage { get; }

        Boolean IsPersistent { get; }
    }
}
