/*
 * Offers the names of the printers installed on the machine as the only allowed values for a
 * string property edited through a type converter.
 */
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Drawing.Printing;
namespace Tipovi
{
	public class PrinterNameConverter : StringConverter
	{

#region Constructor
		public PrinterNameConverter()
		{
		}
#endregion

#region Properties
		public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
		{
			return true;
		}

		/// <summary>
		/// Returning true limits input to the listed printer names, so free text is not accepted.
		/// </summary>
		public override bool GetStandardValuesExclusive(ITypeDescriptorContext context)
		{
			return true;
		}

		public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
		{
			Collection<string> Printers = new Collection<string>();
			// The installed printers are read again on each call, and a null result gives an empty
			// list.
			PrinterSettings.StringCollection Installed = PrinterSettings.InstalledPrinters;
			if (Installed != null) {
				foreach (string printer in Installed) {
					Printers.Add(printer);
				}
			}
			return new TypeConverter.StandardValuesCollection(Printers);
		}
#endregion
	}
}
