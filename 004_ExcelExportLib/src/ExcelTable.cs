using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Text;
using System;
using System.Collections.Generic;

namespace ExcelExportLib
{
    /// <summary>
    /// Represents one table (i.e. one sheet) inside one Excel document.
    /// </summary>
    [XmlRoot("Worksheet")]
    public class ExcelTable : IXmlSerializable
    {
        /// <summary>
        /// Highest row index assigned or skipped so far. It starts at 0, so the first appended row
        /// gets 1.
        /// </summary>
        private int lastRowIndex;
        /// <summary>
        /// Same counter for columns. AddColumn(bool, int) uses lastColIndex + 1.
        /// </summary>
        private int lastColIndex;
        /// <summary>
        /// Returns the index of last row in the table.
        /// </summary>
        public int LastRowIndex { get { return lastRowIndex; } }

        /// <summary>
        /// Set only by constructors, so the default constructor keeps "Table 1". Written as the
        /// sheet name and used in internal hyperlink targets.
        /// </summary>
        public readonly string tableName = "Table 1";
        
        public ExcelTable(string name)
        {
            tableName = name;
        }

        public ExcelTable()
        { 
        }

        //----------------------add rows and columns--------------

        public List<ExcelRow> rows = new List<ExcelRow>();

        public List<ExcelColumn> columns = new List<ExcelColumn>();

        /// <summary>
        /// Adds a row in the end of the table.
        /// </summary>
        public void AddRow(ExcelRow erow)
        {
            // Appending takes the next index after the highest one used or skipped. For example,
            // AddRow(10) followed by AddRow() gives 11.
            lastRowIndex++;
            erow.index = lastRowIndex;
            rows.Add(erow);
        }

        /// <summary>
        /// Creates a new row, adds in the end of the table and returns it.
        /// </summary>
        public ExcelRow AddRow() 
        {
            ExcelRow row = new ExcelRow();
            AddRow(row);
            return row;
        }

        /// <summary>
        /// Creates a new row, adds it to the table with specified index and returns it.
        /// </summary>
        public ExcelRow AddRow(int index)
        {
            // The duplicate check is a linear scan. Indexes below lastRowIndex are accepted, so
            // rows may be filled out of order; WriteXml sorts them.
            if (CheckRowIndex(index)) throw new SystemException("Row with index " + index + " already exists!");
            if (lastRowIndex < index)
                lastRowIndex = index;
            ExcelRow row = new ExcelRow();
            row.index = index;
            rows.Add(row);
            return row;
        }

        /// <summary>
        /// Adds a new cell to the row specified by cell position. If row doesn't exists, then creates it. Returns the row object.
        /// </summary>
        public ExcelCell AddRow(ExcelCellPosition position, ExcelCell cell, out ExcelRow row)
        {
            // Reuses the row at that index or creates it. The cell then goes through AddCell(int,
            // ExcelCell), which throws if that column is already taken.
            row = this.GetRowAtIndex(position.row);
            if (row == null)
                row = AddRow(position.row);
            return row.AddCell(position.column, cell);
        }

        /// <summary>
        /// Adds a row in the table using a specified index for this row.
        /// </summary>
        public void AddRow(int index, ExcelRow erow)
        {
            if (CheckRowIndex(index)) throw new SystemException("Row with index " + index + " already exists!");
            if (lastRowIndex < index)
                lastRowIndex = index;
            erow.index = index;
            rows.Add(erow);
        }

        /// <summary>
        /// Checks existance of a row with specified index in the table.
        /// </summary>
        public bool CheckRowIndex(int index)
        {
            foreach (ExcelRow row in rows)
                if (row.index == index) return true;
            return false;
        }

        /// <summary>
        /// Checks if a column with specified index exists in the table.
        /// </summary>
        public bool CheckColIndex(int index)
        {
            foreach (ExcelColumn col in columns)
                if (col.index == index) return true;
            return false;
        }

        /// <summary>
        /// Returns the first row found with specified index.
        /// </summary>
        public ExcelRow GetRowAtIndex(int index)
        {
            foreach (ExcelRow row in rows)
                if (row.index == index) return row;
            return null;
        }

        /// <summary>
        /// Skips one empty row (without adding a new one).
        /// </summary>
        public void SkipRow()
        {
            // Moves only the counter. The gap shows as an empty row because each written row
            // carries its own ss:Index.
            lastRowIndex++;
        }

        /// <summary>
        /// Skips empty rows (without adding a new one).
        /// </summary>
        public void SkipRow(int n)
        {
            lastRowIndex += n;
        }

        /// <summary>
        /// Skips empty columns (without adding a new one).
        /// </summary>
        public void SkipCol(int n)
        {
            lastColIndex += n;
        }

        /// <summary>
        /// Skips one empty column (without adding a new one).
        /// </summary>
        public void SkipCol()
        {
            lastColIndex++;
        }

        /// <summary>
        /// Adds a column with specified attributes.
        /// </summary>
        public void AddColumn(bool autofit, int width)
        {
            // No duplicate check is needed here, because AddColumn(int, ...) also raises
            // lastColIndex to the highest index.
            lastColIndex++;
            columns.Add(new ExcelColumn(lastColIndex, autofit, width));
        }

        /// <summary>
        /// Adds a column with specified attributes on the specified index.
        /// </summary>
        public void AddColumn(int index, bool autofit, int width)
        {
            if (CheckColIndex(index)) throw new SystemException("Column with index " + index + " already exists!");
            if (lastColIndex < index)
                lastColIndex = index;
            columns.Add(new ExcelColumn(index, autofit, width));
        }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Sorts columns and rows in place, so the public lists come back reordered. All Column
        /// elements are written before any Row element.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            // Must precede WriteStartElement: Name is an attribute of the Worksheet element the
            // caller has just opened.
            writer.WriteExcelAttribute("Name", tableName);
            writer.WriteStartElement("Table");
                columns.Sort(new ColumnComparer());

                foreach (ExcelColumn col in columns)
                {
                    writer.WriteStartElement("Column");
                    col.WriteXml(writer);
                    writer.WriteEndElement();
                }
 
                rows.Sort(new RowComparer());

                foreach (ExcelRow row in rows)
                {
                    writer.WriteStartElement("Row");
                    row.WriteXml(writer);
                    writer.WriteEndElement();
                }
           writer.WriteEndElement();
        }

        private static StringBuilder sb = new StringBuilder();  
    }
}
