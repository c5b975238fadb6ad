/*
 * Records one finished activity as a title, UTC start and end times and a tree of messages under
 * one root ActivityMessageNode, and converts it to and from XML. The public constructor builds a
 * log in memory. The parameterless one leaves every property empty, so that FromXElement can fill
 * it from an "ActivityLog" element that ToXElement wrote.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;

namespace GarbeNix.UI.Activities
{
    internal class ActivityLog : IXElementSerializable
    {
        /// <summary>
        /// Leaves RootMessageNode null, so FromXElement must run before ToXElement, which
        /// dereferences it.
        /// </summary>
        internal ActivityLog()
        {
        }

        public ActivityLog(DateTime startDateTimeUtc, DateTime endDateTimeUtc, string activityTitle, ActivityMessageNode rootMessageNode)
        {
            // An empty title is rejected as well as a null one; the end time is not checked
            // against the start time.
            if (string.IsNullOrEmpty(activityTitle)) { throw new ArgumentNullException("activityTitle"); }
            if (rootMessageNode == null) { throw new ArgumentNullException("rootMessageNode"); }

            RootMessageNode = rootMessageNode;
            ActivityTitle = activityTitle;
            EndDateTimeUtc = endDateTimeUtc;
            StartDateTimeUtc = startDateTimeUtc;
        }

        public DateTime StartDateTimeUtc { get; private set; }
        
        public DateTime EndDateTimeUtc { get; private set; }

        public string ActivityTitle { get; private set; }
        
        public ActivityMessageNode RootMessageNode { get; private set; }

        [Localizable(false)]
        public XElement ToXElement()
        {
            return new XElement(
                "ActivityLog",
                XAttributeProducers.ToXAttribute(ActivityTitle, "ActivityTitle"),
                XAttributeProducers.ToXAttribute(StartDateTimeUtc, "StartDateTimeUtc"),
                XAttributeProducers.ToXAttribute(EndDateTimeUtc, "EndDateTimeUtc"),
                RootMessageNode.ToXElement());
        }

        [Localizable(false)]
        public void FromXElement(XElement element)
        {
            if (element == null) { throw new ArgumentNullException("element"); }
            // Each read stops at the first missing attribute, so a failed load may leave earlier
            // properties already set.
            if (!element.StoreChildAttribute("ActivityTitle", x => ActivityTitle = x)) { throw new InvalidDataException("Could not find an activity title associated with the activity log."); }
            if (!element.ParseChildAttribute("StartDateTimeUtc", XAttributeParsers.DateTime(x => StartDateTimeUtc = x))) { throw new InvalidDataException("Could not find a start time associated with the activity log."); }
            if (!element.ParseChildAttribute("EndDateTimeUtc", XAttributeParsers.DateTime(x => EndDateTimeUtc = x))) { throw new InvalidDataException("Could not find an end time associated with the activity log."); }
            
            // Descendants searches at any depth and takes the first message element in document
            // order; deserializing that element rebuilds the whole message tree.
            var messageElement = element.Descendants(ActivityMessageNode.ElementTitle).FirstOrDefault();
            if (messageElement == null) { throw new InvalidDataException("Could not find any messages associated with the activity log."); }
            
            RootMessageNode = new ActivityMessageNode();
            RootMessageNode.FromXElement(messageElement);
        }
    }
}
