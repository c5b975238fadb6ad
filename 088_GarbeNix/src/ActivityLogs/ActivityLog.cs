using GarbeNix.Common.Helper;
using GarbeNix.Common.Serialization;
using GarbeNix.UI.Activities;
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace ActivityLogs
{
    /// <summary>
    /// Defines a log that will be stored for every action the user performed.
    /// </summary>
    internal class ActivityLog : IXElementSerializable
    {
        #region Public Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityLog"/> class.
        /// </summary>
        /// <param name="startDateTimeUtc">The date time that the activity was started.</param>
        /// <param name="endDateTimeUtc">The date time that the activity has completed.</param>
        /// <param name="activityTitle">The title of the activity.</param>
        /// <param name="rootMessageNode">The root message node.</param>
        /// <exception cref="System.ArgumentNullException">
        /// activityTitle
        /// or
        /// rootMessageNode
        /// </exception>
        public ActivityLog(
            DateTime startDateTimeUtc,
            DateTime endDateTimeUtc,
            string activityTitle,
            ActivityMessageNode rootMessageNode)
        {
            // An empty title is rejected as if it were null, since the title later goes into the
            // log's file name.
            if (String.IsNullOrEmpty(activityTitle))
            {
                throw new ArgumentNullException("activityTitle");
            }

            if (rootMessageNode == null)
            {
                throw new ArgumentNullException("rootMessageNode");
            }

            this.RootMessageNode = rootMessageNode;
            this.ActivityTitle = activityTitle;
            this.EndDateTimeUtc = endDateTimeUtc;
            this.StartDateTimeUtc = startDateTimeUtc;
        }

        #endregion Public Constructors

        #region Internal Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityLog"/> class.
        /// </summary>
        internal ActivityLog()
        {
        }

        #endregion Internal Constructors

        #region Public Properties

        /// <summary>
        /// Gets the title of the activity.
        /// </summary>
        public string ActivityTitle { get; private set; }

        /// <summary>
        /// Gets a value that describes when the activity was completed.
        /// </summary>
        public DateTime EndDateTimeUtc { get; private set; }

        /// <summary>
        /// Gets the root message node that describes the overall result of the activity.
        /// </summary>
        public ActivityMessageNode RootMessageNode { get; private set; }

        /// <summary>
        /// Gets a value that describes when the activity started.
        /// </summary>
        public DateTime StartDateTimeUtc { get; private set; }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Populates the state of the object using the specified Xml element.
        /// </summary>
        /// <param name="element">The Xml element to populate the object's state from.</param>
        /// <exception cref="System.ArgumentNullException">element</exception>
        [Localizable(false)]
        public void FromXElement(XElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }

            // A missing attribute throws instead of leaving the default value, so a loaded log
            // always has a title and both times.
            if (!element.StoreChildAttribute("ActivityTitle", x => this.ActivityTitle = x))
            {
                throw new InvalidDataException("Could not find an activity title associated with the activity log.");
            }

            if (!element.ParseChildAttribute("StartDateTimeUtc", XAttributeParsers.DateTime(x => this.StartDateTimeUtc = x)))
            {
                throw new InvalidDataException("Could not find a start time associated with the activity log.");
            }

            if (!element.ParseChildAttribute("EndDateTimeUtc", XAttributeParsers.DateTime(x => this.EndDateTimeUtc = x)))
            {
                throw new InvalidDataException("Could not find an end time associated with the activity log.");
            }

            // Descendants searches the whole tree in document order, so the first match is the
            // topmost message node, the one ToXElement writes as a direct child.
            XElement rootMessageNode = element.Descendants(ActivityMessageNode.ElementTitle).FirstOrDefault();

            if (rootMessageNode == null)
            {
                throw new InvalidDataException("Could not find any messages associated with the activity log.");
            }

            // A new node replaces any root set earlier, so repeated loads do not merge messages.
            this.RootMessageNode = new ActivityMessageNode();
            this.RootMessageNode.FromXElement(rootMessageNode);
        }

        /// <summary>
        /// Returns an Xml element that represents the state of the object.
        /// </summary>
        /// <returns>An Xml element that represents the state of the object.</returns>
        [Localizable(false)]
        public XElement ToXElement()
        {
            // The element and attribute names must stay the same as those FromXElement reads, or
            // saved logs will no longer load.
            return new XElement(
                "ActivityLog",
                this.ActivityTitle.ToXAttribute("ActivityTitle"),
                this.StartDateTimeUtc.ToXAttribute("StartDateTimeUtc"),
                this.EndDateTimeUtc.ToXAttribute("EndDateTimeUtc"),
                this.RootMessageNode.ToXElement());
        }

        #endregion Public Methods
    }
}
