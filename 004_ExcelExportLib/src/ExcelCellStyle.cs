/*
 * Keeps a static registry of named cell styles and writes each one as a spreadsheet XML Style
 * element. The static constructor seeds Default plus the Date, DateTime and Time styles, and maps
 * the three date cell types to them through styleAssociation. Callers add styles with AddCellStyle
 * and raise TimesUsed as cells use them; CleanUpStyles then drops every style still at zero, and
 * UseDateStyle can bring a removed date style back from its saved copy. WriteXml emits the
 * identifying attributes, then the optional Alignment, Borders, Interior, NumberFormat and Font
 * children, skipping the parts that were never set.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Xml;
using System.Xml.Serialization;

namespace ExcelExportLib
{
	public enum eBackgroundPattern
	{
		None, Solid, Gray75, Gray50, Gray25, Gray125, Gray0625, HorzStripe, VertStripe, ReverseDiagStripe, DiagStripe,
		DiagCross, ThickDiagCross, ThinHorzStripe, ThinVertStripe, ThinReverseDiagStripe, ThinDiagStripe, ThinHorzCross, ThinDiagCross
	}

	public enum eHorizontalAlignment
	{
		Automatic, Right, Left, Center, Fill, Justify, CenterAcrossSelection, Distributed, JustifyDistributed
	}

	public enum eVerticalAlignment
	{
		Automatic, Bottom, Top, Center, Justify, Distributed, JustifyDistributed
	}

	[XmlRoot("Style")]
	public class ExcelCellStyle : IXmlSerializable
	{



		#region Static Properties
		public readonly string name;
		public string excelStyleName;

		/// <summary>
		/// Registry keyed by style name; being static, it is shared by every user of the class in
		/// the process rather than owned by one document.
		/// </summary>
		public static Dictionary<string, ExcelCellStyle> styles = new Dictionary<string, ExcelCellStyle>();
		/// <summary>
		/// Only Date, DateTime and Time are filled by the shown code, so GetStyleForCellType gives
		/// null for the other cell types unless entries are added.
		/// </summary>
		public static Dictionary<eCellType, string> styleAssociation = new Dictionary<eCellType,string>();

		/// <summary>
		/// Registering a name that already exists replaces the earlier style, and the new one
		/// starts with TimesUsed 0, so it is removed by CleanUpStyles unless used.
		/// </summary>
		public static ExcelCellStyle AddCellStyle(string style_name)
		{
			ExcelCellStyle ecs = new ExcelCellStyle(style_name);
			ExcelCellStyle.styles[style_name] = ecs;
			return ecs;
		}

		public static ExcelCellStyle AddCellStyle(string style_name, string parent_style_name)
		{
			ExcelCellStyle ecs = new ExcelCellStyle(style_name, parent_style_name);
			ExcelCellStyle.styles[style_name] = ecs;
			return ecs;
		}

		/// <summary>
		/// Static field initializers, including dateStyles declared further down, run before this
		/// body, so all three dictionaries exist when it fills them.
		/// </summary>
		static ExcelCellStyle()
		{
			// default style
			ExcelCellStyle def_style = ExcelCellStyle.AddCellStyle("Default");
			def_style.excelStyleName = "Normal";
			def_style.vertical = eVerticalAlignment.Bottom;
			def_style.horizontal = eHorizontalAlignment.Justify;
			def_style.wrapText = false;
			def_style.Font.Name = "Arial";
			def_style.Font.Charset = 204; //Cyrillic
			def_style.TimesUsed = 1; // Set always to be used

			// Always define Date, DateTime and Time styles
			ExcelCellStyle date_style = ExcelCellStyle.AddCellStyle("Date");
			date_style.numberFormat = "dd/mm/yy;@";
			styleAssociation[eCellType.Date] = "Date";
			ExcelCellStyle datetime_style = ExcelCellStyle.AddCellStyle("DateTime");
			datetime_style.numberFormat = "dd/mm/yy\\ h:mm;@";
			styleAssociation[eCellType.DateTime] = "DateTime";
			ExcelCellStyle time_style = ExcelCellStyle.AddCellStyle("Time");
			time_style.numberFormat = "h:mm;@";
			styleAssociation[eCellType.Time] = "Time";
			// Keeps the three date styles aside, since CleanUpStyles may take them out of styles
			// while they are still unused.
			foreach (string date_style_name in styleAssociation.Values)
				dateStyles[date_style_name] = styles[date_style_name];
		}

		/// <summary>
		/// Date, DateTime and Time as the static constructor made them, kept for UseDateStyle.
		/// </summary>
		private static Dictionary<string, ExcelCellStyle> dateStyles = new Dictionary<string, ExcelCellStyle>();

		/// <summary>
		/// Counts one more use of the Date, DateTime or Time style, putting it back in styles first
		/// when CleanUpStyles has removed it.
		/// </summary>
		internal static void UseDateStyle(string style_name)
		{
			// dateStyles holds only Date, DateTime and Time, so any other name missing from styles
			// throws KeyNotFoundException. Example: Date is unused, CleanUpStyles removes it, then
			// UseDateStyle("Date") puts the same object back and TimesUsed goes from 0 to 1.
			if (!styles.ContainsKey(style_name))
				styles[style_name] = dateStyles[style_name];
			styles[style_name].TimesUsed++;
		}

		public static string GetStyleForCellType(eCellType ect)
		{
			string resultStyle = "";
			// A cell type with no associated style yields null instead of throwing.
			if (ExcelCellStyle.styleAssociation.TryGetValue(ect, out resultStyle))
				return resultStyle;
			return null;
		}

		#endregion

		public ExcelCellStyleFont Font = new ExcelCellStyleFont();
		public Dictionary<eBorderPosition, ExcelCellStyleBorder> borders = new Dictionary<eBorderPosition, ExcelCellStyleBorder>();
		public eVerticalAlignment? vertical;
		public eHorizontalAlignment? horizontal;
		public bool? wrapText;
		public string numberFormat;
		public Color? BacgroundColor;
		public eBackgroundPattern BackgroundPattern;
		public Color? BackgroundPatternColor;
		public string parent_style;

		/// <summary>
		/// CleanUpStyles removes every style whose count is still below 1.
		/// </summary>
		public int TimesUsed = 0;

		public ExcelCellStyle()
		{
		}

		public ExcelCellStyle(string name)
		{
			this.name = name;
		}

		public ExcelCellStyle(string name, string parent_style_name)
		{
			this.name = name;
			this.parent_style = parent_style_name;
		}

		/// <summary>
		/// Borders are keyed by position, so a second border at the same position replaces the
		/// first.
		/// </summary>
		public ExcelCellStyleBorder AddBorder(eBorderPosition bPosition, eBorderStyle bStyle, eBorderWeight bWeight, Color bColor)
		{
			ExcelCellStyleBorder ncb = new ExcelCellStyleBorder(bPosition, bStyle, bWeight, bColor);
			this.borders[bPosition] = ncb;
			return ncb;
		}

		/// <summary>
		/// Unused names are gathered into keys first and removed afterwards, because removing from
		/// a Dictionary while enumerating it throws InvalidOperationException. Default starts at 1,
		/// so it survives unless its count is lowered.
		/// </summary>
		public static void CleanUpStyles(ExcelDocument document)
		{
			int index = 1;
			string[] keys = new string[]{};
			// remove unused styles
			foreach(var v in ExcelCellStyle.styles)
			{
				if (v.Value.TimesUsed < 1)
				{
					// The array grows by one slot per unused style; index is always one past the
					// last filled slot.
					Array.Resize(ref keys, index);
					keys.SetValue(v.Key, index - 1);
					index++;
				}
			}

			foreach(string k in keys)
			{
				styles.Remove(k);
			}
		}


		#region IXmlSerializable Interface Implementation

		public System.Xml.Schema.XmlSchema GetSchema() 
		{
			// no shema needed
			return null;
		}

		public void ReadXml(XmlReader reader)
		{
			// Styles are write-only; deserializing one always throws.
			throw new NotSupportedException();
		}

		public void WriteXml(XmlWriter writer)
		{
			// XmlWriter needs attributes before any child element, so ID, Parent and Name are
			// written first.
			writer.WriteExcelAttribute("ID", this.name);
			writer.WriteExcelAttribute("Parent", this.parent_style);
			writer.WriteExcelAttribute("Name", this.excelStyleName);
			// Alignment is written only when at least one of its three settings has a value.
			if (this.vertical != null || this.horizontal != null || this.wrapText != null)
			{
				writer.WriteStartElement("Alignment");
				writer.WriteExcelAttribute("Vertical", this.vertical);
				writer.WriteExcelAttribute("Horizontal", this.horizontal);
				writer.WriteExcelAttribute("WrapText", this.wrapText);
				writer.WriteEndElement();
			}

			if (this.borders.Count > 0)
			{
				writer.WriteStartElement("Borders");
				foreach (ExcelCellStyleBorder ecsb in borders.Values)
				{
					writer.WriteStartElement("Border");

					ecsb.WriteXml(writer);

					writer.WriteEndElement();
				}
				writer.WriteEndElement();
			}

			// Interior depends on the background colour alone; a pattern or pattern colour set
			// without it is not written.
			if (this.BacgroundColor != null)
			{
				writer.WriteStartElement("Interior");
				writer.WriteExcelAttribute("Color", this.BacgroundColor);
				// The cast makes the call take the nullable eBackgroundPattern overload of
				// WriteExcelAttribute.
				writer.WriteExcelAttribute("Pattern", (eBackgroundPattern?)this.BackgroundPattern);
				writer.WriteExcelAttribute("PatternColor", this.BackgroundPatternColor);
				writer.WriteEndElement();
			}

			if (this.numberFormat != null)
			{
				writer.WriteStartElement("NumberFormat");
				if (this.numberFormat != null) writer.WriteExcelAttribute("Format", this.numberFormat);
				writer.WriteEndElement();
			}
			// Font is created with every style, so it is written unless reassigned to null.
			if (this.Font != null)
			{
				writer.WriteStartElement("Font");

				this.Font.WriteXml(writer);

				writer.WriteEndElement();
			}
		}

		#endregion
	}
}
