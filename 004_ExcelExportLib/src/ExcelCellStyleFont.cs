/*
 * Holds the font settings of a cell style and writes them as Font attributes. Every nullable
 * member is written only when set, so a new instance emits just what the caller assigned. The Font
 * constructor copies the name, size and strikeout from a System.Drawing.Font. It sets Bold,
 * Underline and Italic only when they are true and leaves them null otherwise.
 */
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Drawing;
using System;

namespace ExcelExportLib
{
    /// <summary>
    /// Aggregates the data about a font, for perfect manipulation. Enjoy.
    /// </summary>
    [XmlRoot("Font")]
    public class ExcelCellStyleFont : IXmlSerializable
    {
        public Color? Color = null;
        public bool? Bold = null;
        public eFontUnderline? Underline = null;
        public bool? Italic = null;
        public eFontFamily? FontFamily = null;
        public eFontVerticalAlign? VerticalAlign = null;
        public bool? Outline = null;
        public bool? Shadow = null;
        public bool? StrikeThrough = null;
        public string Name;
        public int? Charset = null;

        private double? _size;
        public double? Size
        {
            get { return _size; }
            set
            {
                // Rejects zero and negative sizes and clears the stored size before throwing, so
                // the old value is gone afterwards. Null is accepted and means no Size attribute.
                if (value != null && value <= 0)
                {
                    _size = null;
                    throw new ArgumentException("Font size must be greater than 0", "Size");
                }
                _size = value;
            }
        }

        public ExcelCellStyleFont()
 	    { 
        }

        public ExcelCellStyleFont(Font font)
        {
            if (font == null)
                throw new NullReferenceException("Font must be not null!");
            
            this.Name = font.Name;
            // StrikeThrough is always assigned here, so a font without strikeout is written as
            // "0", unlike the flags below, which stay null when false.
            this.StrikeThrough = font.Strikeout;
            if (font.Bold)
                this.Bold = true;
            if (font.Underline)
                this.Underline = eFontUnderline.Single;
            if (font.Italic)
                this.Italic = true;
            this.Size = font.Size;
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
            writer.WriteExcelAttribute("FontName", Name);
            writer.WriteExcelAttribute("Charset", Charset);
            writer.WriteExcelAttribute("Family", FontFamily);
            writer.WriteExcelAttribute("Bold", Bold);
            writer.WriteExcelAttribute("Italic", Italic);
            writer.WriteExcelAttribute("Underline", Underline);
            writer.WriteExcelAttribute("Color", Color);
            writer.WriteExcelAttribute("Size", Size);

            // These flags go through ToIntString and the string overload, giving "1" or "0".
            if (Outline != null)
                writer.WriteExcelAttribute("Outline", ((bool)Outline).ToIntString());
            if (Shadow != null)
                writer.WriteExcelAttribute("Shadow", ((bool)Shadow).ToIntString());
            if (StrikeThrough != null)
                writer.WriteExcelAttribute("StrikeThrough", ((bool)StrikeThrough).ToIntString());

            // Written by enum member name through the string overload.
            if (VerticalAlign != null)
                writer.WriteExcelAttribute("VerticalAlign", VerticalAlign.ToString());
        }
    }
}
