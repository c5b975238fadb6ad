/*
 * Renders rows as an unbordered text table whose columns are padded to their widths and separated
 * by two spaces, with a dashed rule under the header when headers are given. AppendRow and
 * AppendSeparator use the same widths and gap, so the rule lines up with the cells.
 */
using System.ComponentModel;

namespace BatchRunner
{
  using System.Collections.Generic;
  using System.Text;

  [Localizable(false)]
  internal class PlainTableFormatter: GridRenderer
  {
    public PlainTableFormatter()
    {
    }

    public bool RequiresAlignment
    {
      get {
        return true;
      }
    }

    public string Format(
      string[][] rows,
      string[] headers,
      int[] columnWidths,
      bool[] rightAligned,
      int columnCount )
    {
      var stringBuilder = new StringBuilder();
      int lastColumnIndex = columnCount - 1;
      if( headers != null )
      {
        AppendRow( columnWidths, rightAligned, stringBuilder, lastColumnIndex, headers );
        AppendSeparator( columnWidths, stringBuilder, lastColumnIndex );
      }
      foreach( string[] row in rows )
        AppendRow( columnWidths, rightAligned, stringBuilder, lastColumnIndex, row );
      return stringBuilder.ToString();
    }

    /// <summary>
    /// The cell at lastColumnIndex is written unpadded so lines carry no trailing
    /// spaces.
    /// </summary>
    private static void AppendRow( IList<int> columnWidths, IList<bool> rightAligned, StringBuilder outputBuilder, int lastColumnIndex, IList<string> row )
    {
      // Only the columns before the last are padded, so a right-aligned flag on the last column
      // has no effect.
      for( int index = 0; index < lastColumnIndex; ++index )
      {
        outputBuilder.Append( rightAligned[index] ? row[index].PadLeft( columnWidths[index] ) : row[index].PadRight( columnWidths[index] ) );
        // This gap matches the one in AppendSeparator: with widths [3,2], the header ["id","n"]
        // becomes "id   n" above the rule "---  --".
        outputBuilder.Append( "  " );
      }
      // A column count of zero makes lastColumnIndex -1, and this index then throws.
      outputBuilder.AppendLine( row[lastColumnIndex] );
    }

    private static void AppendSeparator( IList<int> columnWidths, StringBuilder outputBuilder, int lastColumnIndex )
    {
      for( int index = 0; index < lastColumnIndex; ++index )
      {
        outputBuilder.Append( new string( '-', columnWidths[index] ) );
        outputBuilder.Append( "  " );
      }
      // The last rule segment spans the full column width even though the last cell above it is
      // not padded.
      outputBuilder.AppendLine( new string( '-', columnWidths[lastColumnIndex] ) );
    }
  }
}
