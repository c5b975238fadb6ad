// Stands in for the variables of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS): Variable,
// Variables and VariableDispenser, held in memory on each container, found through the parent containers,
// and locked for read or write as the runtime does.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace Microsoft.SqlServer.Dts.Runtime
{
    public class Variable : DtsObject, IDTSName, IDTSVariable100, IDTSPropertiesProvider, IDTSPackagePath
    {
        public string GetPackagePath() => (Parent?.GetPackagePath() ?? string.Empty) + ".Variables[" + QualifiedName + "]";

        private object _value;

        internal Variable(string nameSpace, string name, object value, bool readOnly, DtsContainer parent)
        {
            Namespace = nameSpace;
            Name = name;
            _value = value;
            ReadOnly = readOnly;
            Parent = parent;
        }

        public string Name { get; set; }
        public string Namespace { get; set; }
        public string QualifiedName => Namespace + "::" + Name;
        public string ID { get; internal set; } = "{" + Guid.NewGuid().ToString().ToUpperInvariant() + "}";
        public string Description { get; set; }
        public string CreationName => string.Empty;
        public bool ReadOnly { get; set; }
        public bool SystemVariable => string.Equals(Namespace, "System", StringComparison.OrdinalIgnoreCase);
        public bool EvaluateAsExpression { get; set; }
        public string Expression { get; set; }
        public bool IncludeInDebugDump { get; set; } = true;
        public DtsContainer Parent { get; }
        public DtsProperties Properties => new DtsProperties(this);
        public string GetExpression(string propertyName) => propertyName == "Value" ? Expression : null;
        public void SetExpression(string propertyName, string expression) { if (propertyName == "Value") { Expression = expression; EvaluateAsExpression = true; } }

        public TypeCode DataType => _value == null ? TypeCode.Object : Type.GetTypeCode(_value.GetType()) == TypeCode.Object ? TypeCode.Object : Type.GetTypeCode(_value.GetType());

        public object Value
        {
            get => _value;
            set
            {
                if (ReadOnly) throw new DtsRuntimeException("The variable \"" + QualifiedName + "\" is read-only.");
                if (_value != null && value != null && DataType != TypeCode.Object && Type.GetTypeCode(value.GetType()) != DataType)
                    throw new DtsRuntimeException("The type of the value (" + value.GetType().Name + ") being assigned to variable \"" + QualifiedName + "\" differs from the current variable type (" + DataType + ").");
                _value = value;
            }
        }

        public object GetSensitiveValue() => _value;
    }

    /// <summary>A container's own variables, or a locked selection handed out by a dispenser.</summary>
    public class Variables : DtsObject, IEnumerable, IDTSVariables100
    {
        private readonly List<Variable> _items = new List<Variable>();
        private readonly DtsContainer _owner;
        private readonly bool _isLockedView;

        internal Variables(DtsContainer owner) { _owner = owner; }

        internal Variables(IEnumerable<Variable> locked)
        {
            _items.AddRange(locked);
            _isLockedView = true;
            Locked = true;
        }

        public int Count => _items.Count;
        public bool Locked { get; private set; }

        public Variable this[object index]
        {
            get
            {
                if (_isLockedView && !Locked) throw new DtsRuntimeException("The variables were unlocked and can no longer be used.");
                var found = Find(index) ?? (!_isLockedView && _owner != null ? FindInScope(index as string) : null);
                if (found == null) throw new DtsRuntimeException("The element cannot be found in a collection: \"" + index + "\".");
                return found;
            }
        }

        IDTSVariable100 IDTSVariables100.this[object index] => this[index];

        private Variable Find(object index)
        {
            if (index is string s) return Lookup(_items, s);
            int i = Convert.ToInt32(index);
            return i >= 0 && i < _items.Count ? _items[i] : null;
        }

        private Variable FindInScope(string name) => name == null ? null : _owner.FindVariable(name);

        internal static Variable Lookup(IEnumerable<Variable> items, string name)
        {
            if (name == null) return null;
            string n = name.Trim();
            if (n.StartsWith("@")) n = n.Substring(1);
            if (n.StartsWith("[") && n.EndsWith("]")) n = n.Substring(1, n.Length - 2);
            int sep = n.IndexOf("::", StringComparison.Ordinal);
            if (sep >= 0)
            {
                string ns = n.Substring(0, sep), nm = n.Substring(sep + 2);
                return items.FirstOrDefault(v => string.Equals(v.Namespace, ns, StringComparison.OrdinalIgnoreCase) && v.Name == nm);
            }
            return items.FirstOrDefault(v => v.Name == n);
        }

        public Variable Add(string name, bool readOnly, string nameSpace, object val)
        {
            var v = new Variable(string.IsNullOrEmpty(nameSpace) ? "User" : nameSpace, name, val, readOnly, _owner);
            _items.Add(v);
            return v;
        }

        public bool Contains(object index) => Find(index) != null;

        public void Remove(object index)
        {
            var v = Find(index) ?? throw new DtsRuntimeException("The element cannot be found in a collection: \"" + index + "\".");
            _items.Remove(v);
        }

        public void Unlock()
        {
            if (!Locked) throw new DtsRuntimeException("The variables are not locked.");
            Locked = false;
        }

        public VariableEnumerator GetEnumerator() => new VariableEnumerator(_items.ToList());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal IEnumerable<Variable> Items => _items;
    }

    public class VariableEnumerator : DtsEnumerator<Variable> { internal VariableEnumerator(IList<Variable> items) : base(items) { } }

    /// <summary>Hands out the variables a task may use, locked for read or write.</summary>
    public class VariableDispenser : DtsObject, IDTSVariableDispenser100
    {
        private readonly DtsContainer _owner;
        private readonly List<Variable> _pending = new List<Variable>();

        internal VariableDispenser(DtsContainer owner) { _owner = owner; }

        private Variable Resolve(string name) =>
            _owner.FindVariable(name) ?? throw new DtsRuntimeException("The variable \"" + name + "\" was not found in the Variables collection. The variable might not exist in the correct scope.");

        private static IEnumerable<string> Names(string variables) =>
            (variables ?? string.Empty).Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(n => n.Trim()).Where(n => n.Length > 0);

        public void LockForRead(string variable)
        {
            foreach (var n in Names(variable)) { var v = Resolve(n); if (!_pending.Contains(v)) _pending.Add(v); }
        }

        public void LockForWrite(string variable)
        {
            foreach (var n in Names(variable))
            {
                var v = Resolve(n);
                if (v.ReadOnly) throw new DtsRuntimeException("The variable \"" + v.QualifiedName + "\" is read-only and cannot be locked for write.");
                if (!_pending.Contains(v)) _pending.Add(v);
            }
        }

        public void GetVariables(ref Variables variables)
        {
            variables = new Variables(_pending.ToList());
            _pending.Clear();
        }

        public void LockOneForRead(string variable, ref Variables variables) => variables = new Variables(new[] { Resolve(variable) });

        public void LockOneForWrite(string variable, ref Variables variables)
        {
            var v = Resolve(variable);
            if (v.ReadOnly) throw new DtsRuntimeException("The variable \"" + v.QualifiedName + "\" is read-only and cannot be locked for write.");
            variables = new Variables(new[] { v });
        }

        public bool Contains(string variable) => _owner.FindVariable(variable) != null;

        public void Reset() => _pending.Clear();

        void IDTSVariableDispenser100.GetVariables(out IDTSVariables100 variables) { Variables v = null; GetVariables(ref v); variables = v; }
        void IDTSVariableDispenser100.LockOneForRead(string variable, ref IDTSVariables100 variables) { Variables v = null; LockOneForRead(variable, ref v); variables = v; }
        void IDTSVariableDispenser100.LockOneForWrite(string variable, ref IDTSVariables100 variables) { Variables v = null; LockOneForWrite(variable, ref v); variables = v; }
    }
}
