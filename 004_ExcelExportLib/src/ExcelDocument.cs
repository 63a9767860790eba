/*
 * The workbook root owns the list of tables and writes the whole spreadsheet XML file in one pass.
 * Callers create sheets through AddTable, fill them, then call Save. Save writes the document
 * properties and the active sheet number, then every style from the shared ExcelCellStyle.styles
 * dictionary, then each table as a Worksheet in list order. Styles are global rather than per
 * document, so Save runs CleanUpStyles for this document and overwrites the Default style's font
 * name before writing them.
 */
using System.Xml;
using System.Text;
using System;
using System.Collections.Generic;

namespace ExcelExportLib
{
   /// <summary>
   /// Main class that represents a document for creation and manipulation.
   /// </summary>
    public class ExcelDocument
    {
        /// <summary>
        /// When null, Save falls back to the system default code page.
        /// </summary>
        public System.Text.Encoding xml_encoding;

        /// <summary>
        /// Written as the ActiveSheet number without being checked against tables.Count.
        /// </summary>
        public int ActiveTable = 0;

       #region Document Properties

        public string Author = "ExcelExportLib";
       
        public string LastAuthor = "ExcelExportLib";
       
        /// <summary>
        /// Evaluated when the document object is constructed, not when Save runs.
        /// </summary>
        public DateTime CreationDate = System.DateTime.Now;

        /// <summary>
        /// Font name to be used by default across document.
        /// </summary>
        public string DocumentFont = "Arial";
       
        public string Company = "ExcelExportLib";
       
        public string Version = "11.9999";

        #endregion

        /// <summary>
        /// Collection of tables. Each table is a separate sheet within the document.
        /// </summary>
        public List<ExcelTable> tables = new List<ExcelTable>(); 

        /// <summary>
        /// Adds and returns a new table with specified name.
        /// </summary>
        public ExcelTable AddTable(string name)
        {
            // A null name throws NullReferenceException here. An empty name is rejected, and so is
            // a name already in use, compared with case-sensitive ordinal equality, so "Sheet1"
            // and "sheet1" can coexist.
            if (name.Length == 0)
                throw new ArgumentException("Table name can't be empty!");
            foreach (ExcelTable t in tables)
                if (t.tableName == name)
                    throw new ArgumentException("Table with this name already exists! MS Excel didn't allow duplicate tables names.");
            ExcelTable table = new ExcelTable(name);
            tables.Add(table);

            return table;
        }

        /// <summary>
        /// Specifies whether to check every time before export to excel that the used styles are within allowed ranges of style attributes.
        /// This is checked by default to avoid errors.
        /// </summary>
        public bool CheckStylesBeforeSaving = true;
                   
       
        /// <summary>
        /// Saves the file to the file path specified.
        /// </summary>
        public void Save(string fn)
        {
            Encoding enc;
            // enc is both the writer's output encoding and the encoding named in the XML
            // declaration.
            if (xml_encoding != null)
                enc = xml_encoding;
            else enc = Encoding.GetEncoding(Encoding.Default.CodePage);
            
            using (XmlTextWriter xmlWriter = new XmlTextWriter(fn, enc))
            {
                xmlWriter.Formatting = Formatting.Indented;
                xmlWriter.WriteStartDocument();
                    xmlWriter.WriteProcessingInstruction("mso-application", "progid=\"Excel.Sheet\"");
 
                    xmlWriter.WriteStartElement("Workbook");
                        // Declares the ss prefix that every WriteExcelAttribute call writes under;
                        // it has to be in scope on the root before any child writes attributes.
                        xmlWriter.WriteAttributeString("xmlns", null, null, "urn:schemas-microsoft-com:office:spreadsheet");
                        xmlWriter.WriteAttributeString("xmlns", "o", null, "urn:schemas-microsoft-com:office:office");
                        xmlWriter.WriteAttributeString("xmlns", "x", null, "urn:schemas-microsoft-com:office:excel");
                        xmlWriter.WriteAttributeString("xmlns", "ss", null, "urn:schemas-microsoft-com:office:spreadsheet");
                        xmlWriter.WriteAttributeString("xmlns", "html", null, "http://www.w3.org/TR/REC-html40");
                        
                        xmlWriter.WriteStartElement("DocumentProperties");
                            xmlWriter.WriteAttributeString("xmlns", null, null, "urn:schemas-microsoft-com:office:office");
                            xmlWriter.WriteElementString("Author", Author);
                            xmlWriter.WriteElementString("LastAuthor", LastAuthor);
                            // Uses the same year-month-day "T" time text as date cells.
                            xmlWriter.WriteElementString("Created", Utils.GetExcelDate(CreationDate));
                            xmlWriter.WriteElementString("Company", Company);
                            xmlWriter.WriteElementString("Version", Version);
                        xmlWriter.WriteEndElement();

                         xmlWriter.WriteStartElement("ExcelWorkbook");
                            xmlWriter.WriteAttributeString("xmlns", null, null, "urn:schemas-microsoft-com:office:excel");
                            xmlWriter.WriteElementString("ActiveSheet", ActiveTable.ToString());
                        xmlWriter.WriteEndElement();

                        xmlWriter.WriteStartElement("Styles");
                            // Cleanup runs before the loop below, so its changes to styles show up
                            // in the Style elements written.
                            if (CheckStylesBeforeSaving)
                                ExcelCellStyle.CleanUpStyles(this);

                            ExcelCellStyle defaultStyle;
                            // The lookup tolerates a missing Default style. When one is present,
                            // DocumentFont replaces its font name on every save and discards any
                            // name set earlier.
                            if (ExcelCellStyle.styles.TryGetValue("Default", out defaultStyle))
                                defaultStyle.Font.Name = DocumentFont;

                            // Style elements come out in the dictionary's enumeration order.
                            foreach (ExcelCellStyle ecs in ExcelCellStyle.styles.Values)
                            {
                                xmlWriter.WriteStartElement("Style");
                                ecs.WriteXml(xmlWriter);
                                xmlWriter.WriteEndElement();
                            }
                        xmlWriter.WriteEndElement();
 
                        // Tables are written in list order; each writes its own Name attribute and
                        // its Table element inside the Worksheet opened here.
                        foreach (ExcelTable et in tables)
                        {
                            xmlWriter.WriteStartElement("Worksheet");
                            et.WriteXml(xmlWriter);
                            xmlWriter.WriteEndElement();
                        }
                 xmlWriter.WriteEndElement();
                 xmlWriter.WriteEndDocument();
            }
        }
    }
}
