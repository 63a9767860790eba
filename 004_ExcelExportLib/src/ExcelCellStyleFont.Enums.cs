using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Xml;
using System.Xml.Serialization;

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
