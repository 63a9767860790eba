using System;
using System.Xml;
using System.Xml.Serialization;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;

namespace ExcelExportLib
{
	static class Utils
	{
		/// <summary>
		/// Nullable overloads write nothing when the value is null; the non-nullable ones always
		/// write.
		/// </summary>
		public static void WriteExcelElement(this XmlWriter writer, string localName, bool? value)
		{
			if (value.HasValue)
			{
				// XmlConvert gives culture-independent text, "true" or "false" rather than "True"
				// or "False".
				writer.WriteElementString(localName, XmlConvert.ToString(value.Value));
			}
		}

		public static void WriteExcelElement(this XmlWriter writer, string localName, int value)
		{
			writer.WriteElementString(localName, XmlConvert.ToString(value));
		}

		public static void WriteExcelElement(this XmlWriter writer, string localName, string value)
		{
			if (value != null)
			{
				writer.WriteElementString(localName, value);
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, bool value)
		{
			writer.WriteAttributeString(localName, XmlConvert.ToString(value));
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, bool? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, XmlConvert.ToString(value.Value));
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, double value)
		{
			// XmlConvert keeps a dot as the decimal separator whatever the thread culture, so 10.5
			// is written as "10.5".
			writer.WriteAttributeString(localName, XmlConvert.ToString(value));
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, double? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, XmlConvert.ToString(value.Value));
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, eFontFamily? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, value.ToString());
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, eFontUnderline? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, value.ToString());
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, eFontVerticalAlign? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, value.ToString());
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, Color value)
		{
			writer.WriteAttributeString(localName, GetHTML(value));
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, Color? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, GetHTML(value.Value));
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, int value)
		{
			writer.WriteAttributeString(localName, XmlConvert.ToString(value));
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, int? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, XmlConvert.ToString(value.Value));
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer,string localName, string value)
		{
			if (value != null)
			{
				writer.WriteAttributeString(localName, value);
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, XmlQualifiedName value)
		{
			writer.WriteAttributeString(localName, value.ToString());
		}

		/// <summary>
		/// Enum arguments without a specific nullable overload land here and are always written by
		/// name.
		/// </summary>
		public static void WriteExcelAttribute(this XmlWriter writer, string localName, Enum value)
		{
			writer.WriteAttributeString(localName, value.ToString());
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, eVerticalAlignment? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, value.ToString());
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, eHorizontalAlignment? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, value.ToString());
			}
		}

		public static void WriteExcelAttribute(this XmlWriter writer, string localName, eBackgroundPattern? value)
		{
			if (value.HasValue)
			{
				writer.WriteAttributeString(localName, value.ToString());
			}
		}

		/// <summary>
		/// Alpha is dropped; Color.Red gives "#ff0000", in lowercase hex with two digits per
		/// channel.
		/// </summary>
		public static string GetHTML(Color col)
		{
			return "#" + col.R.ToString("x2") + col.G.ToString("x2") + col.B.ToString("x2");
		}
	}
}
