/*
 * Saves small workbooks to a temporary file and checks the XML text piece by piece, covering each
 * cell kind with its placement, style output and pruning, style use counts, and the exceptions
 * thrown for invalid input.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Threading;
using ExcelExportLib;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// ExcelCellStyle.styles is shared by the whole process and Save drops unused styles from it, so
// every test starts from the registry as it was before the test and puts it back afterwards.
public class WorkbookTests : IDisposable
{
    /// <summary>
    /// xUnit creates a new instance for each test, so this copy is taken just before each test. It
    /// holds the same style objects, so changes made to a style inside a test are not undone.
    /// </summary>
    private readonly Dictionary<string, ExcelCellStyle> registry = new Dictionary<string, ExcelCellStyle>(ExcelCellStyle.styles);

    public void Dispose()
    {
        ExcelCellStyle.styles.Clear();
        foreach (KeyValuePair<string, ExcelCellStyle> style in registry)
            ExcelCellStyle.styles.Add(style.Key, style.Value);
    }

    /// <summary>
    /// Save writes to the temporary file, and the text is read back before the file is deleted.
    /// </summary>
    private static string Save(ExcelDocument doc)
    {
        string path = Path.GetTempFileName();
        doc.Save(path);
        string xml = File.ReadAllText(path);
        File.Delete(path);
        return xml;
    }

    /// <summary>
    /// Each part is searched for from the end of the previous match, so the parts must appear in
    /// this order without overlapping; in "abb", "ab" ends at 2 and "b" is then found at 2.
    /// </summary>
    private static void AssertInOrder(string xml, params string[] parts)
    {
        int at = 0;
        foreach (string part in parts)
        {
            int found = xml.IndexOf(part, at, StringComparison.Ordinal);
            Assert.True(found >= 0, "missing after position " + at + ": " + part);
            at = found + part.Length;
        }
    }

    [Fact]
    public void EveryCellKindIsSavedAsExcelReadsIt()
    {
        ExcelDocument doc = new ExcelDocument { ActiveTable = 1, Version = "12.0" };
        ExcelTable first = doc.AddTable("First sheet");
        ExcelTable second = doc.AddTable("Second");
        first.AddColumn(false, 120);
        // Placing a column at 3 leaves column 2 unset, and the next unplaced column follows as 4.
        first.AddColumn(3, true, 60);
        first.AddColumn(false, 80);

        ExcelRow row = first.AddRow();
        // The assertion expects a single &#10; between the lines, whatever Environment.NewLine is.
        row.AddCell("a" + Environment.NewLine + "b");
        row.AddCell(1234567890L);
        row.AddCell(2.5);
        row.AddCell(19.99m);
        row.AddCell(12.5, true);
        CultureInfo culture = Thread.CurrentThread.CurrentCulture;
        // Croatian culture would write 1234,5, so expecting 1234.5 checks that number text does
        // not depend on culture. The finally block restores the culture even if the call fails.
        Thread.CurrentThread.CurrentCulture = new CultureInfo("hr-HR");
        try { row.AddCell(1234.5); }
        finally { Thread.CurrentThread.CurrentCulture = culture; }

        DateTime when = new DateTime(2026, 3, 5, 14, 30, 0);
        // SkipRow leaves row 2 empty, so the dates row is saved as row 3.
        first.SkipRow();
        ExcelRow dates = first.AddRow();
        dates.AddCell(eDateType.Date, when);
        // Under en-US the DateTime cell is still expected in the ISO form 2026-03-05T14:30:00.
        Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
        try { dates.AddCell(eDateType.DateTime, when); }
        finally { Thread.CurrentThread.CurrentCulture = culture; }
        dates.AddCell(eDateType.Time, when);

        // Row 4, column 3 of the second sheet is the position the internal link below points to.
        ExcelCell target = second.AddRow(4).AddCell(3, new ExcelCell("target"));
        ExcelRow links = first.AddRow(10);
        // Column 5 is placed, "site" takes 6, "to cell" is placed at 2, the skip takes 7 and the
        // internal link lands on 8. Automatic numbering therefore continues after column 6, not
        // after 2, and the cells are saved in the order 2, 5, 6, 8.
        links.AddCell(5, new ExcelCell("placed"));
        links.AddCell("site", "http://www.example.com/");
        links.AddCell(2, new ExcelCell("to cell"));
        links.SkipCell();
        ExcelCell internalLink = links.AddCell("other sheet", second, target);
        // Row 7 is added after row 10 but is expected before it in the saved text, since rows are
        // written in index order.
        ExcelCell merged = first.AddRow(7).AddCell("merged");
        merged._cellMergeAcros = 2;
        merged._cellMergeDown = 1;
        merged._cellFormula = "=R1C2*2";
        Assert.Equal("R10C8", internalLink.GetPosition().ToString());

        string xml = Save(doc);

        // Attributes are checked in the order they are written, for example Index, Formula,
        // MergeAcross, MergeDown.
        AssertInOrder(xml,
            "<Version>12.0</Version>", "<ActiveSheet>1</ActiveSheet>",
            "<Worksheet ss:Name=\"First sheet\">",
            "<Column ss:Index=\"1\" ss:AutoFitWidth=\"0\" ss:Width=\"120\" />",
            "<Column ss:Index=\"3\" ss:AutoFitWidth=\"1\" ss:Width=\"60\" />",
            "<Column ss:Index=\"4\" ss:AutoFitWidth=\"0\" ss:Width=\"80\" />",
            "<Row ss:Index=\"1\">",
            "<Data ss:Type=\"String\">a&#10;b</Data>",
            "<Data ss:Type=\"Number\">1234567890</Data>",
            "<Data ss:Type=\"Number\">2.5</Data>",
            "<Data ss:Type=\"Number\">19.99</Data>",
            "<Data ss:Type=\"String\">12.5%</Data>",
            "<Data ss:Type=\"Number\">1234.5</Data>",
            "<Row ss:Index=\"3\">",
            "<Cell ss:Index=\"1\" ss:StyleID=\"Date\">", "<Data ss:Type=\"DateTime\">2026-03-05T14:30:00</Data>",
            "<Cell ss:Index=\"2\" ss:StyleID=\"DateTime\">", "<Data ss:Type=\"DateTime\">2026-03-05T14:30:00</Data>",
            "<Cell ss:Index=\"3\" ss:StyleID=\"Time\">", "<Data ss:Type=\"DateTime\">",
            "<Row ss:Index=\"7\">",
            "<Cell ss:Index=\"1\" ss:Formula=\"=R1C2*2\" ss:MergeAcross=\"2\" ss:MergeDown=\"1\">",
            "<Row ss:Index=\"10\">",
            "<Cell ss:Index=\"2\">", "to cell",
            "<Cell ss:Index=\"5\">", "placed",
            "<Cell ss:Index=\"6\" ss:HRef=\"http://www.example.com/\">", "<Data ss:Type=\"String\">site</Data>",
            "<Cell ss:Index=\"8\" ss:HRef=\"#'Second'!R4C3\">",
            "<Worksheet ss:Name=\"Second\">", "<Row ss:Index=\"4\">", "<Cell ss:Index=\"3\">");
    }

    [Fact]
    public void UsedStylesAreSavedWithTheirPartsAndUnusedOnesAreDropped()
    {
        ExcelCellStyle header = ExcelCellStyle.AddCellStyle("Header", "Default");
        header.AddBorder(eBorderPosition.Bottom, eBorderStyle.Continuous, eBorderWeight.Medium, Color.Black);
        // A border whose style is None is written without LineStyle but keeps its weight and
        // colour.
        header.AddBorder(eBorderPosition.Top, eBorderStyle.None, eBorderWeight.Thin, Color.Red);
        header.Font.Bold = true;
        header.Font.FontFamily = eFontFamily.Swiss;
        header.Font.Size = 11;
        header.Font.Color = Color.Blue;
        header.BacgroundColor = Color.Yellow;
        header.BackgroundPattern = eBackgroundPattern.Solid;
        header.horizontal = eHorizontalAlignment.Center;
        header.wrapText = true;
        header.numberFormat = "0.00";
        ExcelCellStyle.AddCellStyle("Unused");
        // Even with Date's use count at zero for this save, the later document below still gets
        // the Date style with its format.
        ExcelCellStyle.styles["Date"].TimesUsed = 0;
        ExcelDocument doc = new ExcelDocument { DocumentFont = "Verdana" };
        ExcelRow row = doc.AddTable("Sheet").AddRow();
        row.AddCell("Name").cellStyle = "Header";
        row.AddCell(eDateType.Time, DateTime.Today);

        string xml = Save(doc);

        // Colours appear as lowercase #rrggbb, Bold is written as 1, and the font family is
        // written in the x namespace.
        AssertInOrder(xml,
            "<Style ss:ID=\"Default\" ss:Name=\"Normal\">", "<Font ss:FontName=\"Verdana\" ss:Charset=\"204\" />",
            "<Style ss:ID=\"Time\">", "<NumberFormat ss:Format=\"h:mm;@\" />",
            "<Style ss:ID=\"Header\" ss:Parent=\"Default\">",
            "<Alignment ss:Horizontal=\"Center\" ss:WrapText=\"1\" />",
            "<Border ss:Position=\"Bottom\" ss:LineStyle=\"Continuous\" ss:Weight=\"2\" ss:Color=\"#000000\" />",
            "<Border ss:Position=\"Top\" ss:Weight=\"1\" ss:Color=\"#ff0000\" />",
            "<Interior ss:Color=\"#ffff00\" ss:Pattern=\"Solid\" />",
            "<NumberFormat ss:Format=\"0.00\" />",
            "<Font x:Family=\"Swiss\" ss:Bold=\"1\" ss:Color=\"#0000ff\" ss:Size=\"11\" />",
            "<Cell ss:Index=\"1\" ss:StyleID=\"Header\">", "<Cell ss:Index=\"2\" ss:StyleID=\"Time\">");
        // A style that no cell uses is neither written nor kept in the registry after Save.
        Assert.DoesNotContain("Unused", xml);
        Assert.False(ExcelCellStyle.styles.ContainsKey("Unused"));

        ExcelDocument later = new ExcelDocument();
        later.AddTable("Later").AddRow().AddCell(eDateType.Date, DateTime.Today);
        AssertInOrder(Save(later), "<Style ss:ID=\"Date\">", "<NumberFormat ss:Format=\"dd/mm/yy;@\" />", "<Cell ss:Index=\"1\" ss:StyleID=\"Date\">");
    }

    [Fact]
    public void CellStyleCountsFollowTheCellsThatUseThem()
    {
        ExcelCellStyle a = ExcelCellStyle.AddCellStyle("A");
        ExcelCellStyle b = ExcelCellStyle.AddCellStyle("B");
        ExcelCell cell = new ExcelCell("x") { cellStyle = "A" };
        // Each reassignment releases the previous style's count, so A and B end at zero, and the
        // unregistered name is kept as given.
        cell.cellStyle = "B";
        cell.cellStyle = "not registered";
        Assert.Equal(0, a.TimesUsed);
        Assert.Equal(0, b.TimesUsed);
        Assert.Equal("not registered", cell.cellStyle);
        ExcelCell date = new ExcelCell(eDateType.DateTime, DateTime.Now) { cellStyle = "A" };
        // Setting a date cell's style to null brings back the default style named after its date
        // type, while a number cell has no default style.
        date.cellStyle = null;
        Assert.Equal(0, a.TimesUsed);
        Assert.Equal("DateTime", date.cellStyle);
        Assert.Null(new ExcelCell(1L).cellStyle);
    }

    [Fact]
    public void InvalidWorkbooksThrowAsTheCodeSays()
    {
        ExcelDocument doc = new ExcelDocument();
        // Assert.Throws needs the exact exception type, so these lines fix the types thrown,
        // including plain SystemException and Exception.
        Assert.Throws<ArgumentException>(() => doc.AddTable(""));
        ExcelTable table = doc.AddTable("Sheet");
        Assert.Throws<ArgumentException>(() => doc.AddTable("Sheet"));
        table.AddRow(2);
        // Reusing a row index throws, and so does placing a column or a cell on an index that is
        // already taken.
        Assert.Throws<SystemException>(() => table.AddRow(2));
        table.AddColumn(false, 10);
        Assert.Throws<SystemException>(() => table.AddColumn(1, false, 10));
        ExcelRow row = table.AddRow();
        ExcelCell cell = row.AddCell("x");
        Assert.Throws<SystemException>(() => row.AddCell(1, new ExcelCell("y")));
        // A cell that is already in a row cannot be added to another row.
        Assert.Throws<ArgumentException>(() => table.AddRow().AddCell(cell));
        Assert.Throws<Exception>(() => new ExcelCell("loose").GetPosition());
        ExcelCellStyleFont font = new ExcelCellStyleFont { Size = 10 };
        Assert.Throws<ArgumentException>(() => font.Size = 0);
        // The failed assignment of 0 leaves Size null, not the earlier 10.
        Assert.Null(font.Size);
    }
}
