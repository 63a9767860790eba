/*
 * Holds extension helpers shared by the serializers: a date formatter for DateTime cell text,
 * conversion of bool to "1" or "0", and a family of WriteExcelAttribute overloads. Each overload
 * writes an attribute in the ss namespace only when its value is non-null, so callers pass
 * nullable members straight through and unset settings leave no attribute. The background pattern
 * and border style overloads also omit their None value.
 */
using System.Drawing;
using System.Xml;
using System.Text;
using System;
using System.Globalization;

namespace ExcelExportLib 
{
    public static partial class Utils 
    {
        /// <summary>
        /// Builds the date part as year, then month and day zero-padded to two digits (month 3, day
        /// 5 give "-03-05"), then "T" and the 24-hour time with hours padded to two digits.
        /// </summary>
        public static string GetExcelDate(this DateTime date)
        {
            StringBuilder sb = new StringBuilder();
            // The year is not padded, so years below 1000 give fewer than four digits.
            sb.Append(date.Year);
            sb.Append("-");
            sb.Append(date.Month.ToString("00"));
            sb.Append("-");
            sb.Append(date.Day.ToString("00"));
            sb.Append("T");

            //Time
            string time = date.ToString("H:mm:ss", CultureInfo.InvariantCulture);
            if ((time.IndexOf(':')) == 1)//need an hour without leading zero, e.g. 4:00:00. If so, then add zero
            {
                sb.Append('0');
            }
            // For 4:07:09 the colon sits at position 1, so "0" is prepended, giving "T04:07:09";
            // for 13:07:09 the colon is at 2 and the text is appended unchanged.
            sb.Append(time);

            return sb.ToString();
        }
        
        public static string ToIntString(this bool value)
        {
            return value ? "1" : "0";
        }
        
        public static string ToIntString(this bool? value)
        {
            // Casts the value, so callers must pass a non-null value; the bool?
            // WriteExcelAttribute overload checks for null before calling this.
            return (bool)value ? "1" : "0";
        }
        
        public static void WriteExcelAttribute(this XmlWriter writer, string name, Color? color)
        {
            if (color != null)
                writer.WriteAttributeString("ss", name, null, GetHTML((Color)color));
        }

        public static void WriteExcelAttribute(this XmlWriter writer, string name, int? number)
        {
            if (number != null)
                writer.WriteAttributeString("ss", name, null, ((int)number).ToString());
        }

        public static void WriteExcelAttribute(this XmlWriter writer, string name, double? number)
        {
            if (number != null)
                writer.WriteAttributeString("ss", name, null, ((double)number).ToString().Replace(',','.'));
        }
        
        public static void WriteExcelAttribute(this XmlWriter writer, string name, bool? val)
        {
            if (val != null)
                writer.WriteAttributeString("ss", name, null, ToIntString(val));
        }

        public static void WriteExcelAttribute(this XmlWriter writer, string name, string  val)
        {
            if (val != null)
                writer.WriteAttributeString("ss", name, null, val);
        }
        
        public static void WriteExcelAttribute(this XmlWriter writer, string name, eFontUnderline? val)
        {
            // The enum overloads write the member name, so eFontUnderline.Single becomes "Single".
            if (val != null)
                writer.WriteAttributeString("ss", name, null, val.ToString());
        }
        
        public static void WriteExcelAttribute(this XmlWriter writer, string name, eVerticalAlignment? val)
        {
            if (val != null)
                writer.WriteAttributeString("ss", name, null, val.ToString());
        }
        
        public static void WriteExcelAttribute(this XmlWriter writer, string name, eHorizontalAlignment? val)
        {
            if (val != null)
                writer.WriteAttributeString("ss", name, null, val.ToString());
        }
        
        public static void WriteExcelAttribute(this XmlWriter writer, string name, eBorderPosition? val)
        {
            if (val != null)
                writer.WriteAttributeString("ss", name, null, val.ToString());
        }

        /// <summary>
        /// Writes the attribute if val is not null. Ommits writing None value.
        /// </summary>
        public static void WriteExcelAttribute(this XmlWriter writer, string name, eBackgroundPattern? val)
        {
            if (val == null)
                return;

            if (val == eBackgroundPattern.None)
                return;

            writer.WriteAttributeString("ss", name, null, val.ToString());
        }

        /// <summary>
        /// Writes the attribute if val is not null. Ommits writing None value.
        /// </summary>
        public static void WriteExcelAttribute(this XmlWriter writer, string name, eBorderStyle? val)
        {
            if (val == null)
                return;

            if(val == eBorderStyle.None)
                return;

            writer.WriteAttributeString("ss", name, null, val.ToString());
        }
    }
}
