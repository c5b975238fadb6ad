// Stand-in for Actipro's parsing API (ActiproSoftware.Text.Parsing: IParser, IParseRequest, IParseData, IParseError,
// IParseErrorProvider, ParseErrorLevel; ActiproSoftware.Text.Parsing.Implementation: ParserBase, ParseRequest).
using System;
using System.Collections.Generic;

namespace ActiproSoftware.Text.Parsing
{
    public enum ParseErrorLevel
    {
        Info,
        Information = Info,
        Warning,
        Error
    }

    public interface IParseData
    {
    }

    public interface IParseError
    {
        IClassificationType ClassificationType { get; }
        string Description { get; }
        ParseErrorLevel Level { get; }
        TextPositionRange PositionRange { get; }
    }

    public interface IParseErrorProvider
    {
        IEnumerable<IParseError> Errors { get; }
        ITextSnapshot Snapshot { get; }
    }

    public interface IParseRequest
    {
        string ParserKey { get; }
        ITextSnapshot Snapshot { get; }
        ITextBufferReader TextBufferReader { get; }
        object Tag { get; set; }
    }

    public interface IParser
    {
        string Key { get; }
        IParseData Parse(IParseRequest request);
    }
}

namespace ActiproSoftware.Text.Parsing.Implementation
{
    public abstract class ParserBase : IParser
    {
        protected ParserBase(string key)
        {
            Key = key;
        }

        public string Key { get; private set; }

        public abstract IParseData Parse(IParseRequest request);
    }

    public class ParseRequest : IParseRequest
    {
        public ParseRequest(string parserKey, ITextSnapshot snapshot)
        {
            if (snapshot == null) throw new ArgumentNullException("snapshot");
            ParserKey = parserKey;
            Snapshot = snapshot;
        }

        public string ParserKey { get; private set; }
        public ITextSnapshot Snapshot { get; private set; }
        public ITextBufferReader TextBufferReader { get { return Snapshot.GetReader(0).BufferReader; } }
        public object Tag { get; set; }
    }
}

namespace ActiproSoftware.Text.Parsing
{
    /// <summary>Runs parse requests.</summary>
    public interface IParseRequestDispatcher
    {
        void QueueRequest(IParseRequest request, IParser parser, Action<IParseData> completed);
    }

    /// <summary>The dispatcher that code documents use; none means parsing runs at once on the caller's thread.</summary>
    public static class AmbientParseRequestDispatcherProvider
    {
        public static IParseRequestDispatcher Dispatcher { get; set; }
    }
}

namespace ActiproSoftware.Text.Parsing.Implementation
{
    /// <summary>Runs each parse request on a worker thread and hands the result to the callback.</summary>
    public class ThreadedParseRequestDispatcher : IParseRequestDispatcher
    {
        public void QueueRequest(IParseRequest request, IParser parser, Action<IParseData> completed)
        {
            if (request == null) throw new ArgumentNullException("request");
            if (parser == null) throw new ArgumentNullException("parser");
            System.Threading.Tasks.Task.Factory.StartNew(() => parser.Parse(request)).ContinueWith(t =>
            {
                if (t.Status == System.Threading.Tasks.TaskStatus.RanToCompletion && completed != null) completed(t.Result);
            });
        }
    }
}
