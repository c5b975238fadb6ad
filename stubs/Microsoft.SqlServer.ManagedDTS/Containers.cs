// Stands in for the container model of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS):
// DtsObject, DtsContainer, Sequence, Package, TaskHost, the loops, event handlers, executables and
// precedence constraints, and the Task base class. A package runs its executables in memory, in the order
// its precedence constraints allow.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.SqlServer.Dts.Runtime
{
    public abstract class DtsObject { }

    public interface IDTSName
    {
        string Name { get; set; }
        string Description { get; set; }
        string ID { get; }
        string CreationName { get; }
    }

    public interface IDTSPropertiesProvider
    {
        DtsProperties Properties { get; }
        string GetExpression(string propertyName);
        void SetExpression(string propertyName, string expression);
    }

    /// <summary>Objects that can say where they sit in their package ("\\Package\\Task", "\\Package.Variables[User::X]").</summary>
    public interface IDTSPackagePath
    {
        string GetPackagePath();
    }

    /// <summary>Anything a sequence can run: a task host or a container.</summary>
    public abstract class Executable : DtsObject
    {
        public abstract DTSExecResult Execute(Connections connections, Variables variables, IDTSEvents events, IDTSLogging log, object transaction);
        public abstract DTSExecResult Validate(Connections connections, Variables variables, IDTSEvents events, IDTSLogging log);
    }

    public interface IDTSSequence
    {
        Executables Executables { get; }
        PrecedenceConstraints PrecedenceConstraints { get; }
    }

    public abstract class DtsContainer : Executable, IDTSName, IDTSPropertiesProvider, IDTSPackagePath
    {
        public string GetPackagePath() => Parent == null ? "\\" + Name : Parent.GetPackagePath() + "\\" + Name;

        protected DtsContainer()
        {
            Variables = new Variables(this);
            VariableDispenser = new VariableDispenser(this);
        }

        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public virtual string CreationName { get; internal set; }
        public DtsContainer Parent { get; internal set; }
        public Variables Variables { get; }
        public VariableDispenser VariableDispenser { get; }
        public bool Disable { get; set; }
        public bool DelayValidation { get; set; }
        public bool FailPackageOnFailure { get; set; }
        public bool FailParentOnFailure { get; set; }
        public int MaximumErrorCount { get; set; } = 1;
        public DTSForcedExecResult ForceExecutionResult { get; set; } = DTSForcedExecResult.None;
        public bool ForceExecutionValue { get; set; }
        public object ForcedExecutionValue { get; set; }
        public System.Data.IsolationLevel IsolationLevel { get; set; } = System.Data.IsolationLevel.Serializable;
        public int LocaleID { get; set; } = System.Globalization.CultureInfo.CurrentCulture.LCID;
        public DTSLoggingMode LoggingMode { get; set; }
        public LoggingOptions LoggingOptions { get; } = new LoggingOptions();
        public LogEntryInfos LogEntryInfos { get; } = new LogEntryInfos();
        public DTSExecResult ExecutionResult { get; protected set; } = DTSExecResult.Success;
        public DTSExecStatus ExecutionStatus { get; protected set; } = DTSExecStatus.None;
        public DateTime StartTime { get; protected set; }
        public DateTime StopTime { get; protected set; }
        public virtual object ExecutionValue => null;
        public virtual DtsProperties Properties => new DtsProperties(this);

        internal readonly Dictionary<string, string> Expressions = new Dictionary<string, string>();
        public string GetExpression(string propertyName) => Expressions.TryGetValue(propertyName, out var e) ? e : null;
        public void SetExpression(string propertyName, string expression) => Expressions[propertyName] = expression;

        public Package GetPackage()
        {
            DtsContainer c = this;
            while (c != null && !(c is Package)) c = c.Parent;
            return (Package)c;
        }

        /// <summary>Finds a variable by name, looking in this container first, then in its parents, then among the system variables.</summary>
        internal Variable FindVariable(string name)
        {
            for (var c = this; c != null; c = c.Parent)
            {
                var v = Variables.Lookup(c.Variables.Items, name);
                if (v != null) return v;
            }
            return Variables.Lookup(SystemVariables(), name);
        }

        private List<Variable> _system;

        private IEnumerable<Variable> SystemVariables()
        {
            if (_system == null)
            {
                var package = GetPackage();
                _system = new List<Variable>
                {
                    new Variable("System", "PackageName", package?.Name ?? string.Empty, true, this),
                    new Variable("System", "PackageID", package?.ID ?? string.Empty, true, this),
                    new Variable("System", "TaskName", Name ?? string.Empty, true, this),
                    new Variable("System", "TaskID", ID, true, this),
                    new Variable("System", "MachineName", Environment.MachineName, true, this),
                    new Variable("System", "UserName", Environment.UserName, true, this),
                    new Variable("System", "StartTime", DateTime.Now, true, this),
                    new Variable("System", "ContainerStartTime", DateTime.Now, true, this),
                    new Variable("System", "ExecutionInstanceGUID", "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}", true, this),
                    new Variable("System", "VersionBuild", package?.VersionBuild ?? 0, true, this),
                    new Variable("System", "VersionMajor", package?.VersionMajor ?? 1, true, this),
                    new Variable("System", "VersionMinor", package?.VersionMinor ?? 0, true, this),
                    new Variable("System", "CancelEvent", 0, true, this),
                    new Variable("System", "LocaleID", LocaleID, true, this),
                };
            }
            return _system;
        }

        internal Connections ScopeConnections() => GetPackage()?.Connections ?? new Connections();

        public DTSExecResult Execute() => Execute(ScopeConnections(), Variables, null, null, null);

        public DTSExecResult Validate() => Validate(ScopeConnections(), Variables, null, null);

        public override DTSExecResult Execute(Connections connections, Variables variables, IDTSEvents events, IDTSLogging log, object transaction)
        {
            bool fireAgain = true;
            StartTime = DateTime.Now;
            ExecutionStatus = DTSExecStatus.Executing;
            events?.OnPreExecute(this, ref fireAgain);
            DTSExecResult result;
            if (Disable) result = DTSExecResult.Success;
            else
            {
                result = ValidateCore(connections ?? ScopeConnections(), events, log);
                if (result == DTSExecResult.Success) result = ExecuteCore(connections ?? ScopeConnections(), events, log, transaction);
            }
            if (ForceExecutionResult != DTSForcedExecResult.None) result = (DTSExecResult)(int)ForceExecutionResult;
            ExecutionResult = result;
            StopTime = DateTime.Now;
            ExecutionStatus = DTSExecStatus.Completed;
            if (result == DTSExecResult.Failure && this is TaskHost th) events?.OnTaskFailed(th);
            events?.OnPostExecute(this, ref fireAgain);
            return result;
        }

        public override DTSExecResult Validate(Connections connections, Variables variables, IDTSEvents events, IDTSLogging log)
        {
            bool fireAgain = true;
            ExecutionStatus = DTSExecStatus.Validating;
            events?.OnPreValidate(this, ref fireAgain);
            var result = Disable ? DTSExecResult.Success : ValidateCore(connections ?? ScopeConnections(), events, log);
            events?.OnPostValidate(this, ref fireAgain);
            ExecutionStatus = DTSExecStatus.None;
            return result;
        }

        internal abstract DTSExecResult ValidateCore(Connections connections, IDTSEvents events, IDTSLogging log);
        internal abstract DTSExecResult ExecuteCore(Connections connections, IDTSEvents events, IDTSLogging log, object transaction);
    }

    public class EventsProvider : DtsContainer
    {
        public DtsEventHandlers EventHandlers { get; }
        public EventInfos EventInfos { get; } = new EventInfos();
        public bool DisableEventHandlers { get; set; }

        public EventsProvider() { EventHandlers = new DtsEventHandlers(this); }

        internal override DTSExecResult ValidateCore(Connections connections, IDTSEvents events, IDTSLogging log) => DTSExecResult.Success;
        internal override DTSExecResult ExecuteCore(Connections connections, IDTSEvents events, IDTSLogging log, object transaction) => DTSExecResult.Success;
    }

    /// <summary>A container of executables joined by precedence constraints.</summary>
    public class Sequence : EventsProvider, IDTSSequence
    {
        public Sequence()
        {
            Executables = new Executables(this);
            PrecedenceConstraints = new PrecedenceConstraints(this);
            CreationName = "STOCK:SEQUENCE";
        }

        public Executables Executables { get; }
        public PrecedenceConstraints PrecedenceConstraints { get; }

        internal override DTSExecResult ValidateCore(Connections connections, IDTSEvents events, IDTSLogging log)
        {
            var result = DTSExecResult.Success;
            foreach (DtsContainer e in Executables.Items.OfType<DtsContainer>())
                if (!e.DelayValidation && e.Validate(connections, e.Variables, events, log) == DTSExecResult.Failure) result = DTSExecResult.Failure;
            return result;
        }

        /// <summary>Runs each executable once all the constraints that lead to it are met.</summary>
        internal override DTSExecResult ExecuteCore(Connections connections, IDTSEvents events, IDTSLogging log, object transaction)
        {
            var done = new Dictionary<Executable, DTSExecResult>();
            var result = DTSExecResult.Success;
            bool progress = true;
            while (progress)
            {
                progress = false;
                foreach (var exec in Executables.Items)
                {
                    if (done.ContainsKey(exec)) continue;
                    var incoming = PrecedenceConstraints.Items.Where(p => p.ConstrainedExecutable == exec).ToList();
                    if (incoming.Any(p => !done.ContainsKey(p.PrecedenceExecutable))) continue;
                    bool run = incoming.Count == 0 || (incoming.Any() && (incoming.All(p => p.LogicalAnd) ? incoming.All(p => p.IsMet(done[p.PrecedenceExecutable], this)) : incoming.Any(p => p.IsMet(done[p.PrecedenceExecutable], this))));
                    progress = true;
                    if (!run) { done[exec] = DTSExecResult.Canceled; continue; }
                    var container = exec as DtsContainer;
                    var r = exec.Execute(connections, container?.Variables ?? Variables, events, log, transaction);
                    done[exec] = r;
                    if (r == DTSExecResult.Failure && container != null && (container.FailPackageOnFailure || container.FailParentOnFailure)) return DTSExecResult.Failure;
                    if (r == DTSExecResult.Failure && !PrecedenceConstraints.Items.Any(p => p.PrecedenceExecutable == exec)) result = DTSExecResult.Failure;
                }
            }
            return result;
        }
    }

    public class ForEachLoop : Sequence
    {
        public ForEachLoop() { CreationName = "STOCK:FOREACHLOOP"; }
        public ForEachEnumeratorHost ForEachEnumerator { get; set; }
        public ForEachVariableMappings VariableMappings { get; } = new ForEachVariableMappings();
    }

    public class ForEachEnumeratorHost : DtsObject, IDTSName, IDTSPropertiesProvider
    {
        private readonly Dictionary<string, string> _expressions = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public string ID { get; set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string GetExpression(string propertyName) => _expressions.TryGetValue(propertyName, out var e) ? e : null;
        public void SetExpression(string propertyName, string expression) => _expressions[propertyName] = expression;
        public string Name { get; set; }
        public string Description { get; set; }
        public string CreationName { get; set; }
        public object InnerObject { get; set; }
        public DtsProperties Properties => new DtsProperties(this, InnerObject);
    }

    public class ForEachVariableMapping : DtsObject, IDTSName
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string CreationName => string.Empty;
        public string ID { get; set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public int ValueIndex { get; set; }
        public string VariableName { get; set; }
    }

    public class ForEachVariableMappings : DtsObject, IEnumerable
    {
        private readonly List<ForEachVariableMapping> _items = new List<ForEachVariableMapping>();
        public int Count => _items.Count;
        public ForEachVariableMapping this[object index] => index is string s ? _items.First(m => m.Name == s) : _items[Convert.ToInt32(index)];
        public ForEachVariableMapping Add() { var m = new ForEachVariableMapping(); _items.Add(m); return m; }
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class DtsEventHandler : Sequence
    {
        public DtsEventHandler() { CreationName = "STOCK:EVENTHANDLER"; }
    }

    public class DtsEventHandlers : DtsObject, IEnumerable
    {
        private readonly DtsContainer _owner;
        private readonly List<DtsEventHandler> _items = new List<DtsEventHandler>();
        internal DtsEventHandlers(DtsContainer owner) { _owner = owner; }
        public int Count => _items.Count;
        public DtsEventHandler this[object index] => index is string s ? _items.First(h => h.Name == s) : _items[Convert.ToInt32(index)];
        public DtsEventHandler Add(string eventName)
        {
            var h = new DtsEventHandler { Name = eventName, Parent = _owner };
            _items.Add(h);
            return h;
        }
        public bool Contains(object index) => index is string s ? _items.Any(h => h.Name == s) : Convert.ToInt32(index) < _items.Count;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class Executables : DtsObject, IEnumerable
    {
        private readonly Sequence _owner;
        private readonly List<Executable> _items = new List<Executable>();
        internal Executables(Sequence owner) { _owner = owner; }

        public int Count => _items.Count;

        public Executable this[object index]
        {
            get
            {
                if (index is string s)
                    return _items.OfType<DtsContainer>().FirstOrDefault(e => e.Name == s || e.ID == s)
                           ?? throw new DtsRuntimeException("The element \"" + s + "\" cannot be found in the Executables collection.");
                return _items[Convert.ToInt32(index)];
            }
        }

        public bool Contains(object index) => index is string s ? _items.OfType<DtsContainer>().Any(e => e.Name == s || e.ID == s) : Convert.ToInt32(index) < _items.Count;

        /// <summary>Adds a container or task: "STOCK:SEQUENCE", "STOCK:FOREACHLOOP", "STOCK:PipelineTask"
        /// (a data flow), or the type name of a Task class.</summary>
        public Executable Add(string moniker)
        {
            DtsContainer exec;
            string m = moniker ?? string.Empty;
            if (m.Equals("STOCK:SEQUENCE", StringComparison.OrdinalIgnoreCase)) exec = new Sequence();
            else if (m.Equals("STOCK:FOREACHLOOP", StringComparison.OrdinalIgnoreCase)) exec = new ForEachLoop();
            else exec = TaskHost.Create(m);
            exec.Parent = _owner;
            if (exec.Name == null) exec.Name = UniqueName(exec is TaskHost th && th.InnerObject != null ? th.InnerObject.GetType().Name : m.Replace("STOCK:", string.Empty));
            _items.Add(exec);
            return exec;
        }

        internal void Add(DtsContainer exec) { exec.Parent = _owner; _items.Add(exec); }

        public void Remove(object index) => _items.Remove(this[index]);

        private string UniqueName(string baseName)
        {
            string name = baseName;
            for (int i = 1; _items.OfType<DtsContainer>().Any(e => e.Name == name); i++) name = baseName + " " + i;
            return name;
        }

        public ExecutableEnumerator GetEnumerator() => new ExecutableEnumerator(_items.ToList());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal IEnumerable<Executable> Items => _items;
    }

    /// <summary>Typed enumerators of the runtime collections.</summary>
    public class DtsEnumerator<T> : IEnumerator
    {
        private readonly IList<T> _items;
        private int _index = -1;
        internal DtsEnumerator(IList<T> items) { _items = items; }
        public T Current => _items[_index];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++_index < _items.Count;
        public void Reset() => _index = -1;
    }

    public class ExecutableEnumerator : DtsEnumerator<Executable> { internal ExecutableEnumerator(IList<Executable> items) : base(items) { } }

    public class PrecedenceConstraint : DtsObject, IDTSName, IDTSPropertiesProvider, IDTSPackagePath
    {
        internal DtsContainer Owner;
        public string GetPackagePath() => (Owner?.GetPackagePath() ?? string.Empty) + ".PrecedenceConstraints[" + Name + "]";

        internal PrecedenceConstraint(Executable from, Executable to) { PrecedenceExecutable = from; ConstrainedExecutable = to; }
        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; internal set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string CreationName => string.Empty;
        public Executable PrecedenceExecutable { get; }
        public Executable ConstrainedExecutable { get; }
        public DTSExecResult Value { get; set; } = DTSExecResult.Success;
        public DTSPrecedenceEvalOp EvalOp { get; set; } = DTSPrecedenceEvalOp.Constraint;
        public string Expression { get; set; }
        public bool LogicalAnd { get; set; } = true;
        public DtsProperties Properties => new DtsProperties(this);
        public string GetExpression(string propertyName) => propertyName == "Expression" ? Expression : null;
        public void SetExpression(string propertyName, string expression) { if (propertyName == "Expression") Expression = expression; }

        /// <summary>Whether the constraint's expression evaluates to true in its container's scope.</summary>
        public bool EvaluatesTrue => !string.IsNullOrEmpty(Expression) && ConstrainedExecutable is DtsContainer c && c.Parent != null && Evaluate(c.Parent);

        internal bool IsMet(DTSExecResult result, DtsContainer scope)
        {
            bool constraint = Value == DTSExecResult.Completion ? result != DTSExecResult.Canceled : result == Value;
            if (EvalOp == DTSPrecedenceEvalOp.Constraint || string.IsNullOrEmpty(Expression)) return constraint;
            bool expression = Evaluate(scope);
            switch (EvalOp)
            {
                case DTSPrecedenceEvalOp.Expression: return expression;
                case DTSPrecedenceEvalOp.ExpressionAndConstraint: return expression && constraint;
                default: return expression || constraint;
            }
        }

        private bool Evaluate(DtsContainer scope)
        {
            var evaluator = new Wrapper.ExpressionEvaluatorClass { Expression = Expression };
            evaluator.Evaluate(scope.VariableDispenser, out object value, false);
            return Convert.ToBoolean(value);
        }
    }

    public class PrecedenceConstraints : DtsObject, IEnumerable
    {
        private readonly Sequence _owner;
        private readonly List<PrecedenceConstraint> _items = new List<PrecedenceConstraint>();
        internal PrecedenceConstraints(Sequence owner) { _owner = owner; }
        public int Count => _items.Count;
        public PrecedenceConstraint this[object index] => index is string s ? _items.First(p => p.Name == s || p.ID == s) : _items[Convert.ToInt32(index)];
        public PrecedenceConstraint Add(Executable fromExecutable, Executable toExecutable)
        {
            var p = new PrecedenceConstraint(fromExecutable, toExecutable) { Owner = _owner, Name = "Constraint" + (_items.Count == 0 ? string.Empty : " " + _items.Count) };
            _items.Add(p);
            return p;
        }
        public void Remove(object index) => _items.Remove(this[index]);
        public IEnumerator GetEnumerator() => _items.ToList().GetEnumerator();
        internal IEnumerable<PrecedenceConstraint> Items => _items;
    }

    /// <summary>Base class of custom tasks.</summary>
    public abstract class Task : DtsObject
    {
        public virtual void InitializeTask(Connections connections, VariableDispenser variableDispenser, IDTSInfoEvents events, IDTSLogging log, EventInfos eventInfos, LogEntryInfos logEntryInfos, ObjectReferenceTracker refTracker) { }
        public virtual DTSExecResult Validate(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log) => DTSExecResult.Success;
        public virtual DTSExecResult Execute(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log, object transaction) => DTSExecResult.Success;
        public virtual object ExecutionValue => null;
        public virtual void Update(ref string ObjectXml) { }
    }

    /// <summary>Hosts a task (or a data flow) in a package.</summary>
    public class TaskHost : EventsProvider
    {
        private bool _initialized;

        internal TaskHost(object inner, string creationName)
        {
            InnerObject = inner;
            CreationName = creationName;
        }

        public object InnerObject { get; }
        public Variable ExecValueVariable { get; set; }

        public void SaveToXML(ref System.Xml.XmlDocument doc, System.Xml.XmlNode node, IDTSEvents events) => DtsPersist.Save(this, ref doc, node);
        public void LoadFromXML(System.Xml.XmlNode node, IDTSEvents events) => DtsPersist.Load(this, node);
        public void Dispose() => (InnerObject as IDisposable)?.Dispose();
        public override DtsProperties Properties => new DtsProperties(this, InnerObject);
        public override object ExecutionValue => (InnerObject as Task)?.ExecutionValue;

        internal static TaskHost Create(string moniker)
        {
            if (moniker.IndexOf("Pipeline", StringComparison.OrdinalIgnoreCase) >= 0 && !moniker.Contains(","))
            {
                var pipeType = Type.GetType("Microsoft.SqlServer.Dts.Pipeline.Wrapper.MainPipeClass, Microsoft.SqlServer.DTSPipelineWrap", false);
                return new TaskHost(pipeType != null ? Activator.CreateInstance(pipeType) : null, "Microsoft.Pipeline") { Name = "Data Flow Task" };
            }
            var type = FindTaskType(moniker) ?? throw new DtsRuntimeException("Cannot create a task from XML for task \"" + moniker + "\", type \"\" due to error 0x80070057.");
            return new TaskHost(Activator.CreateInstance(type), type.AssemblyQualifiedName);
        }

        private static Type FindTaskType(string name)
        {
            var type = Type.GetType(name, false);
            if (type != null) return type;
            string shortName = name.Split(',')[0].Trim();
            foreach (var asm in AppDomain.CurrentDomain.GetAssemblies())
            {
                type = asm.GetType(shortName, false);
                if (type != null && typeof(Task).IsAssignableFrom(type)) return type;
            }
            return null;
        }

        private ComponentEvents NewEvents(IDTSEvents events) => new ComponentEvents(events, this);

        private void Initialize(Connections connections, IDTSEvents events, IDTSLogging log)
        {
            if (_initialized || !(InnerObject is Task task)) return;
            task.InitializeTask(connections, VariableDispenser, NewEvents(events), log, EventInfos, new LogEntryInfos(), new ObjectReferenceTracker());
            _initialized = true;
        }

        internal override DTSExecResult ValidateCore(Connections connections, IDTSEvents events, IDTSLogging log)
        {
            if (!(InnerObject is Task task)) return DTSExecResult.Success;
            Initialize(connections, events, log);
            var ev = NewEvents(events);
            var result = task.Validate(connections, VariableDispenser, ev, log);
            return result == DTSExecResult.Success && ev.Errors >= MaximumErrorCount ? DTSExecResult.Failure : result;
        }

        internal override DTSExecResult ExecuteCore(Connections connections, IDTSEvents events, IDTSLogging log, object transaction)
        {
            if (!(InnerObject is Task task)) return DTSExecResult.Success;
            Initialize(connections, events, log);
            var ev = NewEvents(events);
            var result = task.Execute(connections, VariableDispenser, ev, log, transaction);
            return result == DTSExecResult.Success && ev.Errors >= MaximumErrorCount ? DTSExecResult.Failure : result;
        }
    }

    public class LoggingOptions : DtsObject
    {
        public SelectedLogProviders SelectedLogProviders { get; } = new SelectedLogProviders();
        public string[] EventFilter { get; set; } = new string[0];
        public DTSEventFilterKind EventFilterKind { get; set; }
    }

    /// <summary>Whether a logging event filter lists the events to leave out or the events to log.</summary>
    public enum DTSEventFilterKind { Exclusion = 0, Inclusion = 1 }

    public class EventInfo : DtsObject, IDTSName
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string CreationName => string.Empty;
        public bool AllowEventHandlers { get; set; }
        public string[] ParameterNames { get; set; } = new string[0];
        public TypeCode[] ParameterTypes { get; set; } = new TypeCode[0];
        public string[] ParameterDescriptions { get; set; } = new string[0];
        public int ParameterCount => ParameterNames?.Length ?? 0;
    }

    public class EventInfos : DtsObject, IEnumerable
    {
        private readonly List<EventInfo> _items = new List<EventInfo>();
        public int Count => _items.Count;
        public EventInfo this[object index] => index is string s ? _items.First(e => e.Name == s) : _items[Convert.ToInt32(index)];
        public void Add(string eventName, string description, bool allowEventHandlers, string[] parameterNames, TypeCode[] parameterTypes, string[] parameterDescriptions) =>
            _items.Add(new EventInfo { Name = eventName, Description = description, AllowEventHandlers = allowEventHandlers, ParameterNames = parameterNames, ParameterTypes = parameterTypes, ParameterDescriptions = parameterDescriptions });
        public bool Contains(object index) => index is string s ? _items.Any(e => e.Name == s) : Convert.ToInt32(index) < _items.Count;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class LogEntryInfo : DtsObject, IDTSName
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string ID { get; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string CreationName => string.Empty;
        public DTSLogEntryFrequency FrequencyHint { get; set; }
    }

    public class LogEntryInfos : DtsObject, IEnumerable
    {
        private readonly List<LogEntryInfo> _items = new List<LogEntryInfo>();
        public int Count => _items.Count;
        public LogEntryInfo this[object index] => index is string s ? _items.First(e => e.Name == s) : _items[Convert.ToInt32(index)];
        public void Add(string name, string description, DTSLogEntryFrequency frequency) => _items.Add(new LogEntryInfo { Name = name, Description = description, FrequencyHint = frequency });
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public enum DTSLogEntryFrequency { Occasional = 1, Consistent = 2, Proportional = 3 }

    public class ObjectReferenceTracker { }
}
