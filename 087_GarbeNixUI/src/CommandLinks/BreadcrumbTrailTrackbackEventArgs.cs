/*
 * Event data that carries the breadcrumb item given to its constructor.
 */
using System;

namespace GarbeNix.UI.CommandLinks
{
	public class BreadcrumbTrailTrackbackEventArgs : EventArgs
	{
		public BreadcrumbTrailTrackbackEventArgs(BreadcrumbTrailItem item)
		{
			Item = item;
		}

		public BreadcrumbTrailItem Item { get; private set; }
	}
}
