// Stand-in for the Cell report ActiveX (AxCELL50Lib.AxCell): its file format and the Excel export.
//
// Workbook files (templates Reports\*.cll, the saved *.cll_data, *.cllb backups and SaveToBuffer blobs) are
// UTF-8 text, one statement a line, meant to be written by hand too. Blank lines and lines starting with
// "#" are ignored. Columns are letters (A is column 1), rows are numbers from 1; "B3" is a cell, "A1:H2" a
// block, "B:D" columns and "3:5" rows.
//
//   sheet 单价分析表          starts a sheet; the rest of the line is its label
//   size 8 40                 8 columns and 40 rows; without it a sheet is as big as what is named in it
//   width A 40                column width in pixels (default 72); also "width B:D 90"
//   height 1 32               row height in pixels (default 20); also "height 3:5 24"
//   hide C                    hidden columns ("hide C:D") or rows ("hide 7:9")
//   break 41 81               a printed page starts at each of these rows
//   fixed 1:3                 frozen rows ("fixed 1:3") or columns ("fixed A:B")
//   bottomtitle 38:40         rows printed at the foot of every page
//   merge A1:H1 A2:C2         merged blocks; the first cell's content is shown
//   style A5:H5 num=2 align=34 font=12 textstyle=2 hidezero border=LTRB
//                             num=digits gives a number format; align adds 1 left, 2 right, 4 centre,
//                             8 top, 16 bottom, 32 middle (0 general); font in points; textstyle=2 wraps;
//                             hidezero shows 0 as blank; border names the Left Top Right Bottom edges
//                             drawn on every cell of the block
//   A1 = 单价分析表            a text cell: everything after "= " ("\n" is a line break, "\\" a backslash)
//   A6 # 1.5                  a number cell
//
// SaveFile writes the same statements back, one style line per formatted cell. ExportExcelFile writes an
// Excel 2003 XML workbook (SpreadsheetML) with every sheet, its merges, widths, heights, hidden lines and
// formats.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;

namespace AxCELL50Lib
{
    /// <summary>
    /// Read turns the statement text into a Workbook one line at a time: ReadLine carries the
    /// current sheet forward, and Grown enlarges the sheet to fit every address it parses. Format,
    /// overflow and index errors are rethrown as a FormatException that names the line. Write emits
    /// the statements again in a fixed order per sheet. ExportSpreadsheet first gathers each
    /// distinct cell format into a shared style list, so that the Styles element can be written
    /// before the worksheets, whose cells then look up the same ids.
    /// </summary>
    internal static class CellFile
    {
        static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;
        static readonly Regex ContentLine = new Regex(@"^([A-Za-z]+[0-9]+)\s*([=#]) ?(.*)$");

        public static Workbook Read(string text)
        {
            var book = new Workbook();
            Sheet sheet = null;
            var lines = text.TrimStart('\uFEFF').Split('\n');
            for (int index = 0; index < lines.Length; index++)
            {
                var line = lines[index].TrimEnd('\r').TrimStart();
                if (line.Length == 0 || line[0] == '#') continue;
                try
                {
                    sheet = ReadLine(book, sheet, line);
                }
                catch (Exception exception) when (exception is FormatException || exception is OverflowException || exception is IndexOutOfRangeException)
                {
                    throw new FormatException("line " + (index + 1) + ": " + exception.Message);
                }
            }
            if (book.Sheets.Count == 0) throw new FormatException("no sheet");
            return book;
        }

