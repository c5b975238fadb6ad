// Stands in for the package persistence of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS):
// reads .dtsx XML (the 2008 form with DTS:Property elements and the 2012+ form with attributes) into a
// Package, and writes a Package back in the 2012+ form.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper.InMemory;

namespace Microsoft.SqlServer.Dts.Runtime
{
    internal static class DtsxReader
    {
        internal const string Ns = "www.microsoft.com/SqlServer/Dts";

        public static void Load(Package package, string xml, IDTSEvents events)
        {
            var doc = new XmlDocument();
            try
            {
                doc.LoadXml(xml);
            }
            catch (XmlException ex)
            {
                // As the runtime does, an unreadable document is reported to the events and ends in a DtsException.
                events?.OnError(null, unchecked((int)0xC0010014), "Package", "The package XML could not be read: " + ex.Message, string.Empty, 0, string.Empty);
                throw new DtsRuntimeException("The package failed to load: " + ex.Message, ex);
            }
            var root = doc.DocumentElement;
            if (root == null || root.LocalName != "Executable") throw new DtsRuntimeException("The package XML is not a DTS:Executable document.");
            package.PackageFormatVersion = int.TryParse(Prop(root, "PackageFormatVersion"), out var fmt) ? fmt : 8;
            var ids = new Dictionary<string, DtsContainer>(StringComparer.OrdinalIgnoreCase);
            ReadContainer(package, root, package, ids, events);
            if (int.TryParse(Prop(root, "VersionMajor"), out var vmaj)) package.VersionMajor = vmaj;
            if (int.TryParse(Prop(root, "VersionMinor"), out var vmin)) package.VersionMinor = vmin;
            if (int.TryParse(Prop(root, "VersionBuild"), out var vb)) package.VersionBuild = vb;
            package.VersionComments = Prop(root, "VersionComments");
            package.CreatorName = Prop(root, "CreatorName") ?? package.CreatorName;
            package.CreatorComputerName = Prop(root, "CreatorComputerName") ?? package.CreatorComputerName;
            if (int.TryParse(Prop(root, "ProtectionLevel"), out var pl)) package.ProtectionLevel = (DTSProtectionLevel)pl;
            foreach (XmlElement cm in Children(root, "ConnectionManagers", "ConnectionManager").Concat(Direct(root, "ConnectionManager")))
                ReadConnection(package, cm, events);
            foreach (XmlElement p in Children(root, "PackageParameters", "PackageParameter"))
            {
                var parameter = package.Parameters.Add(Prop(p, "ObjectName"), (TypeCode)(int.TryParse(Prop(p, "DataType"), out var dt) ? dt : (int)TypeCode.String));
                parameter.Value = p.GetElementsByTagName("Property", Ns).Cast<XmlElement>().FirstOrDefault(e => Attr(e, "Name") == "ParameterValue")?.InnerText;
            }
        }

        /// <summary>A DTS attribute (2012+) or a DTS:Property child (2008).</summary>
        internal static string Prop(XmlElement e, string name)
        {
            var a = e.GetAttributeNode(name, Ns);
            if (a != null) return a.Value;
            foreach (XmlNode n in e.ChildNodes)
                if (n is XmlElement c && c.LocalName == "Property" && Attr(c, "Name") == name) return c.InnerText;
            return null;
        }

        private static string Attr(XmlElement e, string name) => e.GetAttributeNode(name, Ns)?.Value;

        private static IEnumerable<XmlElement> Direct(XmlElement e, string name) => e.ChildNodes.OfType<XmlElement>().Where(c => c.LocalName == name && c.NamespaceURI == Ns);

        private static IEnumerable<XmlElement> Children(XmlElement e, string group, string name) => Direct(e, group).SelectMany(g => Direct(g, name));

