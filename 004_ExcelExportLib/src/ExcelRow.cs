using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System;
using System.Collections.Generic;

namespace ExcelExportLib
{
    /// <summary>
    /// Represents a table row.
    /// </summary>
    [XmlRoot("Row")]
    public class ExcelRow : IXmlSerializable
    {
        /// <summary>
        /// Overwritten by the table when the row is added. Always written as ss:Index.
        /// </summary>
        public int index = 1;

        //------------cells------------------- 

        private int lastCellIndex;

        /// <summary>
        /// lastCellIndex follows the same rule as the table's row counter: appended cells get
        /// lastCellIndex + 1.
        /// </summary>
        public List<ExcelCell> cells = new List<ExcelCell>();

        public ExcelRow()
        {
            index = 1;
        }

        /// <summary>
        /// Adds a cell to this row. Cell should be deeper into being added.
        /// </summary>
        public ExcelCell AddCell(ExcelCell ec)
        {
            // A cell can belong to one row only. Adding it again would renumber it while the first
            // row still lists it.
            if (ec.parent_row != null)
                throw new System.ArgumentException("Same cell object already added in some row. Create new cell object!");
            // The first appended cell gets 1. After SkipCell(2), the next one gets 4.
            lastCellIndex++;
            ec.index = lastCellIndex;
            ec.parent_row = this;
            cells.Add(ec);
            return ec;
        }

        /// <summary>
        /// Creates and adds a Date/DateTime cell.
        /// </summary>
        public ExcelCell AddCell(eDateType edt, DateTime date)
        {
            ExcelCell ecell = new ExcelCell(edt, date);
            AddCell(ecell);
            ecell.parent_row = this;
            return ecell;
        }

        /// <summary>
        /// Creates and adds a cell of a Number type, oh well, numbers.
        /// </summary>
        public ExcelCell AddCell(long num)
        {
            ExcelCell ecell = new ExcelCell(num);
            AddCell(ecell);
            ecell.parent_row = this;
            return ecell;
        }

        public ExcelCell AddCell(double num)
        {
            ExcelCell ecell = new ExcelCell(num);
            AddCell(ecell);
            ecell.parent_row = this;
            return ecell;
        }

        public ExcelCell AddCell(decimal num)
        {
            ExcelCell ecell = new ExcelCell(num);
            AddCell(ecell);
            ecell.parent_row = this;
            return ecell;
        }

        public ExcelCell AddCell(string s)
        {
            ExcelCell ecell = new ExcelCell(s);
            AddCell(ecell);
            ecell.parent_row = this;
            return ecell;
        }

        public ExcelCell AddCell(double v, bool percent)
        {
            ExcelCell ecell = new ExcelCell(v, percent);
            AddCell(ecell);
            ecell.parent_row = this;
            return ecell;
        }

        /// <summary>
        /// Adds a cell by specified index.
        /// </summary>
        public ExcelCell AddCell(int cindex, ExcelCell ec)
        {
            if (ec.parent_row != null)
                throw new System.ArgumentException("Same cell object already added in some row. Create new cell object!");
            // Lower indexes fill gaps. Raising lastCellIndex makes later appends follow the
            // highest index.
            if (CheckCellIndex(cindex)) throw new SystemException("Cell with index " + cindex + " already exists!");
            if (lastCellIndex < cindex)
                lastCellIndex = cindex;
            ec.index = cindex;
            cells.Add(ec);
            ec.parent_row = this;
            return ec;
        }

        /// <summary>
        /// Creates and adds a HyperLink cell.
        /// </summary>
        public ExcelCell AddCell(string caption, string hRef)
        {
            ExcelCell ecell = new ExcelCell(caption, hRef);
            AddCell(ecell);
            ecell.parent_row = this;
            return ecell;
        }

        public ExcelCell AddCell(string caption, ExcelTable hRefTable, ExcelCell hRefCell)
        {
            // Builds an internal link such as #'Table 1'!R2C3. The quotes allow spaces in sheet
            // names. The target cell must already be in a row, or GetPosition throws.
            string hRef = string.Format("#'{0}'!{1}", hRefTable.tableName, hRefCell.GetPosition().ToString());
            ExcelCell ecell = new ExcelCell(caption, hRef);
            AddCell(ecell);
            ecell.parent_row = this;
            return ecell;
        }

        /// <summary>
        /// Checks whether the cell with index parameter exists in the row.
        /// </summary>
        public bool CheckCellIndex(int index)
        {
            foreach (ExcelCell cell in cells)
                if (cell.index == index) return true;
            return false;
        }

        /// <summary>
        /// Skips an empty cell of this row.
        /// </summary>
        public void SkipCell()
        {
            // Leaves a gap that Excel keeps because every cell writes its own ss:Index.
            lastCellIndex++;
        }

        /// <summary>
        /// Skips a specified number of cells of this row.
        /// </summary>
        public void SkipCell(int n)
        {
            lastCellIndex += n;
        }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            throw new NotSupportedException();
        }

        public void WriteXml(XmlWriter writer)
        {
            writer.WriteExcelAttribute("Index", index);

             // Sorts in place so cells are emitted in ascending index order within the row.
             cells.Sort(new CellComparer());

             foreach (ExcelCell ecell in cells)
             {
                 writer.WriteStartElement("Cell");
                 ecell.WriteXml(writer);
                 writer.WriteEndElement();
             }
        }
    }
}