        static Sheet ReadLine(Workbook book, Sheet sheet, string line)
        {
            var words = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            if (words[0] == "sheet")
            {
                sheet = new Sheet(line.Substring(5).Trim(), 1, 1);
                book.Sheets.Add(sheet);
                return sheet;
            }
            if (sheet == null) throw new FormatException("a sheet line must come first");
            var content = ContentLine.Match(line);
            if (content.Success)
            {
                var range = Grown(sheet, content.Groups[1].Value);
                var cell = sheet.At(range.Column1, range.Row1);
                if (content.Groups[2].Value == "#")
                {
                    cell.Number = double.Parse(content.Groups[3].Value, NumberStyles.Float, Invariant);
                    cell.IsNumber = true;
                }
                else cell.Text = Unescape(content.Groups[3].Value);
                return sheet;
            }
            if (words.Length < 2) throw new FormatException("'" + line + "' is incomplete");
            switch (words[0])
            {
                case "size":
                    sheet.Resize(Number(words[1]) + 1, Number(words[2]) + 1);
                    break;
                case "width":
                case "height":
                    var lines = Grown(sheet, words[1]);
                    bool widths = words[0] == "width";
                    for (int index = widths ? lines.Column1 : lines.Row1; index <= (widths ? lines.Column2 : lines.Row2); index++)
                        (widths ? sheet.Columns : sheet.Rows)[index].Size = Number(words[2]);
                    break;
                case "hide":
                    var hidden = Grown(sheet, words[1]);
                    if (IsRows(words[1])) for (int row = hidden.Row1; row <= hidden.Row2; row++) sheet.Rows[row].Hidden = true;
                    else for (int column = hidden.Column1; column <= hidden.Column2; column++) sheet.Columns[column].Hidden = true;
                    break;
                case "break":
                    foreach (var word in words.Skip(1)) sheet.Rows[Grown(sheet, word).Row1].PageBreak = true;
                    break;
                case "fixed":
                    var frozen = Grown(sheet, words[1]);
                    if (IsRows(words[1])) { sheet.FixedRowFirst = frozen.Row1; sheet.FixedRowLast = frozen.Row2; }
                    else { sheet.FixedColumnFirst = frozen.Column1; sheet.FixedColumnLast = frozen.Column2; }
                    break;
                case "bottomtitle":
                    var title = Grown(sheet, words[1]);
                    sheet.BottomTitleFirst = title.Row1;
                    sheet.BottomTitleLast = title.Row2;
                    break;
                case "merge":
                    foreach (var word in words.Skip(1)) sheet.Merge(Grown(sheet, word));
                    break;
                case "style":
                    var block = Grown(sheet, words[1]);
                    for (int row = block.Row1; row <= block.Row2; row++)
                        for (int column = block.Column1; column <= block.Column2; column++)
                            foreach (var word in words.Skip(2)) ReadStyle(sheet.At(column, row), word);
                    break;
                default:
                    throw new FormatException("unknown statement '" + words[0] + "'");
            }
            return sheet;
        }

        static void ReadStyle(CellData cell, string word)
        {
            var pair = word.Split('=');
            switch (pair[0])
            {
                case "num": cell.Numeric = true; cell.Digits = Number(pair[1]); break;
                case "align": cell.Align = Number(pair[1]); break;
                case "font": cell.FontSize = Number(pair[1]); break;
                case "textstyle": cell.TextStyle = Number(pair[1]); break;
                case "hidezero": cell.HideZero = true; break;
                case "border":
                    foreach (char edge in pair[1].ToUpperInvariant())
                        cell.Borders |= edge == 'L' ? Edges.Left : edge == 'T' ? Edges.Top : edge == 'R' ? Edges.Right
                                      : edge == 'B' ? Edges.Bottom : throw new FormatException("unknown edge '" + edge + "'");
                    break;
                default: throw new FormatException("unknown style '" + word + "'");
            }
        }

        static int Number(string text) => int.Parse(text, NumberStyles.Integer, Invariant);

        static bool IsRows(string text) => char.IsDigit(text[0]);

