/*
 * Immutable row and column pair for a cell, rendered in R1C1 form, so row 3 column 2 prints as
 * R3C2.
 */
namespace ExcelExportLib
{
    public class ExcelCellPosition
    {
        public readonly int row;
        public readonly int column;
        
        public ExcelCellPosition()
        {
        }

        public ExcelCellPosition(int row, int column)
        {
            this.row = row;
            this.column = column;
        }

        public override string ToString()
        {
            return "R" + row + "C" + column; //using R1C1 type of format
        }
    }
}
