/*
 * Lists three query kinds; the two view kinds carry Description display text.
 */
using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.Sources.Dynamics
{
	public enum DynamicsQueryType
	{
		Entity = 0,
		[Description("Personal View")]
		PersonalView,
        [Description("System View")]
		SystemView
	}
}
