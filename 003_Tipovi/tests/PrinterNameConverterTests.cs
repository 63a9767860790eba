/*
 * Compares the printer names the converter offers with the CUPS destinations that lpstat lists,
 * and expects the machine's CUPS setup to include the two Tipovi queues.
 */
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using Xunit;

public class PrinterNameConverterTests
{
    public class Settings
    {
        [TypeConverter(typeof(Tipovi.PrinterNameConverter))]
        public string Printer { get; set; }
    }

    [Fact]
    public void OffersExactlyThePrintersOfCups()
    {
        // lpstat -e prints one destination name per line, and the output is read in full before
        // the process is disposed.
        ProcessStartInfo lpstat = new ProcessStartInfo("lpstat", "-e") { RedirectStandardOutput = true, UseShellExecute = false };
        string[] cups;
        using (Process process = Process.Start(lpstat))
            cups = process.StandardOutput.ReadToEnd().Split(new[] { '\n' }, System.StringSplitOptions.RemoveEmptyEntries);

        TypeConverter converter = TypeDescriptor.GetProperties(typeof(Settings))["Printer"].Converter;

        Assert.True(converter.GetStandardValuesSupported());
        Assert.True(converter.GetStandardValuesExclusive());
        string[] offered = converter.GetStandardValues().Cast<string>().ToArray();
        Assert.Contains("Tipovi_Office", offered);
        Assert.Contains("Tipovi_Archive", offered);
        // Both lists are sorted first, so their order does not matter.
        Assert.Equal(cups.OrderBy(p => p), offered.OrderBy(p => p));
    }
}