        private static void ReadContainer(DtsContainer container, XmlElement e, Package package, Dictionary<string, DtsContainer> ids, IDTSEvents events)
        {
            container.Name = Prop(e, "ObjectName") ?? container.Name;
            container.Description = Prop(e, "Description");
            container.ID = Prop(e, "DTSID") ?? container.ID;
            container.Disable = Prop(e, "Disabled") == "True" || Prop(e, "Disabled") == "-1";
            ids[container.ID] = container;
            var refId = Attr(e, "refId");
            if (refId != null) ids[refId] = container;
            foreach (XmlElement v in Children(e, "Variables", "Variable").Concat(Direct(e, "Variable")))
            {
                var valueNode = Direct(v, "VariableValue").FirstOrDefault();
                object value = valueNode == null ? null : ConvertValue(valueNode.InnerText, Attr(valueNode, "DataType"));
                var variable = container.Variables.Add(Prop(v, "ObjectName"), false, Prop(v, "Namespace") ?? "User", value);
                variable.ID = Prop(v, "DTSID") ?? variable.ID;
                variable.Expression = Prop(v, "Expression");
                variable.EvaluateAsExpression = Prop(v, "EvaluateAsExpression") == "True" || Prop(v, "EvaluateAsExpression") == "-1";
                variable.ReadOnly = Prop(v, "ReadOnly") == "True" || Prop(v, "ReadOnly") == "-1";
            }
            foreach (XmlElement pe in Children(e, "PropertyExpression", "PropertyExpression").Concat(Direct(e, "PropertyExpression")))
                container.SetExpression(Attr(pe, "Name"), pe.InnerText);

            if (container is Sequence sequence)
            {
                foreach (XmlElement x in Children(e, "Executables", "Executable").Concat(Direct(e, "Executable")))
                {
                    var child = CreateExecutable(x, package, events);
                    sequence.Executables.Add(child);
                    ReadContainer(child, x, package, ids, events);
                    if (child is TaskHost th) ReadObjectData(th, x, package, events);
                }
                foreach (XmlElement pc in Children(e, "PrecedenceConstraints", "PrecedenceConstraint").Concat(Direct(e, "PrecedenceConstraint")))
                {
                    string from = Attr(pc, "From"), to = Attr(pc, "To");
                    if (from == null)
                    {
                        foreach (XmlElement end in Direct(pc, "Executable"))
                        {
                            var idref = end.GetAttribute("IDREF");
                            if (Attr(end, "IsFrom") == "-1" || Attr(end, "IsFrom") == "True") from = idref; else to = idref;
                        }
                    }
                    if (from == null || to == null || !ids.ContainsKey(from) || !ids.ContainsKey(to)) continue;
                    var constraint = sequence.PrecedenceConstraints.Add(ids[from], ids[to]);
                    constraint.Name = Prop(pc, "ObjectName") ?? constraint.Name;
                    if (int.TryParse(Prop(pc, "Value"), out var val)) constraint.Value = (DTSExecResult)val;
                    if (int.TryParse(Prop(pc, "EvalOp"), out var op)) constraint.EvalOp = (DTSPrecedenceEvalOp)op;
                    constraint.Expression = Prop(pc, "Expression");
                    var logicalAnd = Prop(pc, "LogicalAnd");
                    if (logicalAnd != null) constraint.LogicalAnd = logicalAnd == "True" || logicalAnd == "-1";
                }
            }
            if (container is EventsProvider provider)
                foreach (XmlElement h in Children(e, "EventHandlers", "EventHandler").Concat(Direct(e, "EventHandler")))
                    ReadContainer(provider.EventHandlers.Add(Prop(h, "EventName")), h, package, ids, events);
        }

        // A .dtsx file gives a variable value's type as a VARTYPE (VT_I4 = 3, VT_BSTR = 8, VT_BOOL = 11 ...).
        private static readonly (int VarType, TypeCode Code)[] VarTypes =
        {
            (0, TypeCode.Empty), (2, TypeCode.Int16), (3, TypeCode.Int32), (4, TypeCode.Single), (5, TypeCode.Double),
            (7, TypeCode.DateTime), (8, TypeCode.String), (11, TypeCode.Boolean), (13, TypeCode.Object), (14, TypeCode.Decimal),
            (16, TypeCode.SByte), (17, TypeCode.Byte), (18, TypeCode.UInt16), (19, TypeCode.UInt32), (20, TypeCode.Int64), (21, TypeCode.UInt64)
        };

        internal static TypeCode TypeCodeOf(int varType) => VarTypes.FirstOrDefault(x => x.VarType == varType).Code is var c && (c != TypeCode.Empty || varType == 0) ? c : TypeCode.String;

        internal static int VarTypeOf(TypeCode code) => VarTypes.Any(x => x.Code == code) ? VarTypes.First(x => x.Code == code).VarType : 8;

