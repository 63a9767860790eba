/*
 * Holds the width and auto-fit settings of one worksheet column and writes them as Column
 * attributes. The index stays 0 unless set; ExcelTable.AddColumn supplies it, and the table sorts
 * columns by it before writing.
 */
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System;

namespace ExcelExportLib
{
    /// <summary>
    /// Aggregates information about a table column.
    /// </summary>
    [XmlRoot("Column")]
    public class ExcelColumn : IXmlSerializable
    {
        public int index = 0;
      
        public bool autoFit = true;
      
        public int width = 20;

        public ExcelColumn()
        {
        }

        public ExcelColumn(int index, bool autofit, int width)
        {
            this.index = index;
            this.autoFit = autofit;
            this.width = width;
        }

        public ExcelColumn(bool autofit, int width)
        {
            autoFit = autofit;
            this.width = width;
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
            // Goes through the bool? overload, so true is written as "1" and false as "0".
            writer.WriteExcelAttribute("AutoFitWidth", autoFit);
            writer.WriteExcelAttribute("Width", width);
        }
    }
}
