namespace App
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Xml.Linq;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Providers.Ssis2012.Parser;

    /// <summary>
    /// Applies the designer layout kept in a package's design-time properties (the graph layout of the
    /// control flow, of each event handler and of each data flow) to the parsed diagram items: positions,
    /// sizes, container headers, precedence constraint and path segments, groups and annotations.
    /// </summary>
    [Localizable(false)]
    internal static class GraphLayoutLoader
    {
        private const string GraphNamespace = "{clr-namespace:Microsoft.SqlServer.IntegrationServices.Designer.Model.Serialization;assembly=Microsoft.SqlServer.IntegrationServices.Graph}";
        private const string LayoutEngineNamespace = "{clr-namespace:Microsoft.SqlServer.Graph.LayoutEngine;assembly=Microsoft.SqlServer.Graph}";
        private const float DefaultHeaderHeight = 43;

        /// <summary>
        /// Lays out the items of the first element named nodeBaseName that itemPicker accepts, collects its
        /// annotations, then lays out the data flows found in tasks.
        /// </summary>
        public static void ApplyControlAndDataFlowLayout(string layoutXml, IDictionary<Guid, SsisItem> tasks, IList<SsisItem> rootTasks,
            string nodeBaseName, Func<XElement, bool> itemPicker, IList<string> annotations)
        {
            if (string.IsNullOrEmpty(layoutXml))
                return;

            var document = XElement.Parse(layoutXml);
            var graphLayout = document.Elements(nodeBaseName).Where(itemPicker).Select(GetGraphLayout).FirstOrDefault();
            if (graphLayout == null)
                return;

            graphLayout.Elements(GraphNamespace + "ContainerLayout").Concat(graphLayout.Elements(GraphNamespace + "NodeLayout"))
                .Each(element => RunItemAction(tasks, element.GetChildAttributeValue("Id"), item => ApplyNode(item, element)));
            graphLayout.Elements(GraphNamespace + "EdgeLayout").Each(element => RunItemAction(tasks, element.GetChildAttributeValue("Id"), item =>
            {
                if (item is SsisPrecedenceConstraint constraint)
                {
                    ParseEdgeLayout(element, constraint);
                    constraint.Position = element.ParsePointF("TopLeft");
                    constraint.HasLayoutInfo = true;
                }
            }));
            CollectAnnotations(graphLayout, annotations);
            ApplyGroups(graphLayout, tasks, new Dictionary<int, SsisItem>(), rootTasks);

            ApplyDataFlowLayout(tasks, document);
        }

        private static XElement GetGraphLayout(XElement element)
        {
            return element?.Element("LayoutInfo")?.Element(GraphNamespace + "GraphLayout");
        }

        private static void ApplyNode(SsisItem item, XElement element)
        {
            if (item is SsisContainer container)
            {
                var headerHeight = DefaultHeaderHeight;
                var isExpanded = true;
                element.ParseChildAttribute("HeaderHeight", XAttributeParsers.Single(value => headerHeight = value));
                element.ParseChildAttribute("IsExpanded", XAttributeParsers.Boolean(value => isExpanded = value));
                container.HeaderHeight = headerHeight;
                container.IsExpanded = isExpanded;
            }

            item.Size = element.ParseSizeF("Size");
            item.Position = element.ParsePointF("TopLeft");
            item.HasLayoutInfo = true;
        }

        private static void CollectAnnotations(XElement graphLayout, ICollection<string> annotations)
        {
            graphLayout.Elements(GraphNamespace + "AnnotationLayout").Select(x => x.GetChildAttributeValue("Text"))
                .Where(x => !string.IsNullOrEmpty(x)).Each(annotations.Add);
        }

        /// <summary>
        /// Creates the groups as root items, lays them out and moves their children (by task Guid, else by
        /// data flow component or path id) into them; then offsets nested items by their containers.
        /// </summary>
        private static void ApplyGroups(XElement graphLayout, IDictionary<Guid, SsisItem> tasks, IDictionary<int, SsisItem> components, IList<SsisItem> rootItems)
        {
            var groupElements = graphLayout.Elements(GraphNamespace + "GroupLayout").ToList();
            foreach (var element in groupElements)
            {
                if (Guid.TryParse(StripBraces(element.GetChildAttributeValue("Id")), out var groupId))
                {
                    var group = new SsisGroup(rootItems, element.GetChildAttributeValue("Text"), groupId);
                    rootItems.Add(group);
                    tasks[groupId] = group;
                }
            }

            foreach (var element in groupElements)
            {
                SsisGroup group = null;
                RunItemAction(tasks, element.GetChildAttributeValue("Id"), item =>
                {
                    group = item as SsisGroup;
                    ApplyNode(item, element);
                });

                var childIds = element.Element(GraphNamespace + "GroupLayout.ChildrenIds");
                if (group == null || childIds == null)
                    continue;

                foreach (var childId in childIds.Elements().Select(x => x.Value).Where(x => !string.IsNullOrEmpty(x)))
                {
                    SsisItem child = null;
                    if (Guid.TryParse(childId, out var childGuid))
                        tasks.TryGetValue(childGuid, out child);
                    if (child == null && int.TryParse(childId, out var childInt))
                        components.TryGetValue(childInt, out child);

                    if (child != null)
                    {
                        child.OwningList.Remove(child);
                        group.Children.Add(child);
                        child.OwningList = group.Children;
                    }
                }
            }

            ApplyOffsets(rootItems, 0.0f, 0.0f);
        }

        private static void ApplyOffsets(IList<SsisItem> items, float offsetX, float offsetY)
        {
            items.Each(x => x.Translate(offsetX, offsetY));
            items.OfType<SsisContainer>().Each(x => ApplyOffsets(x.Children, x.Position.X, x.Position.Y + x.HeaderHeight));
        }

        /// <summary>
        /// Each data flow's layout sits in the TaskHost element whose design-time-name is the task's Guid.
        /// </summary>
        private static void ApplyDataFlowLayout(IDictionary<Guid, SsisItem> tasks, XElement document)
        {
            foreach (var dataFlow in tasks.Values.OfType<SsisDataFlowTask>().ToList())
            {
                var graphLayout = document.Elements("TaskHost").Where(x =>
                {
                    var id = Guid.Empty;
                    return x.ParseChildAttribute("design-time-name", XAttributeParsers.Guid(value => id = value)) && id == dataFlow.Id;
                }).Select(GetGraphLayout).FirstOrDefault();
                if (graphLayout == null)
                    continue;

                var components = new Dictionary<int, SsisItem>();
                dataFlow.Items.OfType<SsisDataflowPath>().Each(x => components[x.PathId] = x);
                dataFlow.Items.OfType<SsisComponent>().Each(x => components[x.ComponentId] = x);

                foreach (var element in graphLayout.Elements(GraphNamespace + "NodeLayout"))
                {
                    if (TryGetIntId(element, components, out var item) && item is SsisComponent)
                    {
                        item.Size = element.ParseSizeF("Size");
                        item.Position = element.ParsePointF("TopLeft");
                        item.HasLayoutInfo = true;
                    }
                }

                foreach (var element in graphLayout.Elements(GraphNamespace + "EdgeLayout"))
                {
                    if (TryGetIntId(element, components, out var item) && item is SsisDataflowPath path)
                        ParseEdgeLayout(element, path);
                }

                CollectAnnotations(graphLayout, dataFlow.Annotations);
                ApplyGroups(graphLayout, new Dictionary<Guid, SsisItem>(tasks), components, dataFlow.Items);
            }
        }

        private static bool TryGetIntId(XElement element, IDictionary<int, SsisItem> components, out SsisItem item)
        {
            var id = 0;
            item = null;
            return element.ParseChildAttribute("Id", XAttributeParsers.Int32(value => id = value)) && components.TryGetValue(id, out item);
        }

        /// <summary>
        /// Reads an edge's curve: its end connector and its chain of segments (lines and Bezier curves,
        /// the latter kept as the line to their end point), all relative to the edge's top left corner.
        /// </summary>
        private static void ParseEdgeLayout(XElement edgeLayout, SsisPath path)
        {
            var topLeft = edgeLayout.ParsePointF("TopLeft");
            var curve = edgeLayout.Descendants(LayoutEngineNamespace + "Curve").FirstOrDefault();
            var segments = curve?.Descendants(LayoutEngineNamespace + "SegmentCollection").FirstOrDefault();
            if (segments == null)
                return;

            path.ConnectorEnd = curve.ParsePointF("EndConnector", topLeft.X, topLeft.Y);
            path.Position = topLeft;
            path.HasLayoutInfo = true;

            var start = topLeft;
            foreach (var segment in segments.Elements())
            {
                var endAttribute = segment.Name.LocalName == "LineSegment" ? "End"
                    : segment.Name.LocalName == "CubicBezierSegment" ? "Point3" : null;
                if (endAttribute == null)
                    continue;

                var end = segment.ParsePointF(endAttribute, topLeft.X, topLeft.Y);
                path.Segments.Add(new PathSegment(start, end));
                start = end;
            }
        }

        private static void RunItemAction(IDictionary<Guid, SsisItem> tasks, string id, Action<SsisItem> action)
        {
            if (Guid.TryParse(StripBraces(id), out var guid) && tasks.TryGetValue(guid, out var item))
                action(item);
        }

        /// <summary>
        /// Layout ids are written as "{}{guid}" (XAML's escape); the leading "{}" is dropped.
        /// </summary>
        private static string StripBraces(string id)
        {
            return id != null && id.StartsWith("{}", StringComparison.Ordinal) && id.Length > 2 ? id.Substring(2) : id;
        }
    }
}
