using System.Drawing;

namespace ExcelExportLib
{
	public enum eBorderPosition { Left, Top, Right, Bottom, None };
	public enum eBorderStyle { None, Continuous, Dash, Dot, DashDot, DashDotDot };
	public enum eBorderWeight : byte { Hairline = 0, Thin = 1, Medium = 2, Thick = 3 };

	public partial class ExcelCellStyleBorder
	{
		/// <summary>
		/// A thin, continuous, black border at the given position.
		/// </summary>
		public ExcelCellStyleBorder(eBorderPosition position)
			: this(position, eBorderStyle.Continuous, eBorderWeight.Thin, Color.Black)
		{
		}
	}
}
