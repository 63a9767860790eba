/*
 * Registers a named header style, fills a Data sheet with one row per kind of cell and a Summary
 * sheet with one value, then saves the workbook as XML to the first command-line argument.
 */
using System;
using System.Drawing;
using ExcelExportLib;

// Writes a two-sheet workbook to the path given on the command line.
class Program
{
    static void Main(string[] args)
    {
        // Styles live in a process-wide registry by name, and cells refer to them through their
        // cellStyle string.
        ExcelCellStyle header = ExcelCellStyle.AddCellStyle("Header");
        header.Font.Bold = true;
        header.AddBorder(eBorderPosition.Bottom, eBorderStyle.Continuous, eBorderWeight.Medium, Color.Black);
        header.BacgroundColor = Color.LightSteelBlue;
        header.BackgroundPattern = eBackgroundPattern.Solid;
        header.horizontal = eHorizontalAlignment.Center;

        ExcelDocument doc = new ExcelDocument();
        ExcelTable data = doc.AddTable("Data");
        ExcelTable summary = doc.AddTable("Summary");
        data.AddColumn(false, 120);
        data.AddColumn(false, 120);
        data.AddColumn(false, 150);

        ExcelRow head = data.AddRow();
        head.AddCell("Kind").cellStyle = "Header";
        head.AddCell("Value").cellStyle = "Header";
        head.AddCell("More").cellStyle = "Header";

        ExcelRow numbers = data.AddRow();
        numbers.AddCell("Numbers");
        numbers.AddCell(1234567890L);
        numbers.AddCell(3.25);
        numbers.AddCell(19.99m);
        // The bool overload marks a percentage, which is saved as the text "12.5%" rather than as
        // a number.
        numbers.AddCell(12.5, true);

        ExcelRow text = data.AddRow();
        text.AddCell("Text");
        text.AddCell("first line" + Environment.NewLine + "second line");
        // SkipRow leaves row 4 empty, so the dates row becomes row 5.
        data.SkipRow();

        DateTime when = new DateTime(2026, 3, 5, 14, 30, 0);
        ExcelRow dates = data.AddRow();
        dates.AddCell("Dates");
        dates.AddCell(eDateType.Date, when);
        dates.AddCell(eDateType.DateTime, when);
        dates.AddCell(eDateType.Time, when);

        // The total sits at row 1, column 2 of Summary, and the link added below points there as
        // #'Summary'!R1C2.
        ExcelCell total = summary.AddRow().AddCell(2, new ExcelCell(100L));
        ExcelRow links = data.AddRow();
        links.AddCell("Links");
        links.AddCell("Example site", "http://www.example.com/");
        links.SkipCell();
        links.AddCell("Total on Summary", summary, total);

        ExcelRow placed = data.AddRow(10);
        placed.AddCell("Merged over two columns")._cellMergeAcros = 1;
        // R2C2 is absolute R1C1 notation for row 2, column 2 of this sheet, which holds the
        // 1234567890 cell.
        placed.AddCell(4, new ExcelCell(0L))._cellFormula = "=R2C2*2";

        doc.Save(args[0]);
        Console.WriteLine("Written " + args[0]);
    }
}
