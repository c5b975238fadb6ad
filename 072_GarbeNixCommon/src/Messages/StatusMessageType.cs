/*
 * Kinds of status message, with fixed numeric values from 0 to 14.
 */
using System;

namespace GarbeNix.Common.Messages
{
    public enum StatusMessageType
    {
        Info = 0,
        Warning = 1,
        Error = 2,
        Start = 3,
        Stop = 4,
        Success = 5,
        Progress = 6,
        /// <summary>
        /// Information is an alias of Info, so the two share value 0 and compare equal.
        /// </summary>
        Information = Info,
        Debug = 7,
        None = 8,
        Failure = 9,
        Risk = 10,
        Retry = 11,
        Critical = 12,
        CompleteProgress = 13,
        InformationSummary = 14,
    }
}
