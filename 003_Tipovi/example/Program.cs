/*
 * Gets the converter on Settings.Printer through TypeDescriptor, as a property grid would, and
 * prints whether it offers a fixed list of values and the printer names in that list.
 */
using System;
using System.ComponentModel;

// Prints what a property grid is offered for a printer-name property.
class Program
{
    public class Settings
    {
        [TypeConverter(typeof(Tipovi.PrinterNameConverter))]
        public string Printer { get; set; }
    }

    static void Main()
    {
        TypeConverter converter = TypeDescriptor.GetProperties(typeof(Settings))["Printer"].Converter;
        Console.WriteLine("Standard values supported: " + converter.GetStandardValuesSupported());
        Console.WriteLine("Standard values exclusive: " + converter.GetStandardValuesExclusive());
        foreach (string printer in converter.GetStandardValues())
            Console.WriteLine(printer);
    }
}
