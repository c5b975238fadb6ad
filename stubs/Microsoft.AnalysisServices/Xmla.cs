// Stands in for the XMLA results that AMO's Server.Execute returns (Microsoft.AnalysisServices.XmlaResult,
// XmlaResultCollection, XmlaMessage, XmlaError, XmlaWarning).
using System.Collections.ObjectModel;

namespace Microsoft.AnalysisServices
{
    public class XmlaResultCollection : Collection<XmlaResult>
    {
    }

    public class XmlaResult
    {
        /// <summary>The text of the result (the rows of a query), empty when there is none.</summary>
        public string Value { get; set; } = string.Empty;

        public XmlaMessageCollection Messages { get; } = new XmlaMessageCollection();
    }

    public class XmlaMessageCollection : Collection<XmlaMessage>
    {
    }

    public abstract class XmlaMessage
    {
        protected XmlaMessage(string description, string source)
        {
            Description = description;
            Source = source;
        }

        public string Description { get; }

        public string Source { get; }

        public override string ToString() => Description;
    }

    public class XmlaError : XmlaMessage
    {
        public XmlaError(int errorCode, string description, string source, string callStack) : base(description, source)
        {
            ErrorCode = errorCode;
            CallStack = callStack;
        }

        public int ErrorCode { get; }

        public string CallStack { get; }
    }

    public class XmlaWarning : XmlaMessage
    {
        public XmlaWarning(int warningCode, string description, string source) : base(description, source)
        {
            WarningCode = warningCode;
        }

        public int WarningCode { get; }
    }
}
