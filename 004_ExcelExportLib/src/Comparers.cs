/*
 * Three comparers order cells, rows and columns ascending by their index field. The row and table
 * writers pass them to List.Sort, so items added out of order are written in index order. Equal
 * indexes compare as 0, and List.Sort keeps no fixed order among them.
 */
using System.Collections.Generic;

namespace ExcelExportLib
{
    public class CellComparer : IComparer<ExcelCell>
    {
        public int Compare(ExcelCell x, ExcelCell y)
        {
            if (x.index > y.index) return 1;
            if (x.index == y.index) return 0;
            if (x.index < y.index) return -1;
            return 0;
        }
    }

    public class RowComparer : IComparer<ExcelRow>
    {
        public int Compare(ExcelRow x, ExcelRow y)
        {
            if (x.index > y.index) return 1;
            if (x.index == y.index) return 0;
            if (x.index < y.index) return -1;
            return 0;
        }
    }

    public class ColumnComparer : IComparer<ExcelColumn>
    {
        public int Compare(ExcelColumn x, ExcelColumn y)
        {
            if (x.index > y.index) return 1;
            if (x.index == y.index) return 0;
            if (x.index < y.index) return -1;
            return 0;
        }
    }
}
