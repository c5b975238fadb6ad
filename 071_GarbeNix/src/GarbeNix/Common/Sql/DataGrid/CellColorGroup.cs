using System.Drawing;

namespace GarbeNix.Common.Sql.DataGrid
{
	/// <summary>
	/// Used by StyleDataGrid to format a group of columns having the same contents
	/// </summary>
	public class CellColorGroup
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="CellColorGroup"/> class.
		/// </summary>
		/// <param name="foreColor">Color of the fore.</param>
		/// <param name="backColor0">Color of the back color0.</param>
		/// <param name="backColor1">Color of the back color1.</param>
		public CellColorGroup(Color foreColor, Color backColor0, Color backColor1)
		{
			// Color is a struct, so the group holds its own copies. The private setters mean the
			// three colors cannot change after construction, and a group can be shared between
			// columns without one caller altering another's formatting.
			ForeColor = foreColor;
			BackColor0 = backColor0;
			BackColor1 = backColor1;
		}

		/// <summary>
		/// Gets the color of the back color0.
		/// </summary>
		/// <value>
		/// The color of the back color0.
		/// </value>
		public Color BackColor0 { get; private set; }

		/// <summary>
		/// Gets the color of the back color1.
		/// </summary>
		/// <value>
		/// The color of the back color1.
		/// </value>
		public Color BackColor1 { get; private set; }

		/// <summary>
		/// Gets the color of the fore.
		/// </summary>
		/// <value>
		/// The color of the fore.
		/// </value>
		public Color ForeColor { get; private set; }
	}
}
