using System;
using System.Collections.Generic;
using System.IO;
using GarbeNix.Common.Sql.RowStoreGrid;

namespace GarbeNix.LegiTest.DataComparison.Comparison
{
    /// <summary>
    /// A left and a right row of a comparison; the missing side of a one-sided row is null with row number 0.
    /// </summary>
    public class GridRowPair
    {
        public GridRowPair(IGridRow leftRow, IGridRow rightRow, int leftRowNumber, int rightRowNumber)
        {
            LeftRow = leftRow;
            RightRow = rightRow;
            LeftRowNumber = leftRowNumber;
            RightRowNumber = rightRowNumber;
        }

        public IGridRow LeftRow { get; private set; }

        public IGridRow RightRow { get; private set; }

        public int LeftRowNumber { get; private set; }

        public int RightRowNumber { get; private set; }

        public void Serialize(BinaryWriter writer, IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }

            writer.Write(LeftRowNumber);
            writer.Write(RightRowNumber);
            writer.Write(LeftRow != null);
            LeftRow?.Serialize(writer, leftTypeHandlers);
            writer.Write(RightRow != null);
            RightRow?.Serialize(writer, rightTypeHandlers);
        }

        public static GridRowPair Deserialize(BinaryReader reader, IList<ITypeHandler> leftTypeHandlers, IList<ITypeHandler> rightTypeHandlers)
        {
            if (reader == null)
            {
                throw new ArgumentNullException("reader");
            }

            var leftRowNumber = reader.ReadInt32();
            var rightRowNumber = reader.ReadInt32();
            var leftRow = reader.ReadBoolean() ? GridRow.Deserialize(reader, leftTypeHandlers) : null;
            var rightRow = reader.ReadBoolean() ? GridRow.Deserialize(reader, rightTypeHandlers) : null;
            return new GridRowPair(leftRow, rightRow, leftRowNumber, rightRowNumber);
        }
    }
}
