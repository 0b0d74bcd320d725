// Stand-in for the FarPoint Spread grid, which is not served: SaveExcel writes the sheets as an
// Excel XML workbook (SpreadsheetML), which Excel and LibreOffice open. Own code written from the
// suite's callers.
using System;
using System.Globalization;
using System.Xml;
using FarPoint.Win.Spread;

namespace FarPoint.Excel
{
    /// <summary>What SaveExcel writes beside the cells.</summary>
    [Flags]
    public enum ExcelSaveFlags
    {
        NoFlagsSet = 0,
        /// <summary>A first column with the row numbers.</summary>
        SaveCustomRowHeaders = 1,
        /// <summary>A first row with the column header texts.</summary>
        SaveCustomColumnHeaders = 2,
        /// <summary>The values of formula cells instead of their formulas.</summary>
        DataOnly = 4,
    }
}

namespace FarPoint.Win.Spread
{
    using FarPoint.Excel;

    public partial class FpSpread
    {
        /// <summary>Writes every sheet, all rows including those filtered out; False when the file can't be written.</summary>
        public bool SaveExcel(string fileName, ExcelSaveFlags flags)
        {
            try
            {
                using (var w = XmlWriter.Create(fileName, new XmlWriterSettings { Indent = true }))
                {
                    const string ss = "urn:schemas-microsoft-com:office:spreadsheet";
                    w.WriteStartDocument();
                    w.WriteProcessingInstruction("mso-application", "progid=\"Excel.Sheet\"");
                    w.WriteStartElement("Workbook", ss);
                    w.WriteAttributeString("xmlns", "ss", null, ss);
                    // The stub writes only a short-date number style, whatever the flags. The
                    // Spread control carries its cell formatting into the workbook, but here
                    // fonts, colours and column widths are not saved.
                    w.WriteStartElement("Styles", ss);
                    w.WriteStartElement("Style", ss); w.WriteAttributeString("ID", ss, "d");
                    w.WriteStartElement("NumberFormat", ss); w.WriteAttributeString("Format", ss, "Short Date");
                    w.WriteEndElement(); w.WriteEndElement(); w.WriteEndElement();
                    foreach (SheetView sheet in Sheets)
                    {
                        w.WriteStartElement("Worksheet", ss); w.WriteAttributeString("Name", ss, sheet.SheetName);
                        w.WriteStartElement("Table", ss);
                        bool rowHeaders = (flags & ExcelSaveFlags.SaveCustomRowHeaders) != 0;
                        if ((flags & ExcelSaveFlags.SaveCustomColumnHeaders) != 0)
                        {
                            w.WriteStartElement("Row", ss);
                            if (rowHeaders) WriteCell(w, null, null);
                            for (int c = 0; c < sheet.ColumnCount; c++) WriteCell(w, sheet.ColumnHeader.Caption(c), null);
                            w.WriteEndElement();
                        }
                        for (int r = 0; r < sheet.RowCount; r++)
                        {
                            w.WriteStartElement("Row", ss);
                            if (rowHeaders) WriteCell(w, r + 1, null);
                            for (int c = 0; c < sheet.ColumnCount; c++)
                            {
                                var cell = sheet.Cells[r, c];
                                WriteCell(w, cell.Value, (flags & ExcelSaveFlags.DataOnly) == 0 ? cell.Formula : null);
                            }
                            w.WriteEndElement();
                        }
                        w.WriteEndElement(); w.WriteEndElement();
                    }
                    w.WriteEndElement();
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static void WriteCell(XmlWriter w, object value, string formula)
        {
            const string ss = "urn:schemas-microsoft-com:office:spreadsheet";
            w.WriteStartElement("Cell", ss);
            if (value is DateTime) w.WriteAttributeString("StyleID", ss, "d");
            if (formula != null) w.WriteAttributeString("Formula", ss, "=" + formula);
            if (value != null)
            {
                w.WriteStartElement("Data", ss);
                string type = CellType.GeneralCellType.IsNumber(value) ? "Number" : value is DateTime ? "DateTime" : value is bool ? "Boolean" : "String";
                w.WriteAttributeString("Type", ss, type);
                w.WriteString(type == "Number" ? Convert.ToDouble(value).ToString("R", CultureInfo.InvariantCulture)
                    : value is DateTime d ? d.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
                    : value is bool b ? (b ? "1" : "0") : Convert.ToString(value, CultureInfo.CurrentCulture));
                w.WriteEndElement();
            }
            w.WriteEndElement();
        }
    }
}
