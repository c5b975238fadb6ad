using System.ComponentModel;

namespace BatchRunner
{
  using System;
  using System.Collections.Generic;
  using System.Text;

  [Localizable(false)]
  internal abstract class DelimitedFormatter: GridRenderer
  {
    protected abstract char Delimiter {
      get;
    }

    protected DelimitedFormatter()
    {
    }

    public bool RequiresAlignment
    {
      get {
        return false;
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
      int num = columnCount - 1;
      char delimiter = Delimiter;
      if( headers != null )
        AppendRow( stringBuilder, num, headers, delimiter );
      foreach( string[] row in rows )
        AppendRow( stringBuilder, num, row, delimiter );
      return stringBuilder.ToString();
    }

    /// <summary>
    /// A cell is quoted only if it holds the delimiter, a carriage return or a line feed, or begins
    /// with a quote; embedded quotes are doubled only then.
    /// </summary>
    private static void AppendRow( StringBuilder outputBuilder, int rc, IList<string> row, char columnDelimiter )
    {
      // Loops to rc inclusive, so every column is written, and the delimiter goes only between
      // cells.
      for( int index = 0; index <= rc; ++index )
      {
        string str = row[index];
        // For example, with a comma delimiter, a"b stays a"b, while a",b becomes "a"",b".
        if( str.IndexOf( '"' ) >= 0 )
        {
          if( str[0] == '"' || str.IndexOf( columnDelimiter ) >= 0 || str.IndexOf( '\r' ) >= 0 || str.IndexOf( '\n' ) >= 0 )
          {
            outputBuilder.Append( '"' );
            outputBuilder.Append( str.Replace( "\"", "\"\"" ) );
            outputBuilder.Append( '"' );
          }
          else
            outputBuilder.Append( str );
        }
        else if( str.IndexOf( columnDelimiter ) >= 0 || str.IndexOf( '\r' ) >= 0 || str.IndexOf( '\n' ) >= 0 )
        {
          outputBuilder.Append( '"' );
          outputBuilder.Append( str );
          outputBuilder.Append( '"' );
        }
        else
          outputBuilder.Append( str );
        if( index < rc )
          outputBuilder.Append( columnDelimiter );
      }
      outputBuilder.AppendLine();
    }
  }
}
