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

    /// <summary>
    /// Draws a boxed grid. Headers, when present, get their own box above the rows, so a header
    /// grid has four separator lines and a headerless one has two.
    /// </summary>
    public string Format( string[][] rows, string[] headers, int[] columnWidths, bool[] rightAligned, int columnCount )
    {
      var stringBuilder = new StringBuilder();
      int length = columnCount;
      // Index of the last column, used to close each line with " |" or "-+" instead of a column
      // divider.
      int num = length - 1;
      if( headers != null )
      {
        AppendSeparator( columnWidths, stringBuilder, length, num );
        AppendRow( columnWidths, rightAligned, stringBuilder, length, num, headers );
      }
      AppendSeparator( columnWidths, stringBuilder, length, num );
      foreach( string[] row in rows )
        AppendRow( columnWidths, rightAligned, stringBuilder, length, num, row );
      AppendSeparator( columnWidths, stringBuilder, length, num );
      return stringBuilder.ToString();
    }

    /// <summary>
    /// Pads each cell to its column width, on the left when right aligned; cells longer than the
    /// width are not cut.
    /// </summary>
    private static void AppendRow( IList<int> alignments, IList<bool> rightAligned, StringBuilder outputBuilder, int rc, int rcMinus1, IList<string> row )
    {
      outputBuilder.Append( "| " );
      for( int index = 0; index < rc; ++index )
      {
        // For example, width 5, "ab" becomes "   ab" right aligned or "ab   " left aligned.
        outputBuilder.Append( rightAligned[index] ? row[index].PadLeft( alignments[index] ) : row[index].PadRight( alignments[index] ) );
        if( index == rcMinus1 )
          outputBuilder.AppendLine( " |" );
        else
          outputBuilder.Append( " | " );
      }
    }

    private static void AppendSeparator( IList<int> alignments, StringBuilder outputBuilder, int rc, int rcMinus1 )
    {
      outputBuilder.Append( "+-" );
      for( int index = 0; index < rc; ++index )
      {
        // Dashes match the padded cell width, and the "-+-" divider matches the " | " between
        // cells, so borders line up.
        outputBuilder.Append( new string( '-', alignments[index] ) );
        if( index == rcMinus1 )
          outputBuilder.AppendLine( "-+" );
        else
          outputBuilder.Append( "-+-" );
      }
    }
  }
}
