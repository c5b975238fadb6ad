/*
 * Wraps one supported column type as a selectable item that shows its short type name.
 */
using System;

namespace GarbeNix.DataGeneration.GeneratorInterfaces
{
    public class StaticGridDataSourceEditorType
    {
        public StaticGridDataSourceEditorType(Type dataType)
        {
            if (dataType == null)
            {
                throw new ArgumentNullException("dataType");
            }

            DataType = dataType;
        }

        public Type DataType { get; private set; }
        public string DataTypeName => DataType.Name;

        /// <summary>
        /// Gives "String" for System.String wherever the item is converted to text.
        /// </summary>
        public override string ToString()
        {
            return DataTypeName;
        }
    }
}
