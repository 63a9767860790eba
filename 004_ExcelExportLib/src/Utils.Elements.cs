/*
 * Extension helpers that write XML elements and attributes, leaving out values that are absent,
 * plus a converter from Color to an HTML hex string.
 */
using System;
using System.Xml;
using System.Drawing;

namespace ExcelExportLib
{
	static partial class Utils
	{
		public static void WriteExcelElement(this XmlWriter writer, string localName, bool? value)
		{
			if (value.HasValue)
			{
				// XmlConvert writes the lowercase true or false.
				writer.WriteElementString(localName, XmlConvert.ToString(value.Value));
			}
		}

		public static void WriteExcelElement(this XmlWriter writer, string localName, int value)
		{
			// Unlike the nullable overloads, an int is always written.
			writer.WriteElementString(localName, XmlConvert.ToString(value));
		}

		public static void WriteExcelElement(this XmlWriter writer, string localName, string value)
		{
			if (value != null)
			{
				writer.WriteElementString(localName, value);
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, eFontFamily? value)
		{
			if (value.HasValue)
			{
				// This overload writes the attribute with the x prefix, while the
				// eFontVerticalAlign overload writes it without one.
				writer.WriteAttributeString("x", localName, null, value.ToString());
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, eFontVerticalAlign? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, value.ToString());
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, XmlQualifiedName value)
		{
			writer.WriteAttributeString(localName, value.ToString());
		}

		public static string GetHTML(Color col)
		{
			// Alpha is dropped and each channel becomes two lowercase hex digits, so R 255, G 128,
			// B 0 gives #ff8000.
			return "#" + col.R.ToString("x2") + col.G.ToString("x2") + col.B.ToString("x2");
		}
	}
}
