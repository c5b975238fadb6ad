/*
 * Serializable holder that pairs a style string with two numeric identifiers.
 */
using System;

namespace GarbeNix.TaskFactory.Components.Destinations.Excel
{
	[Serializable]
	public class ExcelStyle
	{
		public uint StyleId { get; set; }
		public string Style { get; set; }
		public uint StyleIndex { get; set; }


		/// <summary>
		/// The formatId argument is stored in StyleId.
		/// </summary>
		public ExcelStyle(uint formatId, uint styleIndex, string style)
		{
			this.StyleId = formatId;
			this.StyleIndex = styleIndex;
			this.Style = style;
		}
	}
}
