/*
 * Reads designer layout XML and writes sizes, positions, curves, groups and annotations onto
 * SsisItem objects that already exist and are looked up by id. ApplyControlAndDataFlowLayout finds
 * the package's GraphLayout, applies node and edge layouts to items in the Guid-keyed task table,
 * creates groups, moves their children into them, translates coordinates, and then hands the whole
 * document to ApplyDataflowLayout. That method repeats the node, edge, annotation and group steps
 * inside each data flow task's TaskHost, where components and paths are matched by integer ids
 * instead of Guids. Missing elements and unmatched ids are skipped silently, leaving those items
 * untouched.
 */
namespace GarbeNix.Common.Providers.Ssis2017.Parser
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;

    /// <summary>
    /// This is a copy from the SqlServer integration project
    /// </summary>
    [Localizable(false)]
    static class SsisPackageParser
    {
        #region constants
        /// <summary>
        /// Braced XML namespace used as a prefix: appending a local name gives text such as
        /// {namespace}GraphLayout, which converts implicitly to an XName in that namespace.
        /// </summary>
        private const string GraphNamespace = "{clr-namespace:Microsoft.SqlServer.IntegrationServices.Designer.Model.Serialization;assembly=Microsoft.SqlServer.IntegrationServices.Graph}";
        /// <summary>
        /// Only NamespaceName is read below; it keeps its braces, so appending Curve or
        /// SegmentCollection yields expanded-name text that XName.Get parses into that namespace.
        /// </summary>
        static readonly XName GraphLayoutNamespace = XName.Get("Graph", "{clr-namespace:Microsoft.SqlServer.Graph.LayoutEngine;assembly=Microsoft.SqlServer.Graph}");
        /// <summary>
        /// Unqualified name of the children of the layout root that ApplyDataflowLayout matches to
        /// data flow tasks by their design-time-name Guid.
        /// </summary>
        private const string TaskHostElementName = "TaskHost";
        #endregion

        #region parse methods
        /// <summary>
        /// Parse generic type edge layout information
        /// </summary>
        private static void ParseEdgeLayout(XElement edgeLayoutElement, SsisPath path)
        {
            // A null element is rejected up front; the checks that follow return quietly instead
            // and leave the path unchanged.
            if (edgeLayoutElement == null)
            {
                throw new ArgumentNullException(nameof(edgeLayoutElement));
            }

            // Xaml: <EdgeArgyleConnectionUINode.EdgeLayout><PathGeometry TopLeft="0,0">
            var topLeftPoint = edgeLayoutElement.ParsePointF("TopLeft", 0.0f, 0.0f);

            // <PathGeometry.Figures><PathFigureCollection><PathFigure EndConnector="160,43" StartConnector="200,200" IsSelected="False"><PathFigure.Segments><PathSegmentCollection>
            var curveElement = edgeLayoutElement.Descendants(XName.Get(GraphLayoutNamespace.NamespaceName + "Curve")).FirstOrDefault();
            // Without both a Curve and a SegmentCollection the path gets no layout at all, because
            // Position, ConnectorEnd and HasLayoutInfo are written only after both are found.
            if (curveElement == null)
            {
                return;
            }

            // EndConnector is relative to TopLeft; e.g. TopLeft 10,20 and EndConnector 160,43 give
            // a ConnectorEnd of 170,63 below.
            var endConnector = curveElement.ParsePointF("EndConnector", 0.0f, 0.0f);
            var segmentCollectionElement = curveElement.Descendants(XName.Get(GraphLayoutNamespace.NamespaceName + "SegmentCollection")).FirstOrDefault();
            if (segmentCollectionElement == null)
            {
                return;
            }

            // Only set ConnectorEnd when we know that we have layout information
            path.ConnectorEnd = new PointF(endConnector.X + topLeftPoint.X, endConnector.Y + topLeftPoint.Y);
            path.Position = topLeftPoint;
            path.HasLayoutInfo = true;

            // <LineSegment End="160,43">
            var spoint = topLeftPoint;
            // Segments are chained: each starts where the previous one ended, the first at
            // TopLeft. Elements other than LineSegment and CubicBezierSegment add nothing and do
            // not move the start point.
            foreach (var segmentElement in segmentCollectionElement.Elements())
            {
                if (string.Equals(segmentElement.Name.LocalName, "LineSegment", StringComparison.OrdinalIgnoreCase))
                {
                    var epoint = segmentElement.ParsePointF("End", topLeftPoint.X, topLeftPoint.Y);
                    path.Segments.Add(new PathSegment(spoint, epoint));
                    spoint = epoint;
                }
                else if (string.Equals(segmentElement.Name.LocalName, "CubicBezierSegment", StringComparison.OrdinalIgnoreCase))
                {
                    // Xaml: <CubicBezierSegment Point1="18,207" Point2="526,24.000003" Point3="533,40">
                    var epoint = segmentElement.ParsePointF("Point3", topLeftPoint.X, topLeftPoint.Y);
                    // Point1 and Point2 are the control points; Point3 is the end point and
                    // becomes the next segment's start.
                    path.Segments.Add(new BezierSegment(
                        spoint,
                        segmentElement.ParsePointF("Point1", topLeftPoint.X, topLeftPoint.Y),
                        segmentElement.ParsePointF("Point2", topLeftPoint.X, topLeftPoint.Y),
                        epoint
                        ));

                    spoint = epoint;
                }
            }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Parse control and dataflow layout information and apply layout information to task items
        /// </summary>
        /// <param name="layoutXml">The xml containing layout information</param>
        /// <param name="tasks">Task lookup table with guid, i.e. tasks</param>
        /// <param name="rootTasks">Task items that are not children of another item</param>
        /// <param name="nodeBaseName">The root element name of package layout, i.e: DTS:Executables </param>
        /// <param name="itemPicker">Picks an element that represents a package</param>
        /// <param name="annotations">Receives the annotation texts found in the layout</param>
        public static void ApplyControlAndDataFlowLayout(string layoutXml, IDictionary<Guid, SsisItem> tasks, IList<SsisItem> rootTasks, [Localizable(false)] string nodeBaseName,
            Func<XElement, bool> itemPicker, IList<string> annotations)
        {
            // With no layout text nothing is applied and annotations are left exactly as passed
            // in.
            if (string.IsNullOrEmpty(layoutXml))
            {
                return;
            }

            // XElement.Parse throws XmlException on malformed text, and nothing here catches it.
            var document = XElement.Parse(layoutXml);
            // Only direct children of the root named nodeBaseName are searched, and the first one
            // that itemPicker accepts is used.
            var packageElement = document.Elements(nodeBaseName).FirstOrDefault(itemPicker);
            if (packageElement == null)
            {
                return;
            }
            // A missing LayoutInfo or GraphLayout ends the method before any item is touched, so
            // the data flow pass at the end is skipped too.
            var layoutInfoElement = packageElement.Element("LayoutInfo");
            if (layoutInfoElement == null)
            {
                return;
            }
            // The steps below depend on their order: all groups are created and registered in
            // tasks in one pass before a second pass attaches children, so a group listed as a
            // child of an earlier group can already be found; offsets run after that so items just
            // moved into groups are translated through them. Control-flow children are resolved
            // only by Guid, since an empty integer map is passed.
            var graphLayoutElement = layoutInfoElement.Element(GraphNamespace + "GraphLayout");
            if (graphLayoutElement == null)
            {
                return;
            }

            // Apply node properties for container and executables
            graphLayoutElement.Elements(GraphNamespace + "ContainerLayout")
                .Concat(graphLayoutElement.Elements(GraphNamespace + "NodeLayout")).Each(element => ApplyControlFlowNodeProperties(tasks, element));

            // Apply node prepperties for precedence constraints
            graphLayoutElement.Elements(GraphNamespace + "EdgeLayout").Each(element => ApplyPrecedenceConstraintNodeProperties(tasks, element));

            // Text of each AnnotationLayout is appended in document order; empty texts are dropped
            // and entries already in annotations are kept.
            graphLayoutElement.Elements(GraphNamespace + "AnnotationLayout").Each(x =>
            {
                var textElementValue = x.GetChildAttributeValue("Text");
                if (!string.IsNullOrEmpty(textElementValue))
                {
                    annotations.Add(textElementValue);
                }
            });

            // Create group items
            graphLayoutElement.Elements(GraphNamespace + "GroupLayout").Each(element => CreateRootGroupNode(tasks, rootTasks, element));

            // Apply group node properties and attach chlidren to group containers
            graphLayoutElement.Elements(GraphNamespace + "GroupLayout").Each(element => ApplyGroupNodeProperties(tasks, new Dictionary<int, SsisItem>(), element));

            // Apply offset translation on tasks that are are root tasks
            ApplyOffsets(rootTasks, 0.0f, 0.0f);

            // Parse dataflow layout information
            ApplyDataflowLayout(tasks, document);
        }

        /// <summary>
        /// Registers a group named by the layout's Text under the Guid in its Id. The group is
        /// constructed with rootTasks, appended to it, and replaces any entry already stored under
        /// that Guid in tasks; an Id that is not a Guid creates nothing.
        /// </summary>
        static void CreateRootGroupNode(IDictionary<Guid, SsisItem> tasks, IList<SsisItem> rootTasks, XElement element)
        {
            var id = element.GetChildAttributeValue("Id");
            var groupName = element.GetChildAttributeValue("Text");
            // A leading {} is stripped so that {}{guid} parses as {guid}; the Length check leaves
            // an Id of exactly {} as it is, and it then fails the Guid parse.
            if (id.StartsWith("{}", StringComparison.Ordinal) && id.Length > 2)
            {
                id = id.Substring(2);
            }

            Guid taskGuid;
            if (Guid.TryParse(id, out taskGuid)) // Task item
            {
                var group = new SsisGroup(rootTasks, groupName, taskGuid);
                rootTasks.Add(group);
                tasks[taskGuid] = group;
            }
        }

        /// <summary>
        /// Second group pass: applies size, position and header settings to the item found under
        /// the group's Id, then moves each listed child out of its current list into the group.
        /// components maps integer ids of data flow components and paths to their items.
        /// </summary>
        static void ApplyGroupNodeProperties(IDictionary<Guid, SsisItem> tasks, IDictionary<int, SsisItem> components, XElement element)
        {
            var id = element.GetChildAttributeValue("Id");
            var size = element.ParseSizeF("Size");
            var position = element.ParsePointF("TopLeft", 0.0f, 0.0f);

            if (id.StartsWith("{}", StringComparison.Ordinal) && id.Length > 2)
            {
                id = id.Substring(2);
            }

            // Assigned inside the callback; it stays null when the Id is unknown or names an item
            // that is not a SsisGroup, and then the child step is skipped.
            SsisGroup group = null;
            RunItemAction(tasks, id, item =>
            {
                group = item as SsisGroup;
                if (group != null)
                {
                    // These defaults stay in effect unless ParseChildAttribute invokes the setter
                    // callbacks; ApplyControlFlowNodeProperties uses the same values for
                    // containers.
                    const float DefaultGroupHeaderHeight = 43;
                    const bool DefaultGroupIsExpanded = true;

                    float groupHeaderHeight = DefaultGroupHeaderHeight;
                    bool groupIsExpanded = DefaultGroupIsExpanded;
                    element.ParseChildAttribute("HeaderHeight", XAttributeParsers.Single(value => groupHeaderHeight = value));
                    element.ParseChildAttribute("IsExpanded", XAttributeParsers.Boolean(value => groupIsExpanded = value));
                    group.HeaderHeight = groupHeaderHeight;
                    group.IsExpanded = groupIsExpanded;
                }

                // Size, Position and HasLayoutInfo are set on any matched item, not only on
                // groups.
                item.Size = size;
                item.Position = position;
                item.HasLayoutInfo = true;
            });

            // Apply chlidren to group
            var childIdElement = element.Elements(GraphNamespace + "GroupLayout.ChildrenIds").FirstOrDefault();
            if (group == null || childIdElement == null)
            {
                return;
            }

            // Child ids are the text values of the ChildrenIds element's children; empty values
            // are dropped.
            var childNodeIds = childIdElement.Elements().Select(x => x.Value).Where(x => !string.IsNullOrEmpty(x)).ToList();
            if (childNodeIds.Count == 0)
            {
                return;
            }

            foreach (var childString in childNodeIds)
            {
                SsisItem item = null;
                Guid childGuid;
                // Try find a Guid based item
                if (Guid.TryParse(childString, out childGuid))
                {
                    // The id is looked up as a Guid in tasks first; only if that finds nothing is
                    // the text tried as an integer in components, e.g. a data flow component id
                    // such as 12.
                    tasks.TryGetValue(childGuid, out item);
                }

                // Try find a int based item
                int childInt;
                if (item == null && int.TryParse(childString, out childInt))
                {
                    components.TryGetValue(childInt, out item);
                }

                // Unresolved ids are skipped. A found item is removed from the list it sits in
                // before joining group.Children, and OwningList is repointed, so the item stays in
                // exactly one list.
                if (item != null)
                {
                    item.OwningList.Remove(item);
                    group.Children.Add(item);
                    item.OwningList = group.Children;
                }
            }
        }

        /// <summary>
        ///  Apply offset to all items, child containers child items will also be translated
        /// </summary>
        /// <param name="items">items to apply offset to</param>
        /// <param name="offsetX">x offset</param>
        /// <param name="offsetY">y offset</param>
        static void ApplyOffsets(IList<SsisItem> items, float offsetX, float offsetY)
        {
            // Each container's Position is read on the next line only after its own Translate
            // call, so whatever that call changes is already included when its children are
            // offset.
            items.Each(x => x.Translate(offsetX, offsetY));
            // Children of each SsisContainer are offset recursively by the container's Position
            // plus HeaderHeight; e.g. a container at 100,50 with a header of 43 shifts its
            // children by 100,93.
            items.OfType<SsisContainer>().Each(x => ApplyOffsets(x.Children, x.Position.X, x.Position.Y + x.HeaderHeight));
        }

        /// <summary>
        /// Precedence constraints are matched by Guid Id; the curve comes from ParseEdgeLayout,
        /// then Position and HasLayoutInfo are set even if no Curve was found there. Matches of
        /// other item kinds are ignored.
        /// </summary>
        private static void ApplyPrecedenceConstraintNodeProperties(IDictionary<Guid, SsisItem> tasks, XElement element)
        {
            var id = element.GetChildAttributeValue("Id");
            var position = element.ParsePointF("TopLeft", 0.0f, 0.0f);

            RunItemAction(tasks, id, item =>
            {
                var constraint = item as SsisPrecedenceConstraint;
                if (constraint != null)
                {
                    ParseEdgeLayout(element, constraint);
                    constraint.Position = position;
                    constraint.HasLayoutInfo = true;
                }
            });
        }

        /// <summary>
        /// Applies Size and the TopLeft position to the control-flow item under the element's Guid
        /// Id; containers also receive HeaderHeight and IsExpanded, defaulting to 43 and expanded.
        /// </summary>
        private static void ApplyControlFlowNodeProperties(IDictionary<Guid, SsisItem> tasks, XElement element)
        {
            var id = element.GetChildAttributeValue("Id");
            var size = element.ParseSizeF("Size");
            var position = element.ParsePointF("TopLeft", 0.0f, 0.0f);

            RunItemAction(tasks, id, item =>
            {
                var container = item as SsisContainer;
                if (container != null)
                {
                    const float DefaultHeaderHeight = 43;
                    const bool DefaultIsExpanded = true;

                    float headerHeight = DefaultHeaderHeight;
                    bool isExpanded = DefaultIsExpanded;

                    element.ParseChildAttribute("HeaderHeight", XAttributeParsers.Single(value => headerHeight = value));
                    element.ParseChildAttribute("IsExpanded", XAttributeParsers.Boolean(value => isExpanded = value));
                    container.HeaderHeight = headerHeight;
                    container.IsExpanded = isExpanded;
                }

                item.Size = size;
                item.Position = position;
                item.HasLayoutInfo = true;
            });
        }

        /// <summary>
        /// Shared Guid lookup: strips a leading {}, parses the rest as a Guid and runs action only
        /// when tasks holds that Guid. Unparseable or unknown ids do nothing.
        /// </summary>
        private static void RunItemAction(IDictionary<Guid, SsisItem> tasks, string id, Action<SsisItem> action)
        {
            // Remove "{}"
            if (id.StartsWith("{}", StringComparison.Ordinal) && id.Length > 2)
            {
                id = id.Substring(2);
            }

            Guid guid;
            SsisItem item;
            if (Guid.TryParse(id, out guid) && tasks.TryGetValue(guid, out item))
            {
                action(item);
            }
        }

        /// <summary>
        /// Parse and apply dataflow task information
        /// </summary>
        /// <param name="tasks">tasks to add dataflow layout information to</param>
        public static void ApplyDataflowLayout(IDictionary<Guid, SsisItem> tasks, XElement layoutElement)
        {
            // Null arguments or an element without children end the method silently.
            if (tasks == null || layoutElement == null || !layoutElement.HasElements)
            {
                return;
            }

            // Each data flow task is handled on its own; a task whose TaskHost, LayoutInfo or
            // GraphLayout is missing is skipped and the loop moves to the next one.
            foreach (var dataFlowTask in tasks.Values.OfType<SsisDataFlowTask>())
            {
                // The matching TaskHost is the first direct child of layoutElement whose
                // design-time-name child attribute parses as a Guid equal to the task's Id.
                var taskHostElement = Enumerable.FirstOrDefault(layoutElement.Elements(TaskHostElementName), x =>
                {
                    var dataFlowGuid = Guid.Empty;
                    return x.ParseChildAttribute("design-time-name", XAttributeParsers.Guid(value => dataFlowGuid = value)) && dataFlowGuid == dataFlowTask.Id;
                });

                // Dataflow task layout
                if (taskHostElement == null)
                {
                    continue;
                }

                var layoutInfoElement = taskHostElement.Element("LayoutInfo");
                if (layoutInfoElement == null)
                {
                    continue;
                }

                var graphLayoutElement = layoutInfoElement.Element(GraphNamespace + "GraphLayout");
                if (graphLayoutElement == null)
                {
                    continue;
                }

                // Parse dataflow component information
                ProcessComponent(dataFlowTask, graphLayoutElement);

                // Parse dataflow path information
                ProcessPath(dataFlowTask, graphLayoutElement);

                // Annotation texts of this data flow go into the task's own Annotations list, not
                // into the control-flow list.
                graphLayoutElement.Elements(GraphNamespace + "AnnotationLayout").Each(x =>
                {
                    var textElementValue = x.GetChildAttributeValue("Text");
                    if (!string.IsNullOrEmpty(textElementValue))
                    {
                        dataFlowTask.Annotations.Add(textElementValue);
                    }
                });

                // Make copy of tasks, and add components to it, so we can parse group information
                var allTasks = new Dictionary<Guid, SsisItem>(tasks);
                // Integer id map for group children: paths are added before components, so if a
                // path and a component share an id, the component is the one kept.
                var components = new Dictionary<int, SsisItem>();
                dataFlowTask.Items.OfType<SsisDataflowPath>().Each(x => components[x.PathId] = x);
                dataFlowTask.Items.OfType<SsisComponent>().Each(x => components[x.ComponentId] = x);

                // Parse group information
                var rootItems = dataFlowTask.Items;
                // Groups are registered in allTasks rather than tasks, since writing to tasks
                // would modify the dictionary whose Values the outer loop is enumerating. New
                // groups are appended to the task's Items and grouped children are removed from
                // it, before the offsets are applied.
                graphLayoutElement.Elements(GraphNamespace + "GroupLayout").Each(element => 
                {
                    CreateRootGroupNode(allTasks, rootItems, element);
                });

                graphLayoutElement.Elements(GraphNamespace + "GroupLayout").Each(element => 
                {
                    ApplyGroupNodeProperties(allTasks, components, element);
                });

                // Apply offset translation on tasks that are are root tasks
                ApplyOffsets(rootItems, 0.0f, 0.0f);
            }
        }

        /// <summary>
        /// Gives each data flow path the curve of the first EdgeLayout whose integer Id equals its
        /// PathId; paths without a match are left as they are.
        /// </summary>
        private static void ProcessPath(SsisDataFlowTask dataFlowTask, XElement graphLayoutElement)
        {
            foreach (var path in dataFlowTask.Items.OfType<SsisDataflowPath>())
            {
                var edgeLayoutElement = graphLayoutElement.Elements(GraphNamespace + "EdgeLayout").FirstOrDefault(x =>
                {
                    var id = 0;
                    return x.ParseChildAttribute("Id", XAttributeParsers.Int32(value => id = value)) && id == path.PathId;
                });

                if (edgeLayoutElement != null)
                {
                    ParseEdgeLayout(edgeLayoutElement, path);
                }
            }
        }

        /// <summary>
        /// Sets Size, the TopLeft position and HasLayoutInfo on each component from the first
        /// NodeLayout whose integer Id equals its ComponentId; unmatched components are left as
        /// they are. This runs before grouping and offsets.
        /// </summary>
        private static void ProcessComponent(SsisDataFlowTask dataFlowTask, XElement graphLayoutElement)
        {
            foreach (var component in dataFlowTask.Items.OfType<SsisComponent>())
            {
                var nodeLayoutElement = graphLayoutElement.Elements(GraphNamespace + "NodeLayout").FirstOrDefault(x =>
                {
                    var id = 0;
                    return x.ParseChildAttribute("Id", XAttributeParsers.Int32(value => id = value)) && id == component.ComponentId;
                });

                if (nodeLayoutElement != null)
                {
                    component.Size = nodeLayoutElement.ParseSizeF("Size");
                    component.Position = nodeLayoutElement.ParsePointF("TopLeft", 0.0f, 0.0f);
                    component.HasLayoutInfo = true;
                }
            }
        }
        #endregion
    }
}
