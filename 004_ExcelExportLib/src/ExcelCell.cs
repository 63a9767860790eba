/*
 * A single worksheet cell keeps its value as text plus an eCellType and writes itself as the
 * attributes and Data child of a Cell element through IXmlSerializable. The numeric constructors
 * format with the current culture, and WriteXml later strips those culture separators and maps the
 * cell type onto the written Type. A cell gets its column index and owning row only when an
 * ExcelRow adds it, and GetPosition and ToString depend on that owner. Setting cellStyle adjusts
 * the usage counts kept on the shared ExcelCellStyle.styles dictionary.
 */
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System;
using System.Globalization;

namespace ExcelExportLib
{
    /// <summary>
    /// Represents a table cell and aggregates all possible types, like Number, String, Date/DateTime//Time types.
    /// </summary>
    [XmlRoot("Cell")]
    public class ExcelCell : IXmlSerializable
    {
        /// <summary>
        /// Holds the value as it will be written; number cells hold the culture-formatted ToString
        /// result, which WriteXml normalizes.
        /// </summary>
        public string text;

        public eCellType type;
        
        private string _cellStyle;

        private string _hRef;
        /// <summary>
        /// Setting HRef also switches the cell to HyperLink, replacing whatever type the value
        /// constructor chose.
        /// </summary>
        public string HRef 
        { 
            get { return _hRef; } 
            set { _hRef = value; type = eCellType.HyperLink; } 
        }
 
        /// <summary>
        /// Written verbatim as the Formula attribute whenever it is not null.
        /// </summary>
        public string _cellFormula;

        /// <summary>
        /// Extra columns merged to the right; WriteXml writes it only when it is above 0, as it
        /// does for _cellMergeDown.
        /// </summary>
        public int _cellMergeAcros;

        public int _cellMergeDown;
 
        public decimal DecimalValue
        {
            get { return 0; }
            // Assigning converts the value with the current culture and marks the cell as a
            // Number, as the decimal constructor does.
            set { text = value.ToString(); type = eCellType.Number; }
        }

        /// <summary>
        /// Style name. Use ExcelCellStyle.styles.Add to add styles to current document.
        /// </summary>
        public string cellStyle
        {
            // With no explicit style, the style is derived from the cell type on every read, so
            // changing the type later also changes the StyleID written.
            get { return _cellStyle == null ? ExcelCellStyle.GetStyleForCellType(type) : _cellStyle; }
            set {
                // Decrements the old style's TimesUsed before the replacement and increments the
                // new one's, so reassigning a cell moves one count instead of adding one. Names
                // absent from styles are stored but not counted.
                if (_cellStyle != null && ExcelCellStyle.styles.ContainsKey(_cellStyle))
                    ExcelCellStyle.styles[_cellStyle].TimesUsed--;
                _cellStyle = value;
                if (_cellStyle != null && ExcelCellStyle.styles.ContainsKey(_cellStyle))
                    ExcelCellStyle.styles[_cellStyle].TimesUsed++;
            }
        }
        
        /// <summary>
        /// Set by ExcelRow.AddCell; a non-null value marks the cell as already owned, and a second
        /// AddCell rejects it.
        /// </summary>
        internal ExcelRow parent_row = null;

        /// <summary>
        /// Column number within the row; ExcelRow.AddCell overwrites it with the row's next index
        /// or the requested one.
        /// </summary>
        public int index = 1;

        /// <summary>
        /// Captured per cell from the current culture so WriteXml can undo ToString's separators:
        /// under a comma-decimal culture, text "1234,5" is written "1234.5".
        /// </summary>
        private string DecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        private string GroupSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator;
        
        public ExcelCell()
        {
        }

        public ExcelCell(eDateType edt, DateTime date)
       {
           // The date text is identical for all three kinds; only the cell type and the registered
           // style differ. An unlisted eDateType keeps the default type.
           text = date.GetExcelDate();
           switch(edt)
           {
               case(eDateType.Date):
                   type = eCellType.Date;
                   // Puts the style back in styles when an earlier CleanUpStyles dropped it.
                   ExcelCellStyle.UseDateStyle("Date");
                   break;
               case(eDateType.DateTime):
                   type = eCellType.DateTime;
                   ExcelCellStyle.UseDateStyle("DateTime");
                   break;
               case(eDateType.Time):
                   type = eCellType.Time;
                   ExcelCellStyle.UseDateStyle("Time");
                   break;
               default:
                   break;
            }
        }
        public ExcelCell(long num)
        {
            text = num.ToString();
            type = eCellType.Number;
        }
       
