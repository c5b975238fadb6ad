/*
 * Forwards informational messages to an SSIS component-events sink and tags each one with a fixed
 * component name, so refresh code can report progress through the IEventContainer interface.
 */
using System;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Tasks.ExcelPowerRefresh
{
    public class ComponentEventsContainer : IEventContainer
    {
        private readonly IDTSComponentEvents _events;
        private readonly string _componentName;
        public ComponentEventsContainer(IDTSComponentEvents events, string componentName)
        {
            // Both arguments are required; a null for either throws right away.
            if (events == null) throw new ArgumentNullException("events");
            if (componentName == null) throw new ArgumentNullException("componentName");
            _events = events;
            _componentName = componentName;
        }
        public void FireInformation(string message)
        {
            // The fire-again flag returned by the sink is ignored.
            var fireAgain = false;
            _events.FireInformation(0, _componentName, message, string.Empty, 0, ref fireAgain);
        }
    }
}
