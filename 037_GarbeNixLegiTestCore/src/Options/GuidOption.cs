/*
 * Guid-valued option that defaults to Guid.Empty and is edited through a GuidOptionEditor.
 */
using System;
using GarbeNix.Common.Options;

namespace GarbeNix.LegiTest.Core.Options
{
	public class GuidOption : ComposedOption<Guid>
	{
		public GuidOption(string elementName, string title, string description)
			: base(elementName, title, description, Guid.Empty, new GuidOptionEditor())
		{
		}
	}
}
