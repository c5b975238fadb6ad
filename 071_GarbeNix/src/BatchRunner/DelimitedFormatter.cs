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
      int lastColumnIndex = columnCount - 1;
      char delimiter = Delimiter;
      if( headers != null )
        AppendRow( stringBuilder, lastColumnIndex, headers, delimiter );
      foreach( string[] row in rows )
        AppendRow( stringBuilder, lastColumnIndex, row, delimiter );
      return stringBuilder.ToString();
    }

    /// <summary>
    /// A cell is quoted only if it holds the delimiter, a carriage return or a line feed, or begins
    /// with a quote; embedded quotes are doubled only then.
    /// </summary>
    private static void AppendRow( StringBuilder outputBuilder, int lastColumnIndex, IList<string> row, char columnDelimiter )
    {
      // Loops to lastColumnIndex inclusive, so every column is written, and the delimiter goes only between
      // cells.
      for( int index = 0; index <= lastColumnIndex; ++index )
      {
        string cell = row[index];
        // For example, with a comma delimiter, a"b stays a"b, while a",b becomes "a"",b".
        if( cell.IndexOf( '"' ) >= 0 )
        {
          if( cell[0] == '"' || cell.IndexOf( columnDelimiter ) >= 0 || cell.IndexOf( '\r' ) >= 0 || cell.IndexOf( '\n' ) >= 0 )
          {
            outputBuilder.Append( '"' );
            outputBuilder.Append( cell.Replace( "\"", "\"\"" ) );
            outputBuilder.Append( '"' );
          }
          else
            outputBuilder.Append( cell );
        }
        else if( cell.IndexOf( columnDelimiter ) >= 0 || cell.IndexOf( '\r' ) >= 0 || cell.IndexOf( '\n' ) >= 0 )
        {
          outputBuilder.Append( '"' );
          outputBuilder.Append( cell );
          outputBuilder.Append( '"' );
        }
        else
          outputBuilder.Append( cell );
        if( index < lastColumnIndex )
          outputBuilder.Append( columnDelimiter );
      }
      outputBuilder.AppendLine();
    }
  }
}
