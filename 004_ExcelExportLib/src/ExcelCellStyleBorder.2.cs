using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Xml;
using System.Xml.Serialization;

namespace ExcelExportLib
{
	public enum eBorderPosition { Left, Top, Right, Bottom, None };
	public enum eBorderStyle { None, Continuous, Dash, Dot, DashDot, DashDotDot };
	public enum eBorderWeight : byte { Hairline = 0, Thin = 1, Medium = 2, Thick = 3 };

	public class ExcelCellStyleBorder : IXmlSerializable
	{

		public Color Color;
		public eBorderPosition Position;
		public eBorderStyle Style;
		public eBorderWeight Weight;

		public ExcelCellStyleBorder()
			: this(eBorderPosition.Bottom, eBorderStyle.Continuous, eBorderWeight.Thin, Color.Black)
		{
		}

		public ExcelCellStyleBorder(eBorderPosition position)
			: this(position, eBorderStyle.Continuous, eBorderWeight.Thin, Color.Black)
		{
		}

		/// <summary>
		/// Other constructors default to a thin, continuous, black bottom border.
		/// </summary>
		public ExcelCellStyleBorder(eBorderPosition position, eBorderStyle style, eBorderWeight weight, Color color)
		{
			this.Position = position;
			this.Style = style;
			this.Weight = weight;
			this.Color = color;
		}

		#region IXmlSerializable Interface Implementation

		public System.Xml.Schema.XmlSchema GetSchema()
		{
			// no shema needed
			return null;
		}

		public void ReadXml(XmlReader reader)
		{
			// The element name is matched without regard to case; any other current element
			// throws.
			if (reader.Name.Equals("Border", StringComparison.InvariantCultureIgnoreCase))
			{

				// skip start_element
				reader.Read();
				// Child elements must appear in the order Position, Color, Weight, LineStyle,
				// matching WriteXml, since each read consumes the next element.
				this.Position = (eBorderPosition)(reader.ReadElementContentAsInt());

				// Only a named colour round-trips exactly, because WriteXml writes Color.Name; a
				// colour built from ARGB writes its hex name.
				this.Color = Color.FromName(reader.ReadElementContentAsString());

				this.Weight = (eBorderWeight)(reader.ReadElementContentAsInt());

				this.Style = (eBorderStyle)Enum.Parse(typeof(eBorderStyle), reader.ReadElementContentAsString());
			}
			else
			{
				throw new InvalidOperationException("Border XML element expected, but actual is: " + reader.Name);
			}
		}

		public void WriteXml(XmlWriter writer)
		{
			// Position and Weight are written as integers, so reordering either enum changes the
			// meaning of existing output.
			writer.WriteExcelElement("Position", (int)Position);
			writer.WriteExcelElement("Color", Color.Name);
			writer.WriteExcelElement("Weight", (int)Weight);
			writer.WriteExcelElement("LineStyle", Style.ToString());
		}

		#endregion
	}
}
