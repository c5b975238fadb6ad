/*
 * Applies layout stored in SSIS 2008 designer XML to package items that already exist. A layout
 * cache maps an id to an XML string, RunCoreLayoutElementActions parses that string, and a
 * dispatcher handles each ddscontrol element according to its controlprogid prefix. Node shapes
 * give a position and a size, polyline shapes become path segments, and text shapes are decoded
 * from a hex stream into annotation strings. Items are found by GUID key in the task dictionary
 * or, for data flow, by the trailing number of a LogicalObject path, and every coordinate is
 * divided by HiMapDivisor.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using Microsoft.SqlServer.Dts.Runtime;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;
using GarbeNix.Common.Enums;
using PackageCrypto;

namespace SSIS2008Provider.Parser
{
    /// <summary>
    /// The class holds no state. Every method works only on the dictionaries, lists and XML
    /// elements it is given, and it changes the items in them in place.
    /// </summary>
    [Localizable(false)]
    public static class SsisPackageParser
    {

        #region Constants
        /// <summary>
        /// Each prefix is compared with a control's controlprogid using a case-insensitive
        /// StartsWith, so any text after the prefix does not matter.
        /// </summary>
        private const string ControlFlowNodeProgIdPrefix = "DdsShapes.DdsContainerObjectManagedBridge";
        private const string DataFlowNodeProgIdPrefix = "DdsShapes.DdsObjectManagedBridge";
        private const string PathPrefix = "MSDDS.Polyline";
        private const string AnnotationProgIdPrefix = "MSDDS.Text";

        /// <summary>
        /// Description:
        /// SSIS 2008 divides (x,y,w,h) values of Left,Top,Width,Height of Nodes and Path segments in MSDDS control (in MSXML) by HiMap value (in MSDDS control) to make the diagram looks the same on devices with different resolutions
        /// </summary>
        private const float HiMapDivisor = 25.0F;

        /// <summary>
        /// Parse abcde01C-grgr-0_fe -> 28
        /// </summary>
        /// <param name="componentIdPath">
        /// SSIS 2005 component id is a number in a string format.
        /// SSIS 2008 attribute id is a long string which represents the path to the component.
        /// For example: abcde01C-grgr-0_fe/wer_eu/6C5D67A721C919/7C5D67A721C919/3B5D67A721C919/0953571ADD1F7A/28
        /// Here 28 is the SSIS 2005 component id which we are looking for
        /// </param>
        /// <returns> 28 </returns>
        private static int ParseComponentIdOf2008Component(string componentIdPath)
        {

            {
                // Only blank input throws. Any other input that does not end in an Int32 segment
                // returns -1.
                if (string.IsNullOrWhiteSpace(componentIdPath))
                    throw new ArgumentNullException("componentIdPath");


                componentIdPath = componentIdPath.RemoveNullCharacters();

                // With no '/' in the input, LastIndexOf gives -1 and startIndex is 0, which fails
                // the check below. A trailing '/' leaves an empty substring that TryParse rejects.
                // Both cases return -1. For "a/b/28", startIndex is 4 and the result is 28.
                int startIndex = componentIdPath.LastIndexOf('/') + 1;
                if (startIndex > 0 && startIndex <= componentIdPath.Length)
                {
                    int result;
                    if (Int32.TryParse(componentIdPath.Substring(startIndex), out result))
                    {
                        return result;
                    }
                }
                return -1;
            }
            #endregion
        }


        /// <summary>
        /// Runs action on each direct ddscontrol child of the first dds element found anywhere in
        /// the cached layout for id. A missing key, XML that fails to parse, or no dds element all
        /// end quietly with no action run.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "External exception types unknown.")]
        private static void RunCoreLayoutElementActions(IDictionary<string, string> layoutCache, string id, Action<XElement> action)
        {
            string control;
            if (!layoutCache.TryGetValue(id, out control))
                return;

            XElement layout;
            try
            {
                layout = XElement.Parse(control);
            }
            catch
            {
                // some error while parsing xml string control, still continue
                return;
            }
            XElement dds = layout.Descendants("dds").FirstOrDefault();
            if (dds != null)
                dds.Elements("ddscontrol").Each(action);
        }

        /// <summary>
        /// Visits every DataFlowDiagram among the task values, looking up each layout under the
        /// diagram's Id in Guid "B" format (hyphenated hex in braces). Node shapes are matched to
        /// SsisComponent items and polylines to SsisDataflowPath items. Text goes into that
        /// diagram's own Annotations list. A diagram with no cached layout is skipped.
        /// </summary>
        public static void ApplyDataFlowLayout(IDictionary<string, string> layoutCache, IDictionary<Guid, SsisItem> tasks)
        {
            if (tasks == null)
                throw new ArgumentNullException("tasks");

            // Data flow ShapeIds are "Components", "Annotations" and "Path Info" for edges.
            foreach (DataFlowDiagram dataflowTask in tasks.Values.OfType<DataFlowDiagram>())
            {
                // 2008 style layout
                IList<SsisItem> items = dataflowTask.Items;
                IList<string> annotations = dataflowTask.Annotations;
                RunCoreLayoutElementActions(layoutCache, dataflowTask.Id.ToString("B"), element =>
                {
                    // A control with no controlprogid, or one that matches none of the three
                    // prefixes below, is ignored.
                    string controlProgId = element.GetChildAttributeValue("controlprogid");
                    if (string.IsNullOrEmpty(controlProgId))
                        return;

                    if (controlProgId.StartsWith(DataFlowNodeProgIdPrefix, StringComparison.OrdinalIgnoreCase))
                    {
                        ApplyDataFlowNodeProperties(items, element);
                    }
                    else if (controlProgId.StartsWith(PathPrefix, StringComparison.OrdinalIgnoreCase))
                    {
                        ApplyDataFlowPathProperties(items, element);
                    }
                    else if (controlProgId.StartsWith(AnnotationProgIdPrefix, StringComparison.OrdinalIgnoreCase))
                    {

                        ExtractAnnotation(annotations, element);
                    }
                });
            }
        }

        /// <summary>
        /// Converts one hex digit character to its value: '7' gives 7, 'C' gives 12 and 'f' gives
        /// 15. Other characters are not rejected; they follow the same arithmetic, so 'G' gives 16.
        /// </summary>
        private static int ExtractNibble(string source, int position)
        {
            int c = source[position];


            if (c >= 'A')
            {
                if (c >= 'a')
                    return (c - 'a') + 10;
                return (c - 'A') + 10;
            }
            return (c - '0');
        }
        /// <summary>
        /// Reads two hex digits, high digit first: "4D" gives (4 &lt;&lt; 4) + 13 = 77. Positions
        /// count characters of the hex text, so one byte spans two positions.
        /// </summary>
        private static int ExtractByte(string source, int position)
        {
            int highNibble = ExtractNibble(source, position);
            int lowNibble = ExtractNibble(source, position + 1);
            return (highNibble << 4) + lowNibble;
        }

        /// <summary>
        /// Passes the binary attribute found through the first ddsxmlobjectstreaminitwrapper to the
        /// decoder. Nothing is added when the wrapper is missing or the attribute is empty.
        /// </summary>
        private static void ExtractAnnotation(ICollection<string> annotations, XContainer element)
        {
            // The annotation is base-64 encoded and within the tags

            // <ddsxmlobjectstreaminitwrapper>
            //    <ddsobjectxmlobjectstreaminitwrapper 
            //       class="string" 
            //       binary="424D8000000000000008E20400000000000076000000280000009F000000A...." 
            //       />
            // </ddsxmlobjectstreaminitwrapper>
            XElement wrapper = element.Descendants("ddsxmlobjectstreaminitwrapper").FirstOrDefault();
            if (wrapper == null)
                return;

            string binary = wrapper.GetChildAttributeValue("binary");
            if (string.IsNullOrEmpty(binary))
                return;

            ExtractAnnotationFromBinaryStream(annotations, binary);
        }

        /// <summary>
        /// Decodes one string from hex text. The byte at hex position 84 gives a skip count, and
        /// the 16-bit length (low byte first) sits after position 86 plus that skip. The characters
        /// follow as four-digit little-endian pairs. Any failed bounds check returns without adding
        /// anything.
        /// </summary>
        private static void ExtractAnnotationFromBinaryStream(ICollection<string> annotations, string binaryStream)
        {
            const int offsetLongestStringLength = 84;
            const int offsetOfStrings = 86;

            // The text is too short to hold even the byte read at position 84.
            if (binaryStream.Length < offsetOfStrings)
            {
                return;
            }

            int longestStringLength = ExtractByte(binaryStream, offsetLongestStringLength);

            // Each character in the string is 2 bytes in size, 
            // but we also need a terminator byte before the next which is 0
            int addressOfStringLength = offsetOfStrings + (longestStringLength * 2);
            // Worked example: a value of 10 at position 84 puts the length at 86 + 20 = 106 and
            // the first character at 110.
            int addressOfFirstCharacter = addressOfStringLength + (2 * 2); // the length takes 2 bytes of 2 hex digits each.
            if (binaryStream.Length < addressOfFirstCharacter)
            {
                return;
            }

            // Annotation can be longer than 256 characters, so we need special processing.
            int lowByteData = ExtractByte(binaryStream, addressOfStringLength);
            int highByteData = ExtractByte(binaryStream, addressOfStringLength + 2);
            // Low byte first: bytes 0x2C then 0x01 give 0x012C, which is 300 characters.
            int stringLength = (highByteData << 8) + lowByteData;
            // Each character needs four hex digits, so 300 characters need 1200 more positions. A
            // truncated stream adds nothing, not a partial string.
            if (binaryStream.Length < addressOfFirstCharacter + (stringLength * 4))
            {
                return;
            }

            var stringBuilder = new StringBuilder(stringLength);
            int characterIndex = addressOfFirstCharacter;
            for (int i = 0; i < stringLength; i++)
            {
                lowByteData = ExtractByte(binaryStream, characterIndex);
                // "4100" gives low byte 0x41 and high byte 0x00, so the character U+0041, 'A'.
                char nextChar = (char)((ExtractByte(binaryStream, characterIndex + 2) << 8) + lowByteData);
                stringBuilder.Append(nextChar);
                characterIndex += 2 * 2;
            }

            // A length of zero leaves the builder empty, so empty annotations are never added.
            if (stringBuilder.Length > 0)
            {
                annotations.Add(stringBuilder.ToString());
            }
        }

        /// <summary>
        /// Since in SSIS 2008, layout info is stored centrally instead of together with actual items. We'll check both
        /// </summary>
        /// <param name="layoutCache"></param>
        /// <param name="tasks"></param>
        public static void ApplyControlAndDataFlowLayout(IDictionary<string, string> layoutCache, IDictionary<Guid, SsisItem> tasks, string id, IList<string> annotations)
        {
            // Lays out the flow cached under id first. At this level, both container and data-flow
            // node shapes are looked up by LogicalObject GUID among tasks, and polylines become
            // precedence-constraint paths. Afterwards, the data flow pass reads each diagram's
            // layout under that diagram's own Id.
            RunCoreLayoutElementActions(layoutCache, id, element =>
            {
                string controlProgId = element.GetChildAttributeValue("controlprogid");
                if (string.IsNullOrEmpty(controlProgId))
                    return;

                if (controlProgId.StartsWith(ControlFlowNodeProgIdPrefix, StringComparison.OrdinalIgnoreCase)
                    || controlProgId.StartsWith(DataFlowNodeProgIdPrefix, StringComparison.OrdinalIgnoreCase))
                {
                    ApplyControlFlowNodeProperties(tasks, element);
                }
                else if (controlProgId.StartsWith(PathPrefix, StringComparison.OrdinalIgnoreCase))
                {
                    ApplyPrecedenceConstraintProperties(tasks, element);
                }
                else if (controlProgId.StartsWith(AnnotationProgIdPrefix, StringComparison.OrdinalIgnoreCase))
                {
                    ExtractAnnotation(annotations, element);
                }
            });
            ApplyDataFlowLayout(layoutCache, tasks);
        }
        /// <summary>
        /// Get SSIS 2008 property value from "property" node
        /// </summary>
        /// <param name="elements">"property" node element</param>
        /// <param name="propertyName">name of the property that we are looking for</param>
        /// <param name="value">out the property value</param>
        /// <returns> true if find the property with the same name, false if fail</returns>
        private static bool GetPropertyValue(IEnumerable<XElement> elements, string propertyName, out string value)
        {
            // Takes only the first property whose name matches case-insensitively. If that element
            // has no value attribute, the result is false, even when a later element with the same
            // name has one.
            XElement propertyElement = elements.FirstOrDefault(p => string.Equals(p.GetChildAttributeValue("name"), propertyName, StringComparison.OrdinalIgnoreCase));
            if (propertyElement != null)
            {
                string foundValue = null;
                if (propertyElement.StoreChildAttribute("value", x => foundValue = x))
                {
                    value = foundValue;
                    return true;
                }
            }

            value = null;
            return false;
        }

        // out value is not support in anonymous delegate.
        private static bool GetPropertyValue<T>(IEnumerable<XElement> elements, string propertyName, Func<Action<T>, Func<string, bool>> parser, out T value)
        {
            // The parser factory, such as XAttributeParsers.Int32 or XAttributeParsers.Guid,
            // receives a setter for the local foundValue and returns the test run on the value
            // attribute. The out parameter is copied from that local only when the test succeeds.
            XElement propertyElement = elements.FirstOrDefault(p => string.Equals(p.GetChildAttributeValue("name"), propertyName, StringComparison.OrdinalIgnoreCase));
            if (propertyElement != null)
            {
                T foundValue = default(T);
                if (propertyElement.ParseChildAttribute("value", parser(x => foundValue = x)))
                {
                    value = foundValue;
                    return true;
                }
            }

            value = default(T);
            return false;
        }

        /// <summary>
        /// Parse SSIS2008 edge layout info
        /// </summary>
        private static void ParseEdgeLayout(XElement element, SsisPath path)
        {
            if (element == null)
                throw new ArgumentNullException("element");

            int left = 0, top = 0;

            if (!element.ParseChildAttribute("left", XAttributeParsers.Int32(x => left = x)))
                left = 0;

            if (!element.ParseChildAttribute("top", XAttributeParsers.Int32(x => top = x)))
                top = 0;

            // A missing or unparsable left or top counts as 0. Left 2500 and top 500 give position
            // (100, 20).
            PointF position = new PointF(left / HiMapDivisor, top / HiMapDivisor);

            // Without a connector element, the path keeps whatever layout it had before.
            XElement connector = element.Descendants("connector").FirstOrDefault();
            if (connector == null)
                return;

            List<PointF> points = new List<PointF>();
            // A point is kept only when both x and y parse; one missing either coordinate is
            // dropped, not zeroed.
            foreach (XElement currentPoint in connector.Elements("point"))
            {
                float x = 0, y = 0;
                if (currentPoint.ParseChildAttribute("x", XAttributeParsers.Single(value => x = value))
                    && currentPoint.ParseChildAttribute("y", XAttributeParsers.Single(value => y = value)))
                {
                    points.Add(new PointF(x / HiMapDivisor, y / HiMapDivisor));
                }
            }

            // One point or none cannot form a segment, so the path is left untouched, including
            // its Position.
            if (points.Count < 2)
                return;

            // This is recorded before the final point is moved below, so ConnectorEnd keeps the
            // unshifted end.
            path.ConnectorEnd = points.Last();

            //get last shift linearly
            path.Position = position;
            path.HasLayoutInfo = true;

            PointF end = points.Last();
            PointF start = points[points.Count - 2];
            float distance = PackageItemRenderer.DistanceFrom(start, end);
            float angle = PackageItemRenderer.AngleFrom(start, end);
            // The shift is capped at the last segment's length, so a 4-unit segment shifts by 4
            // and a 20-unit one by 7.5. The projected point replaces the final point used for the
            // segments. With n points, n-1 segments are appended to the existing list without
            // clearing it.
            float shift = Math.Min(distance, 7.5f);
            points[points.Count - 1] = PackageItemRenderer.Project(end, angle, shift);

            //generate segments points-to-points
            for (int i = 1; i < points.Count; i++)
                path.Segments.Add(new PathSegment(points[i - 1], points[i]));
        }

        /// <summary>
        /// Parse SSIS 2008 path properties
        /// </summary>
        private static void ApplyDataFlowPathProperties(IEnumerable<SsisItem> paths, XElement element)
        {
            // The position is read before the id lookup. LogicalObject ".../28" selects the first
            // SsisDataflowPath with PathId 28, and an unmatched id changes nothing.
            PointF position = ParsePathPosition(element);

            IEnumerable<XElement> properties = element.Descendants("property");
            string componentIdPath;
            if (!GetPropertyValue(properties, "LogicalObject", out componentIdPath))
                return;

            int pathId = ParseComponentIdOf2008Component(componentIdPath);
            var path = paths.OfType<SsisDataflowPath>().FirstOrDefault(x => x.PathId == pathId);
            if (path != null)
            {
                // apply path shape
                ParseEdgeLayout(element, path);
                // Setting these again here marks the path as laid out even when ParseEdgeLayout
                // returned early for lack of a connector or of two points.
                path.Position = position;
                path.HasLayoutInfo = true;
            }
        }

        /// <summary>
        /// Parse right attributes for nodes
        /// </summary>
        private static PointF ParsePathPosition(XElement element)
        {
            // Only left and top are read. Each falls back to 0 on its own before the division by
            // HiMapDivisor.
            int left = 0, top = 0;

            if (!element.ParseChildAttribute("left", XAttributeParsers.Int32(value => left = value)))
                left = 0;
            if (!element.ParseChildAttribute("top", XAttributeParsers.Int32(value => top = value)))
                top = 0;

            return new PointF(left / HiMapDivisor, top / HiMapDivisor);
        }

        /// <summary>
        /// Parse SSIS 2008 nodes (only for Dataflow)
        /// </summary>
        private static void ApplyDataFlowNodeProperties(IEnumerable<SsisItem> components, XElement element)
        {
            // The component is chosen by comparing the trailing number of its LogicalObject path
            // with ComponentId, and the first match wins. An unmatched id leaves every component
            // unchanged.
            RectangleF itemRect = ParseItemRect(element);

            IEnumerable<XElement> properties = element.Descendants("property");
            string componentIdPath;
            if (!GetPropertyValue(properties, "LogicalObject", out componentIdPath))
                return;

            int componentId = ParseComponentIdOf2008Component(componentIdPath);
            var component = components.OfType<SsisComponent>().FirstOrDefault(x => x.ComponentId == componentId);
            if (component != null)
            {
                // Apply to Image
                component.Size = itemRect.Size;
                component.Position = itemRect.Location;
                component.HasLayoutInfo = true;
            }
        }

        /// <summary>
        /// Parse SSIS 2008 item layout info
        /// </summary>
        private static RectangleF ParseItemRect(XElement element)
        {
            // Each of the four values falls back to 0 on its own. Left 1000, top 250, width 2500
            // and height 625 give (40, 10, 100, 25).
            int left = 0, top = 0, width = 0, height = 0;

            if (!element.ParseChildAttribute("left", XAttributeParsers.Int32(value => left = value)))
                left = 0;
            if (!element.ParseChildAttribute("top", XAttributeParsers.Int32(value => top = value)))
                top = 0;
            if (!element.ParseChildAttribute("width", XAttributeParsers.Int32(value => width = value)))
                width = 0;
            if (!element.ParseChildAttribute("height", XAttributeParsers.Int32(value => height = value)))
                height = 0;

            return new RectangleF(left / HiMapDivisor, top / HiMapDivisor, width / HiMapDivisor, height / HiMapDivisor);
        }

        /// <summary>
        /// Parse SSIS 2008 Control flow or ForEach DataFlow task shapes
        /// </summary>
        private static void ApplyControlFlowNodeProperties(IDictionary<Guid, SsisItem> tasks, XElement element)
        {
            // step 1: parse CFnode layout
            RectangleF itemRect = ParseItemRect(element);

            // step 2: process each "property" node for id and other info
            List<XElement> properties = element.Descendants("property").ToList();
            // The properties are materialised as a list because they are searched up to three
            // times. A LogicalObject that is not a GUID, or a GUID absent from tasks, leaves
            // everything unchanged.
            Guid taskLogicalObject;
            if (!GetPropertyValue(properties, "LogicalObject", XAttributeParsers.Guid, out taskLogicalObject))
            {
                return;
            }

            // step 3: assign layout to the found the task shape
            SsisItem cfnode;
            if (tasks.TryGetValue(taskLogicalObject, out cfnode))
            {
                // if it's container, we need to set extra fields for header height and expand or not
                SsisContainer container = cfnode as SsisContainer;
                // CaptionHeight 500 gives a header height of 20, and a missing value uses 43,
                // which gives 1.72. A Collapsed value that is missing or 0 means expanded; any
                // other value means collapsed.
                if (container != null)
                {
                    int caption_height;
                    const int default_header_height = 43;

                    if (!GetPropertyValue(properties, "CaptionHeight", XAttributeParsers.Int32, out caption_height))
                        caption_height = default_header_height;

                    int collapsed;
                    if (!GetPropertyValue(properties, "Collapsed", XAttributeParsers.Int32, out collapsed))
                        collapsed = 0;

                    container.HeaderHeight = caption_height / HiMapDivisor;
                    container.IsExpanded = collapsed == 0;
                }

                cfnode.Size = itemRect.Size;
                cfnode.Position = itemRect.Location;
                cfnode.HasLayoutInfo = true; // set true so that the node drawing will just focus on layout data
            }
        }

        /// <summary>
        /// Parse SSIS 2008 precedence constrait shapes
        /// </summary>
        private static void ApplyPrecedenceConstraintProperties(IDictionary<Guid, SsisItem> tasks, XElement element)
        {
            // Only an item with the matching GUID that is an SsisPrecedenceConstraint gets this
            // shape. Any other item with that id is left alone.
            PointF position = ParsePathPosition(element);

            IEnumerable<XElement> properties = element.Descendants("property");
            Guid logicalObjectId;
            if (!GetPropertyValue<Guid>(properties, "LogicalObject", XAttributeParsers.Guid, out logicalObjectId))
                return;


            SsisItem item;
            if (tasks.TryGetValue(logicalObjectId, out item))
            {
                SsisPrecedenceConstraint path = item as SsisPrecedenceConstraint;
                if (path != null)
                {
                    // apply path shape
                    ParseEdgeLayout(element, path);
                    // As with data flow paths, these are set even when ParseEdgeLayout added no
                    // segments.
                    path.Position = position;
                    path.HasLayoutInfo = true;
                }
            }
        }
    }
}