        /// <summary>Reads "B3", "A1:H2", "B:D" or "3:5" and grows the sheet to hold it.</summary>
        static CellRange Grown(Sheet sheet, string text)
        {
            var parts = text.Split(':');
            if (parts.Length > 2) throw new FormatException("'" + text + "' is not a cell, block, column or row");
            int column1, row1, column2, row2;
            Address(parts[0], out column1, out row1);
            Address(parts[parts.Length - 1], out column2, out row2);
            if (column1 == 0 != (column2 == 0) || row1 == 0 != (row2 == 0)) throw new FormatException("'" + text + "' mixes kinds");
            if (column1 == 0) { column1 = 1; column2 = Math.Max(1, sheet.ColumnCount - 1); }
            if (row1 == 0) { row1 = 1; row2 = Math.Max(1, sheet.RowCount - 1); }
            var range = new CellRange(column1, row1, column2, row2);
            sheet.Resize(Math.Max(sheet.ColumnCount, range.Column2 + 1), Math.Max(sheet.RowCount, range.Row2 + 1));
            return range;
        }

        /// <summary>Column and row of "B3"; 0 for the part that is missing ("B" or "3").</summary>
        static void Address(string text, out int column, out int row)
        {
            int index = 0;
            column = 0;
            while (index < text.Length && char.IsLetter(text[index]) && text[index] < 128)
                column = column * 26 + char.ToUpperInvariant(text[index++]) - 'A' + 1;
            row = index < text.Length ? Number(text.Substring(index)) : 0;
            if (column == 0 && row == 0 || index == 0 && row <= 0) throw new FormatException("'" + text + "' is not a cell, column or row");
        }

        public static string ColumnName(int column)
        {
            var name = "";
            for (; column > 0; column = (column - 1) / 26) name = (char)('A' + (column - 1) % 26) + name;
            return name;
        }

        static string Escape(string text) => text.Replace("\\", "\\\\").Replace("\r", "\\r").Replace("\n", "\\n");

        static string Unescape(string text)
        {
            var result = new StringBuilder(text.Length);
            for (int index = 0; index < text.Length; index++)
            {
                if (text[index] != '\\' || index + 1 == text.Length) { result.Append(text[index]); continue; }
                char next = text[++index];
                result.Append(next == 'n' ? '\n' : next == 'r' ? '\r' : next);
            }
            return result.ToString();
        }

        public static string Write(IEnumerable<Sheet> sheets)
        {
            var text = new StringBuilder("# Cell workbook: UTF-8 text, one statement a line\n");
            foreach (var sheet in sheets)
            {
                text.Append("sheet ").Append(sheet.Label).Append('\n');
                text.Append("size ").Append(sheet.ColumnCount - 1).Append(' ').Append(sheet.RowCount - 1).Append('\n');
                for (int column = 1; column < sheet.ColumnCount; column++)
                {
                    var line = sheet.Columns[column];
                    if (line.Size != Sheet.DefaultColumnWidth) text.Append("width ").Append(ColumnName(column)).Append(' ').Append(line.Size).Append('\n');
                    if (line.Hidden) text.Append("hide ").Append(ColumnName(column)).Append('\n');
                }
                for (int row = 1; row < sheet.RowCount; row++)
                {
                    var line = sheet.Rows[row];
                    if (line.Size != Sheet.DefaultRowHeight) text.Append("height ").Append(row).Append(' ').Append(line.Size).Append('\n');
                    if (line.Hidden) text.Append("hide ").Append(row).Append('\n');
                    if (line.PageBreak) text.Append("break ").Append(row).Append('\n');
                }
                if (sheet.FixedRowLast >= sheet.FixedRowFirst) text.Append("fixed ").Append(sheet.FixedRowFirst).Append(':').Append(sheet.FixedRowLast).Append('\n');
                if (sheet.FixedColumnLast >= sheet.FixedColumnFirst)
                    text.Append("fixed ").Append(ColumnName(sheet.FixedColumnFirst)).Append(':').Append(ColumnName(sheet.FixedColumnLast)).Append('\n');
                if (sheet.BottomTitleFirst > 0)
                    text.Append("bottomtitle ").Append(sheet.BottomTitleFirst).Append(':').Append(Math.Max(sheet.BottomTitleFirst, sheet.BottomTitleLast)).Append('\n');
                foreach (var merge in sheet.Merges) text.Append("merge ").Append(Name(merge)).Append('\n');
                for (int row = 1; row < sheet.RowCount; row++)
                    for (int column = 1; column < sheet.ColumnCount; column++)
                    {
                        var cell = sheet.Get(column, row);
                        if (cell == null) continue;
                        var name = ColumnName(column) + row;
                        if (cell.HasFormat) text.Append("style ").Append(name).Append(StyleWords(cell)).Append('\n');
                        if (cell.IsNumber) text.Append(name).Append(" # ").Append(cell.Number.ToString("R", Invariant)).Append('\n');
                        else if (cell.Text.Length > 0) text.Append(name).Append(" = ").Append(Escape(cell.Text)).Append('\n');
                    }
            }
            return text.ToString();
        }