        private static object ConvertValue(string text, string dataType)
        {
            if (!int.TryParse(dataType, out var varType)) return text;
            var code = (int)TypeCodeOf(varType);
            try
            {
                switch ((TypeCode)code)
                {
                    case TypeCode.Object: return null;
                    case TypeCode.Empty: return null;
                    case TypeCode.DateTime: return DateTime.Parse(text, CultureInfo.InvariantCulture);
                    case TypeCode.Boolean: return text == "-1" || text.Equals("true", StringComparison.OrdinalIgnoreCase);
                    default: return Convert.ChangeType(text, (TypeCode)code, CultureInfo.InvariantCulture);
                }
            }
            catch (FormatException) { return text; }
        }

        private static DtsContainer CreateExecutable(XmlElement x, Package package, IDTSEvents events)
        {
            string type = Attr(x, "ExecutableType") ?? x.GetAttribute("ExecutableType", Ns);
            string creation = Prop(x, "CreationName") ?? type ?? string.Empty;
            if (creation.IndexOf("Sequence", StringComparison.OrdinalIgnoreCase) >= 0 || creation == "STOCK:SEQUENCE") return new Sequence();
            if (creation.IndexOf("ForEachLoop", StringComparison.OrdinalIgnoreCase) >= 0 || creation == "STOCK:FOREACHLOOP") return new ForEachLoop();
            if (creation.IndexOf("ForLoop", StringComparison.OrdinalIgnoreCase) >= 0 || creation == "STOCK:FORLOOP") return new Sequence { CreationName = creation };
            if (creation.IndexOf("Pipeline", StringComparison.OrdinalIgnoreCase) >= 0 || creation.StartsWith("SSIS.Pipeline", StringComparison.OrdinalIgnoreCase))
                return new TaskHost(new MainPipeClass(), creation);
            try { return TaskHost.Create(creation); }
            catch (DtsException)
            {
                // A task whose class is not loaded here stays in the package as a host without an inner task.
                return new TaskHost(null, creation);
            }
        }

        private static void ReadObjectData(TaskHost host, XmlElement x, Package package, IDTSEvents events)
        {
            var data = Direct(x, "ObjectData").FirstOrDefault();
            if (data == null) return;
            var inner = data.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (inner == null) return;
            if (host.InnerObject is IDTSComponentPersist persist) persist.LoadFromXML(inner, new InfoEvents(events, host));
            else if (host.InnerObject is MainPipeClass pipe) PipelineXml.Load(pipe, inner, package);
        }

        private static void ReadConnection(Package package, XmlElement cm, IDTSEvents events)
        {
            string creation = Prop(cm, "CreationName") ?? string.Empty;
            ConnectionManagerBase inner;
            try { inner = Connections.CreateInner(creation); }
            catch (MissingMethodException) { inner = new StockConnectionManager(creation); }
            var manager = new ConnectionManager(creation, inner) { Name = Prop(cm, "ObjectName"), Description = Prop(cm, "Description") };
            manager.ID = Prop(cm, "DTSID") ?? manager.ID;
            var data = Direct(cm, "ObjectData").FirstOrDefault()?.ChildNodes.OfType<XmlElement>().FirstOrDefault();
            if (data != null)
            {
                if (inner is IDTSComponentPersist persist) persist.LoadFromXML(data, new InfoEvents(events, null));
                else manager.ConnectionString = Prop(data, "ConnectionString") ?? data.GetAttribute("ConnectionString");
            }
            package.Connections.Add(manager);
        }

