using System.Drawing;
using System.IO;
using System.Xml;
using ExcelExportLib;
using Xunit;

public class WorkbookTests
{
    [Fact]
    public void StyledCellIsSavedWithBorderFontAndInterior()
    {
        ExcelCellStyle style = ExcelCellStyle.AddCellStyle("Header");
        style.AddBorder(eBorderPosition.Bottom, eBorderStyle.Continuous, eBorderWeight.Medium, Color.Black);
        style.Font.Bold = true;
        style.BacgroundColor = Color.Yellow;
        style.BackgroundPattern = eBackgroundPattern.Solid;
        ExcelDocument doc = new ExcelDocument();
        ExcelTable table = doc.AddTable("Sheet");
        table.AddRow().AddCell("Name").cellStyle = "Header";
        string path = Path.GetTempFileName();
        doc.Save(path);
        string xml = File.ReadAllText(path);
        Assert.Contains("<Border ss:Position=\"Bottom\" ss:LineStyle=\"Continuous\" ss:Weight=\"2\" ss:Color=\"Black\" />", xml);
        Assert.Contains("ss:Bold=\"1\"", xml);
        Assert.Contains("<Interior ss:Color=\"Yellow\" ss:Pattern=\"Solid\" />", xml);
        Assert.Contains("<Cell ss:Index=\"1\" ss:StyleID=\"Header\">", xml);
    }
}
