/*
 * Turns an array of data columns into a collection under the given carbon object, with one child
 * per column named by its ColumnName. Each column is read by AmoDataColumn.Read through the base
 * class's CreateCollection, and start and finish messages are logged around the work.
 */
using System;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Data;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
  public class AmoDataColumnArray : AmoExtractBase
  {
    
    public static ICarbonObject Read( DataColumn[] originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount )
    {
      // A null target returns null instead of throwing, and nothing is logged.
      if( carbonObject == null )
      {
        return null;
      }

      Logger.Info( String.Format( CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataColumnArray", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName ) );
      CreateCollection( originalObject, carbonObject, AmoDataColumn.Read, ( DataColumn item ) => { return item.ColumnName; }, filterProvider, reporter, referenceResolver );
      Logger.Info( String.Format( CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName ) );
      return carbonObject;
    }
  }
}
