/*
 * Passes information messages from the Excel refresh code to an SSIS component-events sink,
 * tagging each one with the component name given at construction.
 */
#region using

using System;

using Microsoft.SqlServer.Dts.Runtime;

#endregion

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
	public class ComponentEventsContainer : IEventContainer
	{
		private readonly IDTSComponentEvents _events;
		private readonly string _componentName;

		/// <summary>
		/// Both arguments must be non-null; an empty component name is accepted.
		/// </summary>
		public ComponentEventsContainer(IDTSComponentEvents events, string componentName)
		{
			if (events == null)
			{
				throw new ArgumentNullException("events");
			}

			if (componentName == null)
			{
				throw new ArgumentNullException("componentName");
			}

			_events = events;
			_componentName = componentName;
		}

		#region IEventContainer Members

		public void FireInformation(string message)
		{
			// The fireAgain flag returned by the events sink is received here but never read.
			var result = false;

			_events.FireInformation(0, _componentName, message, string.Empty, 0, ref result);
		}

		#endregion
	}
}
