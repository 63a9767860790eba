/*
 * Enumerations for date kinds and for the cell kinds that pick a style.
 */
namespace ExcelExportLib 
{
	public enum eDateType
	{
		Date, DateTime, Time
	}

	public enum eCellType
	{
		Date, DateTime, Time, String, Number, Percent, HyperLink
	}
}
