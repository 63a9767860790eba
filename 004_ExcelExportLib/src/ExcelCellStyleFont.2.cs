using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Xml;
using System.Xml.Serialization;

namespace ExcelExportLib
{
	public enum eFontFamily
	{
		Automatic, Decorative, Modern, Roman, Script, Swiss
	}

	public enum eFontUnderline
	{
		None, Single, Double, SingleAccounting, DoubleAccounting
	}

	public enum eFontVerticalAlign
	{
		None, Subscript, Superscript
	}

	public class ExcelCellStyleFont : IXmlSerializable
	{
		#region IXmlSerializable Interface Implementation

		public System.Xml.Schema.XmlSchema GetSchema()
		{
			// no shema needed
			return null;
		}

		public void ReadXml(XmlReader reader)
		{
			throw new NotSupportedException();
		}

		public void WriteXml(XmlWriter writer)
		{
			// Attributes whose values are null are left out, so only the properties that were set
			// appear in the Font element.
			writer.WriteExcelAttribute("Family", this.Family);
			// Bold is not nullable, so it resolves to the bool? overload and is always written, as
			// false when not set.
			writer.WriteExcelAttribute("Bold", this.Bold);
			writer.WriteExcelAttribute("Color", this.Color);
			writer.WriteExcelAttribute("Underline", this.Underline);
			writer.WriteExcelAttribute("VerticalAlign", this.VerticalAlign);
			writer.WriteExcelAttribute("Size", this.Size);
			writer.WriteExcelAttribute("FontName", this.Name);
			writer.WriteExcelAttribute("Italic", this.Italic);
			writer.WriteExcelAttribute("Strikethrough", this.StrikeThrough);
			// An integer character set code; the default style sets 204.
			writer.WriteExcelAttribute("Charset", this.Charset);
		}

		#endregion


		public bool Bold;
		public Color? Color;
		public eFontFamily? Family;
		public eFontUnderline? Underline;
		public eFontVerticalAlign? VerticalAlign;
		public double? Size;
		public bool? Italic;
		public bool? StrikeThrough;
		public string Name;
		/// <summary>
		/// Nullable so an unset charset is omitted from output instead of being written as zero.
		/// </summary>
		public int? Charset;
	}
}
