// Stand-in for GemBox.Spreadsheet: the workbook, worksheet, cell and style members that cXL calls,
// written to and read from real .xls files through NPOI (HSSF). SetLicense is a licence mechanism
// and stays in force: a key can be set once, and only the documented free key FREE-LIMITED-KEY is
// accepted; any other key is refused with an exception.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;

namespace GemBox.Spreadsheet
{
    public static class SpreadsheetInfo
    {
        const string FreeKey = "FREE-LIMITED-KEY";
        static string licenseKey;

        public static void SetLicense(string key)
        {
            if (licenseKey != null) return;
            if (key != FreeKey) throw new InvalidOperationException("The license key '" + key + "' is not valid.");
            licenseKey = key;
        }
    }

    public class ExcelFont
    {
        public Color Color { get; set; }
        public int Weight { get; set; }
        public ExcelFont() { Color = Color.Black; Weight = 400; }
    }

    public class CellStyle
    {
        public string NumberFormat { get; set; }
        public ExcelFont Font { get; private set; }
        public CellStyle() { NumberFormat = "General"; Font = new ExcelFont(); }
    }

    public class ExcelCell
    {
        public object Value { get; set; }
        public CellStyle Style { get; set; }
        public ExcelCell() { Style = new CellStyle(); }
    }

    public class ExcelWorksheet
    {
        internal readonly SortedDictionary<long, ExcelCell> cells = new SortedDictionary<long, ExcelCell>();
        public string Name { get; set; }
        internal ExcelWorksheet(string name) { Name = name; }

        public ExcelCell Cells(int row, int column)
        {
            long key = ((long)row << 16) | (uint)column;
            ExcelCell cell;
            if (!cells.TryGetValue(key, out cell)) cells[key] = cell = new ExcelCell();
            return cell;
        }
    }

    public class ExcelWorksheetCollection : IEnumerable<ExcelWorksheet>
    {
        internal readonly List<ExcelWorksheet> sheets = new List<ExcelWorksheet>();
        public ExcelWorksheet Add(string name)
        {
            var sheet = new ExcelWorksheet(name);
            sheets.Add(sheet);
            return sheet;
        }

        public IEnumerator<ExcelWorksheet> GetEnumerator() { return sheets.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class ExcelFile
    {
        public ExcelWorksheetCollection Worksheets { get; private set; }
        public ExcelFile() { Worksheets = new ExcelWorksheetCollection(); }

        public void LoadXls(string path)
        {
            Worksheets = new ExcelWorksheetCollection();
            using (var stream = File.OpenRead(path))
            {
                var book = new HSSFWorkbook(stream);
                for (int s = 0; s < book.NumberOfSheets; s++)
                {
                    ISheet source = book.GetSheetAt(s);
                    ExcelWorksheet sheet = Worksheets.Add(source.SheetName);
                    // Only values are read: every numeric cell, a date cell included, comes back
                    // as a double and any other cell as its NPOI text, and no style is loaded,
                    // whereas GemBox also reads dates as DateTime and loads cell formatting.
                    foreach (IRow row in source)
                        foreach (ICell cell in row)
                            sheet.Cells(cell.RowIndex, cell.ColumnIndex).Value = cell.CellType == CellType.Numeric ? (object)cell.NumericCellValue : cell.ToString();
                }
            }
        }

        public void SaveXls(string path)
        {
            var book = new HSSFWorkbook();
            var styles = new Dictionary<string, ICellStyle>();
            foreach (ExcelWorksheet sheet in Worksheets)
            {
                ISheet target = book.CreateSheet(sheet.Name);
                foreach (KeyValuePair<long, ExcelCell> entry in sheet.cells)
                {
                    int rowIndex = (int)(entry.Key >> 16), columnIndex = (int)(entry.Key & 0xFFFF);
                    IRow row = target.GetRow(rowIndex) ?? target.CreateRow(rowIndex);
                    ICell cell = row.CreateCell(columnIndex);
                    object value = entry.Value.Value;
                    // Only numeric types become number cells, and any other non-null value is
                    // written as its ToString text, so a DateTime or bool is saved as text, unlike
                    // GemBox, which keeps date and boolean cells.
                    if (value is int || value is double || value is short || value is long || value is float || value is decimal) cell.SetCellValue(Convert.ToDouble(value));
                    else if (value != null) cell.SetCellValue(value.ToString());
                    cell.CellStyle = StyleFor(book, styles, entry.Value.Style);
                }
            }
            using (var stream = File.Create(path)) book.Write(stream);
        }

        static ICellStyle StyleFor(HSSFWorkbook book, Dictionary<string, ICellStyle> styles, CellStyle style)
        {
            string key = style.NumberFormat + "|" + style.Font.Color.ToArgb() + "|" + style.Font.Weight;
            ICellStyle result;
            if (styles.TryGetValue(key, out result)) return result;
            result = book.CreateCellStyle();
            result.DataFormat = book.CreateDataFormat().GetFormat(style.NumberFormat);
            IFont font = book.CreateFont();
            font.Color = book.GetCustomPalette().FindSimilarColor(style.Font.Color.R, style.Font.Color.G, style.Font.Color.B).Indexed;
            font.IsBold = style.Font.Weight >= 700;
            result.SetFont(font);
            styles[key] = result;
            return result;
        }
    }
}