        public ExcelCell(double num)
        {
            text = num.ToString();
            type = eCellType.Number;
        }
        
        public ExcelCell(decimal num)
        {
            text = num.ToString();
            type = eCellType.Number;
        }
        
        public ExcelCell(double num, bool percent)
        {
            // With percent set, the number is stored unscaled and WriteXml appends "%", so 0.5 is
            // written as "0.5%" inside a String Data element.
            if (percent)
            {
                text = num.ToString();
                type = eCellType.Percent;
            }
            else
            {
                text = num.ToString();
                type = eCellType.Number;
            }
        }

        /// <summary>
        /// Creates an object of HyperLink type. HRef is any type of valid hyper link, i.e. local file path, e-mail address or internet page address. Actually it can even contain anything that Excel allows (LOL).
        /// </summary>
        public ExcelCell(string caption, string hRef)
        {
            text = caption;
            _hRef = hRef;
            type = eCellType.HyperLink;
        }

        public ExcelCell(string s)
        {
            text = s;
            type = eCellType.String;
        }

        public ExcelCellPosition GetPosition()
        {
            // Throws while the cell has no owning row; otherwise pairs the row's index with this
            // cell's column index.
            if (parent_row == null) throw new Exception("This cell is not addded to row therefore no cell position exists!");
            return new ExcelCellPosition(parent_row.index, index);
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
            // cellStyle falls back to the type-derived style, so a StyleID is written whenever
            // that lookup yields a non-null name.
            writer.WriteExcelAttribute("StyleID", cellStyle);

            if(_cellFormula != null)
                writer.WriteAttributeString("ss", "Formula", null, _cellFormula);
            
            if (_cellMergeAcros > 0)
                writer.WriteAttributeString("ss", "MergeAcross", null, _cellMergeAcros.ToString());

            if (_cellMergeDown > 0)
                writer.WriteAttributeString("ss", "MergeDown", null, _cellMergeDown.ToString());

            if (type == eCellType.HyperLink)
                writer.WriteAttributeString("ss", "HRef", null, _hRef);

            // Collapses the type for output: Percent and HyperLink become String, the three date
            // kinds become DateTime, and the rest keep their enum name.
            string attrType = type.ToString();
            switch (attrType)
            {
                case "Percent":
                case "HyperLink":
                    attrType = "String";
                    break;
                case "Date":
                case "DateTime":
                case "Time":
                    attrType = "DateTime";
                    break;
            }

            // Data is opened only after every Cell attribute is written, because attributes cannot
            // follow a child element.
            writer.WriteStartElement("Data");

            writer.WriteExcelAttribute("Type", attrType);

            switch (type)
            {
                case eCellType.Percent:
                    writer.WriteString(text + "%");
                    break;
                case eCellType.Number:
                    // Removes group separators and turns the decimal separator into a period.
                    writer.WriteString(text.Replace(GroupSeparator, string.Empty).Replace(DecimalSeparator, "."));
                    break;
                default:
                    // Each Environment.NewLine becomes the &#10; reference Excel uses for an
                    // in-cell line break. WriteRaw stops the writer from escaping its ampersand.
                    if (text.Contains(Environment.NewLine))
                    {
                        string[] lines = text.Split(new string[] { Environment.NewLine }, StringSplitOptions.None);
                        for (int i = 0; i < lines.Length; i++)
                        {
                            if (i > 0)
                                writer.WriteRaw("&#10;");
                            writer.WriteString(lines[i]);
                        }
                    }
                    else writer.WriteString(text);
                    break;
            }

            writer.WriteEndElement();
        }

        public override string ToString()
        {
            // Calls GetPosition, so it throws for a cell not yet in a row; the style shown is the
            // explicit one and may be null.
            return "Position= " + GetPosition().ToString() + ", CellStyle= " + _cellStyle;
        }
    }   
}