        static string Name(CellRange range) => ColumnName(range.Column1) + range.Row1 + ":" + ColumnName(range.Column2) + range.Row2;

        static string StyleWords(CellData cell)
        {
            var words = new StringBuilder();
            if (cell.Numeric) words.Append(" num=").Append(cell.Digits);
            if (cell.Align != 0) words.Append(" align=").Append(cell.Align);
            if (cell.FontSize != 0) words.Append(" font=").Append(cell.FontSize);
            if (cell.TextStyle != 0) words.Append(" textstyle=").Append(cell.TextStyle);
            if (cell.HideZero) words.Append(" hidezero");
            if (cell.Borders != Edges.None)
            {
                words.Append(" border=");
                if ((cell.Borders & Edges.Left) != 0) words.Append('L');
                if ((cell.Borders & Edges.Top) != 0) words.Append('T');
                if ((cell.Borders & Edges.Right) != 0) words.Append('R');
                if ((cell.Borders & Edges.Bottom) != 0) words.Append('B');
            }
            return words.ToString();
        }

        /// <summary>Writes every sheet as an Excel 2003 XML workbook.</summary>
        public static void ExportSpreadsheet(Workbook book, string path)
        {
            const string Namespace = "urn:schemas-microsoft-com:office:spreadsheet";
            var styles = new List<string>();
            foreach (var sheet in book.Sheets)
                for (int row = 1; row < sheet.RowCount; row++)
                    for (int column = 1; column < sheet.ColumnCount; column++)
                        if (sheet.Get(column, row)?.HasFormat == true) StyleId(sheet.Get(column, row), styles);
            using (var writer = XmlWriter.Create(path, new XmlWriterSettings { Indent = true, Encoding = new UTF8Encoding(false) }))
            {
                writer.WriteStartDocument();
                writer.WriteProcessingInstruction("mso-application", "progid=\"Excel.Sheet\"");
                writer.WriteStartElement("", "Workbook", Namespace);
                writer.WriteAttributeString("xmlns", "ss", null, Namespace);
                writer.WriteStartElement("", "Styles", Namespace);
                for (int index = 0; index < styles.Count; index++) writer.WriteRaw(styles[index].Replace("{id}", "s" + index));
                writer.WriteEndElement();
                var names = new HashSet<string>();
                foreach (var sheet in book.Sheets) WriteWorksheet(writer, sheet, names, styles, Namespace);
                writer.WriteEndElement();
            }
        }

