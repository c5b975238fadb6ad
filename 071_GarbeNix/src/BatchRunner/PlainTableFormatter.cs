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

    /// <summary>
    /// Aligned columns without borders, separated by two spaces, with a dash line only under the
    /// headers.
    /// </summary>
    public string Format(
      string[][] rows,
      string[] headers,
      int[] columnWidths,
      bool[] rightAligned,
      int columnCount )
    {
      var stringBuilder = new StringBuilder();
      int num = columnCount - 1;
      if( headers != null )
      {
        AppendRow( columnWidths, rightAligned, stringBuilder, num, headers );
        AppendSeparator( columnWidths, stringBuilder, num );
      }
      foreach( string[] row in rows )
        AppendRow( columnWidths, rightAligned, stringBuilder, num, row );
      return stringBuilder.ToString();
    }

    /// <summary>
    /// Here rc is the last column index; that cell is written unpadded so lines carry no trailing
    /// spaces.
    /// </summary>
    private static void AppendRow( IList<int> alignments, IList<bool> rightAligned, StringBuilder outputBuilder, int rc, IList<string> row )
    {
      for( int index = 0; index < rc; ++index )
      {
        outputBuilder.Append( rightAligned[index] ? row[index].PadLeft( alignments[index] ) : row[index].PadRight( alignments[index] ) );
        outputBuilder.Append( "  " );
      }
      // A column count of zero makes rc -1, and this index then throws.
      outputBuilder.AppendLine( row[rc] );
    }

    private static void AppendSeparator( IList<int> alignments, StringBuilder outputBuilder, int rc )
    {
      for( int index = 0; index < rc; ++index )
      {
        outputBuilder.Append( new string( '-', alignments[index] ) );
        outputBuilder.Append( "  " );
      }
      // The last dash run still uses the last column's width so the rule spans the widest cell.
      outputBuilder.AppendLine( new string( '-', alignments[rc] ) );
    }
  }
}
