/*
 * Describes one border of a cell style and writes it as the attributes of a Border element. Every
 * part is nullable, and the WriteExcelAttribute overloads skip the parts left unset. The
 * four-argument constructor fills all parts at once, and reading back from XML throws
 * NotSupportedException.
 */
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System;
using System.Drawing;

namespace ExcelExportLib
{
    [XmlRoot("Border")]
    public partial class ExcelCellStyleBorder : IXmlSerializable
    {
        private eBorderPosition? _BorderPosition = null;
        private eBorderStyle? _BorderStyle = null;
        private eBorderWeight? _BorderWeight = null;
        private Color? _BorderColor = null;

        public eBorderPosition? BorderPosition
        {
            get { return _BorderPosition; }
            set { _BorderPosition = value; }
        }

        public eBorderStyle? BorderStyle
        {
            get { return _BorderStyle; }
            set { _BorderStyle = value; }
        }

        public eBorderWeight? BorderWeight
        {
            get { return _BorderWeight; }
            set { _BorderWeight = value; }
        }

        public Color? BorderColor
        {
            get { return _BorderColor; }
            set { _BorderColor = value; }
        }

        public ExcelCellStyleBorder()
 	    { 
        }

        public ExcelCellStyleBorder(eBorderPosition bPosition, eBorderStyle bStyle, eBorderWeight bWeight, Color bColor)
        {
            _BorderPosition = bPosition;
            _BorderStyle = bStyle;
            _BorderWeight = bWeight;
            _BorderColor = bColor;
        }

        //------------------------IXmlSerializable-----------------------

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
            writer.WriteExcelAttribute("Position", BorderPosition);
            // A None style is skipped by its overload, so LineStyle is left out entirely rather
            // than written as None.
            writer.WriteExcelAttribute("LineStyle", BorderStyle);
            // Weight takes no null check: Convert.ToByte of a null BorderWeight returns 0, so an
            // unset weight is written as "0" instead of being omitted. A set weight is written as
            // its numeric enum value.
            writer.WriteAttributeString("ss", "Weight", null, Convert.ToByte(BorderWeight).ToString());
            writer.WriteExcelAttribute("Color", BorderColor);
        }
    }
}