        private sealed class InfoEvents : IDTSInfoEvents
        {
            private readonly IDTSEvents _events;
            private readonly DtsObject _source;
            public InfoEvents(IDTSEvents events, DtsObject source) { _events = events; _source = source; }
            public bool FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext) => _events != null && _events.OnError(_source, errorCode, subComponent, description, helpFile, helpContext, null);
            public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext) => _events?.OnWarning(_source, warningCode, subComponent, description, helpFile, helpContext, null);
            public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain) => _events?.OnInformation(_source, informationCode, subComponent, description, helpFile, helpContext, null, ref fireAgain);
        }
    }

    /// <summary>Reads and writes a data flow's &lt;pipeline&gt; element.</summary>
    internal static class PipelineXml
    {
        public static void Load(MainPipeClass pipe, XmlElement pipeline, Package package)
        {
            var outputsByRef = new Dictionary<string, IDTSOutput100>();
            var inputsByRef = new Dictionary<string, IDTSInput100>();
            var lineage = new Dictionary<string, int>();
            var pendingInputColumns = new List<(InputColumn column, string lineageRef)>();
            foreach (XmlElement c in Elements(pipeline, "components", "component"))
            {
                var md = pipe.ComponentMetaDataCollection.New();
                md.Name = c.GetAttribute("name");
                md.Description = c.GetAttribute("description");
                md.ComponentClassID = c.GetAttribute("componentClassID");
                if (int.TryParse(c.GetAttribute("version"), out var version)) md.Version = version;
                md.ContactInfo = c.GetAttribute("contactInfo");
                ReadProperties(md.CustomPropertyCollection, c);
                foreach (XmlElement rc in Elements(c, "connections", "connection"))
                {
                    var conn = md.RuntimeConnectionCollection.New();
                    conn.Name = rc.GetAttribute("name");
                    conn.Description = rc.GetAttribute("description");
                    string id = rc.GetAttribute("connectionManagerID");
                    string refId = rc.GetAttribute("connectionManagerRefId");
                    var cm = package.Connections.Items.FirstOrDefault(x => x.ID == id || (refId.Length > 0 && ("Package.ConnectionManagers[" + x.Name + "]") == refId));
                    conn.ConnectionManagerID = cm?.ID ?? id;
                    if (cm != null) conn.ConnectionManager = cm;
                }
                foreach (XmlElement ie in Elements(c, "inputs", "input"))
                {
                    var input = md.InputCollection.New();
                    input.Name = ie.GetAttribute("name");
                    inputsByRef[Key(ie)] = input;
                    ReadProperties(input.CustomPropertyCollection, ie);
                    foreach (XmlElement col in Elements(ie, "inputColumns", "inputColumn"))
                    {
                        var ic = (InputColumn)input.InputColumnCollection.New();
                        ic.Name = col.GetAttribute("cachedName");
                        ic.UsageType = col.GetAttribute("usageType") == "readWrite" ? DTSUsageType.UT_READWRITE : DTSUsageType.UT_READONLY;
                        pendingInputColumns.Add((ic, col.GetAttribute("lineageId")));
                        ReadProperties(ic.CustomPropertyCollection, col);
                    }
                    ReadExternal(input.ExternalMetadataColumnCollection, ie);
                }
                foreach (XmlElement oe in Elements(c, "outputs", "output"))
                {
                    var output = md.OutputCollection.New();
                    output.Name = oe.GetAttribute("name");
                    output.IsErrorOut = oe.GetAttribute("isErrorOut") == "true";
                    outputsByRef[Key(oe)] = output;
                    ReadProperties(output.CustomPropertyCollection, oe);
                    foreach (XmlElement col in Elements(oe, "outputColumns", "outputColumn"))
                    {
                        var oc = output.OutputColumnCollection.New();
                        oc.Name = col.GetAttribute("name");
                        oc.SetDataTypeProperties(ParseType(col.GetAttribute("dataType")), Int(col, "length"), Int(col, "precision"), Int(col, "scale"), Int(col, "codePage"));
                        lineage[col.GetAttribute("lineageId")] = oc.LineageID;
                        lineage[col.GetAttribute("refId")] = oc.LineageID;
                        ReadProperties(oc.CustomPropertyCollection, col);
                    }
                    ReadExternal(output.ExternalMetadataColumnCollection, oe);
                }
                foreach (XmlElement oe in Elements(c, "outputs", "output"))
                {
                    var sync = oe.GetAttribute("synchronousInputId");
                    if (sync.Length > 0 && inputsByRef.TryGetValue(sync, out var syncInput)) outputsByRef[Key(oe)].SynchronousInputID = syncInput.ID;
                }
            }
            foreach (var (column, lineageRef) in pendingInputColumns)
                if (lineageRef != null && lineage.TryGetValue(lineageRef, out var id)) column.LineageID = id;
            foreach (XmlElement pe in Elements(pipeline, "paths", "path"))
            {
                if (!outputsByRef.TryGetValue(pe.GetAttribute("startId"), out var output) || !inputsByRef.TryGetValue(pe.GetAttribute("endId"), out var input)) continue;
                var path = pipe.PathCollection.New();
                path.Name = pe.GetAttribute("name");
                path.AttachPathAndPropagateNotifications(output, input);
            }
        }

        /// <summary>Writes the data flow in the form Load reads: ids are the objects' IDs.</summary>
        public static XmlElement Save(MainPipeClass pipe, XmlDocument doc)
        {
            var pipeline = doc.CreateElement("pipeline");
            pipeline.SetAttribute("version", "1");
            var components = Add(doc, pipeline, "components");
            foreach (IDTSComponentMetaData100 md in pipe.ComponentMetaDataCollection)
            {
                var c = Add(doc, components, "component", ("refId", md.ID.ToString()), ("name", md.Name), ("componentClassID", md.ComponentClassID), ("version", md.Version.ToString()), ("description", md.Description), ("contactInfo", md.ContactInfo));
                SaveProperties(doc, c, md.CustomPropertyCollection);
                var conns = Add(doc, c, "connections");
                foreach (IDTSRuntimeConnection100 rc in md.RuntimeConnectionCollection)
                    Add(doc, conns, "connection", ("refId", rc.ID.ToString()), ("name", rc.Name), ("description", rc.Description), ("connectionManagerID", rc.ConnectionManagerID));
                var inputs = Add(doc, c, "inputs");
                foreach (IDTSInput100 input in md.InputCollection)
                {
                    var ie = Add(doc, inputs, "input", ("refId", input.ID.ToString()), ("name", input.Name));
                    SaveProperties(doc, ie, input.CustomPropertyCollection);
                    var cols = Add(doc, ie, "inputColumns");
                    foreach (IDTSInputColumn100 col in input.InputColumnCollection)
                    {
                        var ce = Add(doc, cols, "inputColumn", ("refId", col.ID.ToString()), ("cachedName", col.Name), ("lineageId", col.LineageID.ToString()), ("usageType", col.UsageType == DTSUsageType.UT_READWRITE ? "readWrite" : "readOnly"));
                        SaveProperties(doc, ce, col.CustomPropertyCollection);
                    }
                    SaveExternal(doc, ie, input.ExternalMetadataColumnCollection);
                }
                var outputs = Add(doc, c, "outputs");
                foreach (IDTSOutput100 output in md.OutputCollection)
                {
                    var oe = Add(doc, outputs, "output", ("refId", output.ID.ToString()), ("name", output.Name), ("isErrorOut", output.IsErrorOut ? "true" : null),
                        ("synchronousInputId", output.SynchronousInputID != 0 ? output.SynchronousInputID.ToString() : null));
                    SaveProperties(doc, oe, output.CustomPropertyCollection);
                    var cols = Add(doc, oe, "outputColumns");
                    foreach (IDTSOutputColumn100 col in output.OutputColumnCollection)
                    {
                        var ce = Add(doc, cols, "outputColumn", ("refId", col.ID.ToString()), ("name", col.Name), ("lineageId", col.LineageID.ToString()), ("dataType", col.DataType.ToString().Substring(3).ToLowerInvariant()),
                            ("length", col.Length.ToString()), ("precision", col.Precision.ToString()), ("scale", col.Scale.ToString()), ("codePage", col.CodePage.ToString()));
                        SaveProperties(doc, ce, col.CustomPropertyCollection);
                    }
                    SaveExternal(doc, oe, output.ExternalMetadataColumnCollection);
                }
            }
            var paths = Add(doc, pipeline, "paths");
            foreach (IDTSPath100 path in pipe.PathCollection)
                Add(doc, paths, "path", ("refId", path.ID.ToString()), ("name", path.Name), ("startId", path.StartPoint.ID.ToString()), ("endId", path.EndPoint.ID.ToString()));
            return pipeline;
        }

        private static XmlElement Add(XmlDocument doc, XmlElement parent, string name, params (string Name, string Value)[] attributes)
        {
            var e = doc.CreateElement(name);
            foreach (var (n, v) in attributes) if (v != null) e.SetAttribute(n, v);
            parent.AppendChild(e);
            return e;
        }

        private static void SaveProperties(XmlDocument doc, XmlElement parent, IDTSCustomPropertyCollection100 properties)
        {
            var list = Add(doc, parent, "properties");
            foreach (IDTSCustomProperty100 p in properties)
                Add(doc, list, "property", ("name", p.Name), ("description", p.Description), ("typeConverter", p.TypeConverter), ("UITypeEditor", p.UITypeEditor)).InnerText = Convert.ToString(p.Value, CultureInfo.InvariantCulture) ?? string.Empty;
        }

        private static void SaveExternal(XmlDocument doc, XmlElement parent, IDTSExternalMetadataColumnCollection100 columns)
        {
            var list = Add(doc, parent, "externalMetadataColumns");
            foreach (IDTSExternalMetadataColumn100 x in columns)
                Add(doc, list, "externalMetadataColumn", ("refId", x.ID.ToString()), ("name", x.Name), ("dataType", x.DataType.ToString().Substring(3).ToLowerInvariant()),
                    ("length", x.Length.ToString()), ("precision", x.Precision.ToString()), ("scale", x.Scale.ToString()), ("codePage", x.CodePage.ToString()));
        }

        private static string Key(XmlElement e) => e.HasAttribute("refId") ? e.GetAttribute("refId") : e.GetAttribute("id");

        private static int Int(XmlElement e, string name) => int.TryParse(e.GetAttribute(name), out var v) ? v : 0;

        private static Dts.Runtime.Wrapper.DataType ParseType(string s) =>
            Enum.TryParse("DT_" + s.ToUpperInvariant(), out Dts.Runtime.Wrapper.DataType t) ? t
            : Enum.TryParse(s, true, out t) ? t : Dts.Runtime.Wrapper.DataType.DT_WSTR;

        private static IEnumerable<XmlElement> Elements(XmlElement e, string group, string name) =>
            e.ChildNodes.OfType<XmlElement>().Where(g => g.LocalName == group).SelectMany(g => g.ChildNodes.OfType<XmlElement>().Where(x => x.LocalName == name));

        private static void ReadProperties(IDTSCustomPropertyCollection100 properties, XmlElement e)
        {
            foreach (XmlElement p in Elements(e, "properties", "property"))
            {
                var cp = properties.New();
                cp.Name = p.GetAttribute("name");
                cp.Description = p.GetAttribute("description");
                cp.TypeConverter = p.GetAttribute("typeConverter");
                cp.UITypeEditor = p.GetAttribute("UITypeEditor");
                cp.Value = p.InnerText;
            }
        }

        private static void ReadExternal(IDTSExternalMetadataColumnCollection100 columns, XmlElement e)
        {
            foreach (XmlElement col in Elements(e, "externalMetadataColumns", "externalMetadataColumn"))
            {
                columns.IsUsed = true;
                var x = columns.New();
                x.Name = col.GetAttribute("name");
                x.DataType = ParseType(col.GetAttribute("dataType"));
                x.Length = Int(col, "length");
                x.Precision = Int(col, "precision");
                x.Scale = Int(col, "scale");
                x.CodePage = Int(col, "codePage");
            }
        }
    }

    internal static class DtsxWriter
    {
        private const string Ns = DtsxReader.Ns;

        public static string Save(Package package)
        {
            var doc = new XmlDocument();
            var root = Container(doc, package, "Package");
            root.SetAttribute("ExecutableType", Ns, "Microsoft.Package");
            root.SetAttribute("VersionMajor", Ns, package.VersionMajor.ToString(CultureInfo.InvariantCulture));
            root.SetAttribute("VersionMinor", Ns, package.VersionMinor.ToString(CultureInfo.InvariantCulture));
            root.SetAttribute("VersionBuild", Ns, package.VersionBuild.ToString(CultureInfo.InvariantCulture));
            root.SetAttribute("ProtectionLevel", Ns, ((int)package.ProtectionLevel).ToString(CultureInfo.InvariantCulture));
            var fmt = Element(doc, "Property");
            fmt.SetAttribute("Name", Ns, "PackageFormatVersion");
            fmt.InnerText = package.PackageFormatVersion.ToString(CultureInfo.InvariantCulture);
            root.PrependChild(fmt);
            var cms = Element(doc, "ConnectionManagers");
            foreach (var cm in package.Connections.Items)
            {
                var e = Element(doc, "ConnectionManager");
                e.SetAttribute("ObjectName", Ns, cm.Name);
                e.SetAttribute("DTSID", Ns, cm.ID);
                e.SetAttribute("CreationName", Ns, cm.CreationName);
                var data = Element(doc, "ObjectData");
                if (cm.InnerObject is IDTSComponentPersist persist)
                {
                    var holder = new XmlDocument();
                    persist.SaveToXML(holder, null);
                    if (holder.DocumentElement != null) data.AppendChild(doc.ImportNode(holder.DocumentElement, true));
                }
                else
                {
                    var inner = Element(doc, "ConnectionManager");
                    inner.SetAttribute("ConnectionString", Ns, cm.ConnectionString ?? string.Empty);
                    data.AppendChild(inner);
                }
                e.AppendChild(data);
                cms.AppendChild(e);
            }
            root.InsertAfter(cms, fmt);
            doc.AppendChild(root);
            return doc.OuterXml;
        }

        private static XmlElement Element(XmlDocument doc, string name) => doc.CreateElement("DTS", name, Ns);

        private static XmlElement Container(XmlDocument doc, DtsContainer c, string path)
        {
            var e = Element(doc, "Executable");
            e.SetAttribute("refId", Ns, path);
            e.SetAttribute("ObjectName", Ns, c.Name ?? string.Empty);
            e.SetAttribute("DTSID", Ns, c.ID);
            e.SetAttribute("CreationName", Ns, c.CreationName ?? string.Empty);
            if (!string.IsNullOrEmpty(c.Description)) e.SetAttribute("Description", Ns, c.Description);
            if (c.Disable) e.SetAttribute("Disabled", Ns, "True");
            var vars = Element(doc, "Variables");
            foreach (var v in c.Variables.Items)
            {
                var ve = Element(doc, "Variable");
                ve.SetAttribute("ObjectName", Ns, v.Name);
                ve.SetAttribute("Namespace", Ns, v.Namespace);
                ve.SetAttribute("DTSID", Ns, v.ID);
                if (!string.IsNullOrEmpty(v.Expression)) ve.SetAttribute("Expression", Ns, v.Expression);
                if (v.EvaluateAsExpression) ve.SetAttribute("EvaluateAsExpression", Ns, "True");
                var value = Element(doc, "VariableValue");
                value.SetAttribute("DataType", Ns, DtsxReader.VarTypeOf(v.DataType).ToString(CultureInfo.InvariantCulture));
                value.InnerText = Convert.ToString(v.Value, CultureInfo.InvariantCulture) ?? string.Empty;
                ve.AppendChild(value);
                vars.AppendChild(ve);
            }
            e.AppendChild(vars);
            if (c is Sequence s)
            {
                var execs = Element(doc, "Executables");
                foreach (DtsContainer child in s.Executables.Items.OfType<DtsContainer>())
                {
                    var ce = Container(doc, child, path + "\\" + child.Name);
                    ce.SetAttribute("ExecutableType", Ns, child.CreationName ?? string.Empty);
                    if (child is TaskHost th && th.InnerObject is IDTSComponentPersist persist)
                    {
                        var holder = new XmlDocument();
                        persist.SaveToXML(holder, null);
                        var data = Element(doc, "ObjectData");
                        if (holder.DocumentElement != null) data.AppendChild(doc.ImportNode(holder.DocumentElement, true));
                        ce.AppendChild(data);
                    }
                    else if (child is TaskHost dataFlow && dataFlow.InnerObject is MainPipeClass pipe)
                    {
                        var data = Element(doc, "ObjectData");
                        data.AppendChild(PipelineXml.Save(pipe, doc));
                        ce.AppendChild(data);
                    }
                    execs.AppendChild(ce);
                }
                e.AppendChild(execs);
                var pcs = Element(doc, "PrecedenceConstraints");
                foreach (var pc in s.PrecedenceConstraints.Items)
                {
                    var pe = Element(doc, "PrecedenceConstraint");
                    pe.SetAttribute("ObjectName", Ns, pc.Name ?? string.Empty);
                    pe.SetAttribute("From", Ns, ((DtsContainer)pc.PrecedenceExecutable).ID);
                    pe.SetAttribute("To", Ns, ((DtsContainer)pc.ConstrainedExecutable).ID);
                    pe.SetAttribute("Value", Ns, ((int)pc.Value).ToString(CultureInfo.InvariantCulture));
                    pe.SetAttribute("EvalOp", Ns, ((int)pc.EvalOp).ToString(CultureInfo.InvariantCulture));
                    if (!string.IsNullOrEmpty(pc.Expression)) pe.SetAttribute("Expression", Ns, pc.Expression);
                    if (!pc.LogicalAnd) pe.SetAttribute("LogicalAnd", Ns, "False");
                    pcs.AppendChild(pe);
                }
                e.AppendChild(pcs);
            }
            return e;
        }
    }
}