        static void WriteWorksheet(XmlWriter writer, Sheet sheet, HashSet<string> names, List<string> styles, string xmlNamespace)
        {
            var name = Regex.Replace(sheet.Label, @"[\[\]:*?/\\]", "_");
            name = name.Length == 0 ? "Sheet" : name.Substring(0, Math.Min(31, name.Length));
            for (int number = 2; !names.Add(name); number++) name = name.Substring(0, Math.Min(27, name.Length)) + "(" + number + ")";
            writer.WriteStartElement("", "Worksheet", xmlNamespace);
            writer.WriteAttributeString("ss", "Name", xmlNamespace, name);
            writer.WriteStartElement("", "Table", xmlNamespace);
            for (int column = 1; column < sheet.ColumnCount; column++)
            {
                writer.WriteStartElement("", "Column", xmlNamespace);
                writer.WriteAttributeString("ss", "Width", xmlNamespace, (sheet.Columns[column].Size * 0.75).ToString(Invariant));
                if (sheet.Columns[column].Hidden) writer.WriteAttributeString("ss", "Hidden", xmlNamespace, "1");
                writer.WriteEndElement();
            }
            for (int row = 1; row < sheet.RowCount; row++)
            {
                writer.WriteStartElement("", "Row", xmlNamespace);
                writer.WriteAttributeString("ss", "Index", xmlNamespace, row.ToString(Invariant));
                writer.WriteAttributeString("ss", "Height", xmlNamespace, (sheet.Rows[row].Size * 0.75).ToString(Invariant));
                if (sheet.Rows[row].Hidden) writer.WriteAttributeString("ss", "Hidden", xmlNamespace, "1");
                for (int column = 1; column < sheet.ColumnCount; column++)
                {
                    var merge = sheet.MergeAt(column, row);
                    if (merge.HasValue && (merge.Value.Column1 != column || merge.Value.Row1 != row)) continue;
                    var cell = sheet.Get(column, row);
                    if (cell == null && !merge.HasValue) continue;
                    writer.WriteStartElement("", "Cell", xmlNamespace);
                    writer.WriteAttributeString("ss", "Index", xmlNamespace, column.ToString(Invariant));
                    if (merge.HasValue)
                    {
                        if (merge.Value.Column2 > column) writer.WriteAttributeString("ss", "MergeAcross", xmlNamespace, (merge.Value.Column2 - column).ToString(Invariant));
                        if (merge.Value.Row2 > row) writer.WriteAttributeString("ss", "MergeDown", xmlNamespace, (merge.Value.Row2 - row).ToString(Invariant));
                    }
                    if (cell != null && cell.HasFormat) writer.WriteAttributeString("ss", "StyleID", xmlNamespace, StyleId(cell, styles));
                    if (cell != null && !cell.IsEmpty)
                    {
                        writer.WriteStartElement("", "Data", xmlNamespace);
                        writer.WriteAttributeString("ss", "Type", xmlNamespace, cell.IsNumber ? "Number" : "String");
                        writer.WriteString(cell.IsNumber ? cell.Number.ToString("R", Invariant) : cell.Text);
                        writer.WriteEndElement();
                    }
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.WriteEndElement();
        }

        /// <summary>The id of the export style matching the cell's format, adding it when new.</summary>
        static string StyleId(CellData cell, List<string> styles)
        {
            var style = new StringBuilder("<Style ss:ID=\"{id}\">");
            int horizontal = cell.Align & 7, vertical = cell.Align & 56;
            style.Append("<Alignment ss:Vertical=\"").Append(vertical == 8 ? "Top" : vertical == 16 ? "Bottom" : "Center").Append('"');
            if (horizontal != 0) style.Append(" ss:Horizontal=\"").Append(horizontal == 1 ? "Left" : horizontal == 2 ? "Right" : "Center").Append('"');
            if (cell.TextStyle == 2) style.Append(" ss:WrapText=\"1\"");
            style.Append("/>");
            if (cell.Borders != Edges.None)
            {
                style.Append("<Borders>");
                foreach (var edge in new[] { Edges.Left, Edges.Top, Edges.Right, Edges.Bottom })
                    if ((cell.Borders & edge) != 0) style.Append("<Border ss:Position=\"").Append(edge).Append("\" ss:LineStyle=\"Continuous\" ss:Weight=\"1\"/>");
                style.Append("</Borders>");
            }
            if (cell.FontSize != 0) style.Append("<Font ss:Size=\"").Append(cell.FontSize).Append("\"/>");
            if (cell.Numeric)
            {
                var format = cell.Digits > 0 ? "0." + new string('0', Math.Min(15, cell.Digits)) : "0";
                style.Append("<NumberFormat ss:Format=\"").Append(cell.HideZero ? format + ";-" + format + ";;@" : format).Append("\"/>");
            }
            style.Append("</Style>");
            int index = styles.IndexOf(style.ToString());
            if (index < 0) { styles.Add(style.ToString()); index = styles.Count - 1; }
            return "s" + index;
        }
    }
}
