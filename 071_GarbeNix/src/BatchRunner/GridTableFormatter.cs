/*
 * Renders rows as a boxed text table that pads each cell to its column width. Format sets the
 * order of output: a dashed border, then the header and another border when headers are given,
 * then every row, then a closing border. AppendRow and AppendSeparator read the same width list,
 * so the borders line up with the cells.
 */
using System.ComponentModel;

namespace BatchRunner
{
  using System.Collections.Generic;
  using System.Text;

  [Localizable(false)]
  internal class GridTableFormatter: GridRenderer
  {
    public GridTableFormatter()
    {
    }

    public bool RequiresAlignment
    {
      get {
        return true;
      }
    }

    public string Format( string[][] rows, string[] headers, int[] columnWidths, bool[] rightAligned, int columnCount )
    {
      var stringBuilder = new StringBuilder();
      int lastColumnIndex = columnCount - 1;
      if( headers != null )
      {
        AppendSeparator( columnWidths, stringBuilder, columnCount, lastColumnIndex );
        AppendRow( columnWidths, rightAligned, stringBuilder, columnCount, lastColumnIndex, headers );
      }
      AppendSeparator( columnWidths, stringBuilder, columnCount, lastColumnIndex );
      foreach( string[] row in rows )
        AppendRow( columnWidths, rightAligned, stringBuilder, columnCount, lastColumnIndex, row );
      AppendSeparator( columnWidths, stringBuilder, columnCount, lastColumnIndex );
      return stringBuilder.ToString();
    }

    private static void AppendRow( IList<int> columnWidths, IList<bool> rightAligned, StringBuilder outputBuilder, int columnCount, int lastColumnIndex, IList<string> row )
    {
      // With widths [3,2] and the left-aligned row ["ab","c"], this gives "| ab  | c  |", the same
      // twelve characters as the separator "+-----+----+".
      outputBuilder.Append( "| " );
      for( int index = 0; index < columnCount; ++index )
      {
        // Padding never shortens a cell, so a value wider than its column width pushes that row's
        // borders out of line with the separators.
        outputBuilder.Append( rightAligned[index] ? row[index].PadLeft( columnWidths[index] ) : row[index].PadRight( columnWidths[index] ) );
        if( index == lastColumnIndex )
          outputBuilder.AppendLine( " |" );
        else
          outputBuilder.Append( " | " );
      }
    }

    private static void AppendSeparator( IList<int> columnWidths, StringBuilder outputBuilder, int columnCount, int lastColumnIndex )
    {
      outputBuilder.Append( "+-" );
      for( int index = 0; index < columnCount; ++index )
      {
        outputBuilder.Append( new string( '-', columnWidths[index] ) );
        // With a column count of zero this loop never runs, so "+-" is appended with no line
        // break.
        if( index == lastColumnIndex )
          outputBuilder.AppendLine( "-+" );
        else
          outputBuilder.Append( "-+-" );
      }
    }
  }
}
