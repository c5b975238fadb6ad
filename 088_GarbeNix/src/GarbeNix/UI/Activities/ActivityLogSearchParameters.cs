/*
 * Holds fixed search criteria and tests an activity log against them: each criterion that is set
 * must match, and unset ones are ignored.
 */
using System;
using ActivityLogs;
using GarbeNix.Common.Messages;
using GarbeNix.UI.Activities;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Events;

namespace GarbeNix.UI.Activities
{
	public class ActivityLogSearchParameters
    {
		public ActivityLogSearchParameters(DateTime? startDate, DateTime? endDate, string activityTitlePart, string messagePart, StatusMessageType? endingStatus)
        {
			this.EndingStatus = endingStatus;
			this.MessagePart = messagePart;
			this.ActivityTitlePart = activityTitlePart;
			this.EndDate = endDate;
            this.StartDate = startDate;
        }

		public string ActivityTitlePart
		{
			get;
			private set;
		}

		public DateTime? EndDate
		{
			get;
			private set;
		}

		public StatusMessageType? EndingStatus
		{
			get;
			private set;
		}

		public string MessagePart
		{
			get;
			private set;
		}

		public DateTime? StartDate
		{
			get;
			private set;
		}
		
		/// <summary>
		/// Determines whether the specified log satisfies the search parameters.
		/// </summary>
		/// <param name="log">The log.</param>
		/// <returns><c>true</c> if the parameters match, otherwise <c>false</c>.</returns>
		internal bool Match(ActivityLog log)
		{
			// Match the ending message type first, because it's the cheapest.
			if (this.EndingStatus.HasValue)
			{
				// The root node's message type serves as the log's ending status, so a log without
				// a root node cannot match a requested status.
				if (log.RootMessageNode == null)
				{
					return false;
				}

				if (this.EndingStatus.Value != log.RootMessageNode.MessageType)
				{
					return false;
				}
			}

			if (!string.IsNullOrEmpty(this.ActivityTitlePart))
			{
				if (log.ActivityTitle == null)
				{
					return false;
				}

				// Case-insensitive substring test; a null or empty title part applies no title
				// filter.
				if (log.ActivityTitle.IndexOf(this.ActivityTitlePart, StringComparison.OrdinalIgnoreCase) < 0)
				{
					return false;
				}
			}

			if (!string.IsNullOrEmpty(this.MessagePart))
			{
				if (log.RootMessageNode == null)
				{
					return false;
				}

				bool matchFound = false;

				var messageNodeRecurser = new Recursor<ActivityMessageNode>();

				// Runs for each node visited from the root; a node whose text contains the part,
				// ignoring case, records a match and sets SkipChildren for that node.
				messageNodeRecurser.PreRecurseItem += (sender, args) =>
				{
					if (args.Item.Text != null && args.Item.Text.IndexOf(this.MessagePart, StringComparison.OrdinalIgnoreCase) >= 0)
					{
						args.SkipChildren = true;
						matchFound = true;
					}
				};

				messageNodeRecurser.RecurseWithTopLevelEvents(log.RootMessageNode);

				// The message check comes last, so once the earlier criteria have passed, its
				// result decides the match.
				return matchFound;
			}

			return true;
		}
	}
}
