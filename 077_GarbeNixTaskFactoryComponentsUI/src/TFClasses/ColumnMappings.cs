/*
 * Declares an empty internal class with only a parameterless constructor.
 */
using System.Windows;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Components.UI.TFClasses
{
    class ColumnMappings
    {

        public ColumnMappings()
        {

        }
    }
}
