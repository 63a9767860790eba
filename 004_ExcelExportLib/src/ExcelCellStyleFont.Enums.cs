/*
 * Value sets for a cell style font's family, underline and vertical alignment.
 */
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
}
