/*
 * Static helpers that fill an AxCell grid from database rows, driven by a template sheet. In the
 * template, the first row whose column-1 cell looks like "[field]" marks the data columns.
 * ReportGetTableProperty finds that row and returns the field markers, per-column digit counts and
 * data-block size. Those outputs then become the RowBegin, RowTextCount, ColCount, strFiled and
 * intNumDigital arguments of the other methods. FillData runs a query, inserts enough rows and
 * writes every record, then fills in the placeholders in the bottom-title rows. FillCellData
 * writes one record, InsertCopy appends a copied page, and ReportFillHeadBotton substitutes
 * placeholders and {field} tokens in header and footer rows.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using WaterCost.Win;
using System.Diagnostics;
using WaterCost.Module;

namespace WaterCost.ReportXtra_0903
{
    /// <summary>
    /// Every method that returns object leaves result unassigned, so callers always get null.
    /// Failures show up only as Debug output, a message box, or a false result from FillData.
    /// </summary>
    public class ReportCommon
    {
        // Methods
        public ReportCommon()
        {
        }

        /// <summary>
        /// Sets the decimal digits of template cells from each column's marker name, using digit
        /// counts read from the itemsetup table.
        /// </summary>
        public static void ReportSetcolumNumdig(ItemModule item, AxCELL50Lib.AxCell cell, int curSheet, string[] strFiled, int RowBegin, int RowTextCount, int ColCount)
        {
            int priceDig,
            amountdig,
            glJpriceDig;
            priceDig = 0;
            glJpriceDig = 2;
            amountdig = 4;
            // The literal defaults above are replaced as soon as a row comes back. If the table is
            // empty, Rows[0] throws, and nothing in this method catches it.
            string strsql =
                "select PriceDig,  GljAMountDig, GljPriceDig from itemsetup ";
            DataTable dtable =
                SqlHelper.ExecuteDataset(item.Connection, CommandType.Text,
                                         strsql).Tables[0];

            priceDig = Convert.ToInt32(dtable.Rows[0][0]);
            amountdig = Convert.ToInt32(dtable.Rows[0][1]);
            glJpriceDig = Convert.ToInt32(dtable.Rows[0][2]);
            int i, j;

            // The row range includes k, so it covers RowBegin through RowBegin+RowTextCount; for
            // example, RowBegin 3 with RowTextCount 4 visits rows 3 to 7.
            int k = RowBegin + RowTextCount;

            for (i = RowBegin; i <= k; i++)
                {
                    for (j = 1; j <= ColCount; j++)
                        {
                            // The match is case-insensitive, and the order of the tests decides
                            // overlaps. A marker like "[TotalPrice]" contains "price", so it gets
                            // the GljPriceDig count rather than PriceDig. "amount" maps to
                            // GljAMountDig, and "total" maps to PriceDig. Any other name leaves
                            // the cell's digits unchanged.
                            if (strFiled[j].ToLower().IndexOf("price") >= 0)

                                cell.SetCellDigital(j, i, curSheet, glJpriceDig);
                            else if (strFiled[j].ToLower().IndexOf("amount")
                                     >= 0)

                                cell.SetCellDigital(j, i, curSheet, amountdig);
                            else if (strFiled[j].ToLower().IndexOf("total")
                                     >= 0) cell.SetCellDigital(j, i, curSheet, priceDig);
                        }

                }
        }

        /// <summary>
        /// Scans the sheet for the template's marker row and reports the layout through the ref
        /// parameters. Unless Clear is false, it then blanks the data block.
        /// </summary>
        public static object ReportGetTableProperty(AxCELL50Lib.AxCell cell, int curSheet, ref int RowPageCount, ref int RowTextCount, ref int ColCount, ref int RowBegin, ref string[] strFiled, ref int[] intNumDigital, bool Clear = true)
        {
            object result = default(object);
            string str;
            int i, j;
            try
                {
                    var CELL = cell;
                    // Grid counts include index 0, which every loop here skips, so subtracting one
                    // gives the last usable index. For example, a grid reporting 41 rows gives
                    // rows 1 to 40.
                    RowPageCount = CELL.GetRows(curSheet) - 1;
                    ColCount = CELL.GetCols(curSheet) - 1;
                    // The arrays are sized ColCount+1 so that column number j indexes them
                    // directly. Entries stay null or 0 unless a marker row is found.
                    strFiled = new string[ColCount + 1];
                    intNumDigital = new int[ColCount + 1];
                    RowBegin = 0;
                    int k = RowPageCount;
                    for (i = 1; i <= k; i++)
                        {
                            // Concatenating with "" turns a null cell text into an empty string
                            // before Trim.
                            str = string.Concat(CELL.GetCellString(1, i, curSheet), "").Trim();
                            // Only the first row whose trimmed column-1 text is longer than two
                            // characters and wrapped in brackets counts. "[Qty]" qualifies; "[]"
                            // does not. Later bracketed rows are ignored once RowBegin is set.
                            if (str.Length > 2 && RowBegin == 0 && Convert.ToString(str[0]) == "[" && Convert.ToString(str[str.Length - 1]) == "]")
                                {
                                    RowBegin = i;
                                    int l = ColCount;
                                    for (j = 1; j <= l; j++)
                                        {
                                            strFiled[j] = string.Concat(CELL.GetCellString(j, i, curSheet), "").Trim();
                                            // A value of -1 marks a column as text for
                                            // FillCellData and FillData. Cells of numeric type 1
                                            // record their digit count, so numbers written there
                                            // go in as numbers.
                                            intNumDigital[j] = -1;
                                            if (CELL.GetCellNumType(j, i, curSheet) == 1)
                                                intNumDigital[j] = CELL.GetCellDigital(j, i, curSheet);
                                        }
                                }
                            // The data block ends at the first row after the marker row whose
                            // column-1 text is not numeric, such as an empty cell or a label. For
                            // example, with RowBegin 5, rows 6 to 8 holding "1", "2" and "3", and
                            // row 9 empty, RowTextCount is 4: the marker row plus three.
                            if (RowBegin > 0 && i > RowBegin && !Information.IsNumeric(str))
                                {
                                    RowTextCount = i - RowBegin;
                                    break;
                                }
                            // Reaching the last row counts that row too; RowBegin 5 and
                            // RowPageCount 12 give 8. With no marker row, RowBegin stays 0, only
                            // this branch can end the loop, and RowTextCount becomes
                            // RowPageCount+1.
                            if (i == RowPageCount)
                                {
                                    RowTextCount = i - RowBegin + 1;
                                    break;
                                }
                        }
                    // Clears the template text rows so that data can be written into empty cells.
                    // The column range stops at ColCount.
                    if (Clear) CELL.ClearArea(1, RowBegin, ColCount, RowBegin + RowTextCount - 1, curSheet, 1);
                    CELL = null;
                }
            catch (Exception exception)
                {
                    // Errors are swallowed. The ref outputs keep whatever values were assigned
                    // before the failure.
                    Exception e = exception;
                    Debug.Write(e.Message);
                    ProjectData.ClearProjectError();
                }
            return result;
        }

        /// <summary>
        /// Fills placeholders in the header rows RowHeadBegin..RowHeadEnd and the bottom rows
        /// RowBottonBegin..RowBottonEnd. Values come from the item's properties and from columns of
        /// dtRow.
        /// </summary>
        public static object ReportFillHeadBotton(ItemModule item, AxCELL50Lib.AxCell cell, int curSheet, DataRow dtRow, int RowHeadBegin, int RowHeadEnd, int RowBottonBegin, int RowBottonEnd)
        {
            object result = default(object);
            int i,
            j;
            string strCell,
            strOld,
            strTmp,
            valueStr;
            decimal dValue;

            try
                {
                    var CELL = cell;
                    int k = RowHeadBegin;
                    int l = RowBottonEnd;
                    for (i = k; i <= l; i++)
                        {
                            // Jumping the counter skips everything between the two blocks. For
                            // example, header rows 1 to 3 and bottom rows 20 to 22 visit rows 1,
                            // 2, 3, 20, 21 and 22.
                            if (i == RowHeadEnd + 1)
                                {
                                    i = RowBottonBegin;
                                }
                            int m = CELL.GetCols(curSheet) - 1;
                            for (j = 1; j <= m; j++)
                                {
                                    strCell = string.Concat(CELL.GetCellString(j, i, curSheet), "");
                                    strOld = strCell;
                                    // Each cell gets at most one substitution, chosen by the first
                                    // token found in this chain. Replace changes every occurrence
                                    // of that token. The tokens map to ConstructUnit, EditerName,
                                    // CheckerName and EditTime. For the date, the long date string
                                    // has any of the seven weekday names removed.
                                    if (strCell.IndexOf("&施工单位&") >= 0)
                                        strCell =
                                            strCell.Replace("&施工单位&",
                                                            item.TheProperty.
                                                                ConstructUnit);
                                    else if (strCell.IndexOf("&编制人&") >= 0)
                                        strCell =
                                            strCell.Replace("&编制人&",
                                                            item.TheProperty.
                                                                EditerName);
                                    else if (strCell.IndexOf("&审核人&") >= 0)
                                        strCell =
                                            strCell.Replace("&审核人&",
                                                            item.TheProperty.
                                                                CheckerName);
                                    else if (strCell.IndexOf("&日期&") >= 0)
                                        strCell =
                                            strCell.Replace("&日期&",
                                                            item.TheProperty.
                                                                EditTime.
                                                                ToLongDateString().
                                                                Replace("星期一",
                                                                        "").
                                                                Replace("星期二",
                                                                        "").
                                                                Replace("星期三",
                                                                        "").
                                                                Replace("星期四",
                                                                        "").
                                                                Replace("星期五",
                                                                        "").
                                                                Replace("星期六",
                                                                        "").
                                                                Replace("星期日",
                                                                        ""));
                                    else if (strCell.IndexOf('{') >= 0 &
                                             strCell.IndexOf('}') >= 0 &
                                             -((strCell.IndexOf('{') >= 0) ?
                                               1 :
                                               0) < strCell.IndexOf('}') + 1)
                                        {
                                            // Takes the text from the first '{' through the first
                                            // '}' inclusive; for example, "Sum: {Total}" yields
                                            // "{Total}", which is looked up as column "Total".
                                            // Only the first brace pair in a cell is handled.
                                            strTmp =
                                                strCell.Substring(
                                                                  strCell.
                                                                      IndexOf
                                                                      ('{'),
                                                                  strCell.
                                                                      IndexOf
                                                                      ('}') -
                                                                  strCell.
                                                                      IndexOf
                                                                      ('{') +
                                                                  1);
                                            // Both branches turn the field value into text. A name
                                            // that is not a column of dtRow's table throws, and
                                            // the outer catch then abandons all remaining cells.
                                            if (Information.IsNumeric(dtRow[strTmp.Substring(1, strTmp.Length - 2)]))
                                                {
                                                        valueStr =
                                                            dtRow[
                                                                  strTmp.
                                                                      Substring
                                                                      (1,
                                                                       strTmp.
                                                                           Length
                                                                       - 2)].ToString
                                                                (
                                                                 );
                                                    }
                                                else
                                                {
                                                    valueStr =
                                                        Conversions.ToString(
                                                        dtRow[
                                                              strTmp.Substring(1,
                                                                               strTmp.
                                                                                   Length -
                                                                               2)]);
                                                    }
                                            // Substitution happens only when the braces enclose at
                                            // least one character.
                                            if (strTmp.Length > 2)
                                                strCell = strCell.Replace(strTmp, valueStr);
                                        }
                                    // A cell is written back only if its text changed. The else
                                    // belongs to the inner if, so untouched cells keep their value
                                    // and format.
                                    if (strOld.CompareTo(strCell) != 0)
                                        if (((CELL.GetCellNumType(j, i,
                                                                  curSheet) ==
                                              1)) &
                                            Information.IsNumeric(strCell))
                                            {
                                                // A numeric-typed cell whose new text is numeric is
                                                // rounded by WinUtility.RoundEx to that cell's digit
                                                // count and stored as a number. Any other changed
                                                // cell is stored as text, with trailing CR and LF
                                                // removed.
                                                int dig = CELL.GetCellDigital(j, i, curSheet);
                                                dValue =
                                                    WinUtility.RoundEx(Convert.ToDecimal(strCell),
                                                                             dig
                                                        );
                                                CELL.SetCellDouble(j, i, curSheet,
                                                                   Convert.
                                                                       ToDouble
                                                                       (dValue));
                                            }
                                        else
                                            CELL.SetCellString(j, i, curSheet,
                                                               strCell.TrimEnd(
                                                                               new[]
                                                                                   {
                                                                                       '\n',
                                                                                       '\r'
                                                                                   }));
                                }
                        }
                    CELL = null;
                }
            catch (Exception exception)
                {
                    var e = exception;
                    Debug.Write(e.Message);
                    ProjectData.ClearProjectError();
                }

            return result;
        }

        /// <summary>
        /// Writes one record into row curRow, one column per template marker. It uses the marker
        /// names and digit flags produced by ReportGetTableProperty.
        /// </summary>
        public static object FillCellData(AxCELL50Lib.AxCell cell, int curSheet, DataRow DtRow, int curRow, int ColCount, string[] strFiled, int[] intNumDigital)
        {
            string strFiledShort;
            object result = default(object);
            decimal dValue;
            string valueStr;
            int j;
            try
                {
                    var CELL = cell;
                    int k = ColCount;

                    for (j = 1; j <= k; j++)
                        {
                            // Markers of two characters or fewer are skipped. The field name is
                            // the marker without its brackets, so "[Qty]" reads column "Qty".
                            if (strFiled[j].Length > 2)
                                {
                                    strFiledShort = strFiled[j].Substring(1, strFiled[j].Length - 2);
                                    // This inner try means a marker naming a column absent from
                                    // the row skips only that column, and the rest of the row is
                                    // still written.
                                    try
                                        {
                                            // A DBNull value leaves the cell as it was.
                                            if (DtRow[strFiledShort] != DBNull.Value)
                                                if (Information.IsNumeric(DtRow[strFiledShort]) & intNumDigital[j] >= 0)
                                                    {
                                                        // A numeric value in a column whose digit flag is -1
                                                        // goes to the text branch instead. A value of zero
                                                        // is never written, so the cell stays as the cleared
                                                        // template left it.
                                                        dValue = Convert.ToDecimal(DtRow[strFiledShort]);
                                                        if (dValue != 0)
                                                            CELL.SetCellDouble(j, curRow, curSheet, Convert.ToDouble(dValue));
                                                    } else
                                                    {
                                                        valueStr = Convert.ToString(DtRow[strFiledShort]);
                                                        CELL.SetCellString(j, curRow, curSheet,
                                                                           valueStr.TrimEnd(new[] { '\n', '\r' }));
                                                    }

                                        }
                                    catch (Exception exception1)
                                        {
                                            Exception e = exception1;
                                            ProjectData.ClearProjectError();
                                        }
                                }
                        }

                    CELL = null;
                }
            catch (Exception exception)
                {
                    var e = exception;
                    // Unlike the other helpers, an outer failure here also pops up a message box.
                    MessageBox.Show(" 1111111111111 " + e.Message);
                    Debug.Write(e.Message);
                    ProjectData.ClearProjectError();
                }
            return result;
        }

        /// <summary>
        /// Runs strSql and writes all of its rows into the template on the sheet at
        /// beginSheetIndex. It then refreshes the bottom-title rows and returns true, or false if
        /// anything inside the try fails.
        /// </summary>
        public static bool FillData(ItemModule item, string strSql, AxCELL50Lib.AxCell cell, int beginSheetIndex, int endSheetIndex)
        {
            int i = 0,
            j,
            sumRow,
            erownum = 0;
            int[] intNumDigital = null;
            bool result;
            decimal dValue;
            string valuestr = "";
            string fieldName;

            // The query runs outside the try, so its exceptions reach the caller instead of
            // producing false.
            DataTable dtable =
                SqlHelper.ExecuteDataset(item.Connection, CommandType.Text,
                                         strSql).Tables[0];
            try
                {
                    var CELL = cell;
                    // Fills i and erownum with the bottom-title row bounds; i is not used as a
                    // loop counter afterwards. The block's size, erownum - i + 1, is needed later
                    // because the inserted rows move the block.
                    CELL.PrintGetBottomTitle(ref i, ref erownum);

                    var curSheet = (short)beginSheetIndex;
                    int headRowCount = 0,
                    bottomRowCount = 0,
                    fieldColCount = 0,
                    dataSrcRowBegin = 0;
                    string[] aStr = null;
                    // The local names differ from the parameters: headRowCount receives
                    // RowPageCount, bottomRowCount receives the data-block row count,
                    // fieldColCount the column count, and dataSrcRowBegin the marker row. With
                    // Clear left true, the template block is blanked first.
                    ReportGetTableProperty(cell, curSheet, ref headRowCount,
                                           ref bottomRowCount, ref fieldColCount,
                                           ref dataSrcRowBegin, ref aStr,
                                           ref intNumDigital);
                    // The first record goes into the marker row itself, which the call above has
                    // just cleared.
                    int curRow = dataSrcRowBegin;
                    DataRow drow;

                    // Extra rows are inserted after the marker row only when records outnumber
                    // template rows. For example, 3 template rows and 10 records insert 7 rows;
                    // fewer records leave the spare template rows empty.
                    if (dtable.Rows.Count > (bottomRowCount))
                        {
                            CELL.InsertRow(dataSrcRowBegin + 1,
                                           dtable.Rows.Count - bottomRowCount,
                                           curSheet);
                        }

                    foreach (DataRow tempLoopVar_drow in dtable.Rows)
                        {
                            drow = tempLoopVar_drow;
                            // When column 1's marker is exactly "[1]", column 1 gets the 1-based
                            // record number curRow - dataSrcRowBegin + 1 instead of a field.
                            // string.Concat turns a null marker into "".
                            for (j = 1; j <= CELL.GetCols(curSheet) - 1; j++)
                                if (string.Concat(aStr[1]) == "[1]" &
                                    j == 1)
                                    {
                                        CELL.SetCellString(1, curRow, curSheet,
                                                           Convert.ToString(
                                                                            curRow -
                                                                            dataSrcRowBegin +
                                                                            1));
                                    }
                                else
                                    {
                                        // Columns with a blank marker are left alone.
                                        if (Strings.Trim(aStr[j]) != "")
                                            {
                                                fieldName =
                                                    aStr[j].
                                                        Substring(
                                                                  1,
                                                                  aStr
                                                                      [
                                                                      j].
                                                                      Length
                                                                  -
                                                                  2);
                                                // Unlike FillCellData, there is no per-column catch
                                                // here. A marker naming a column the query lacks
                                                // ends the whole fill with false. DBNull leaves the
                                                // cell untouched.
                                                if (drow[fieldName] !=
                                                    (DBNull.Value))
                                                    if ((Information.IsNumeric
                                                          (drow[fieldName])) &
                                                         intNumDigital[j] >= 0)
                                                        {
                                                            dValue =
                                                                Convert.ToDecimal(
                                                                                  drow
                                                                                      [
                                                                                      fieldName]);
                                                            // Zero values are skipped, leaving the cell blank.
                                                            if (dValue != 0)
                                                                CELL.SetCellDouble(j, curRow,
                                                                                   curSheet,
                                                                                   Convert.
                                                                                       ToDouble
                                                                                       (dValue));
                                                            }
                                                        else
                                                        {
                                                            valuestr =
                                                                Convert.ToString(drow[fieldName]);

                                                            CELL.SetCellString(j, curRow, curSheet,
                                                                               valuestr);
                                                        }
                                            }
                                    }

                            curRow++;
                        }


                    // The bottom block is taken to be the last erownum - i + 1 rows of the grown
                    // sheet. For example, i 20, erownum 22 and 31 rows give rows 28 to 30.
                    int fillRowbeginSum = CELL.GetRows(curSheet) - (erownum - i + 1);
                    //replace table bottom text
                    for (sumRow = fillRowbeginSum;
                         sumRow <= (CELL.GetRows(curSheet) - 1); sumRow++)
                        {
                            int tmp;
                            for (tmp = 1;
                                 tmp <= (CELL.GetCols(curSheet) - 1); tmp++)
                                {
                                    string strCell;
                                    strCell =
                                        Convert.ToString(
                                                         CELL.GetCellString(
                                                                            tmp,
                                                                            sumRow,
                                                                            curSheet)) +
                                        "";
                                    string strOld;
                                    strOld = strCell;
                                    // The same four tokens as in ReportFillHeadBotton are handled,
                                    // but not {field} tokens. Changed cells are always written as
                                    // text.
                                    if (strCell.IndexOf("&施工单位&") >= 0)
                                        strCell =
                                            strCell.Replace("&施工单位&",
                                                            item.TheProperty.
                                                                ConstructUnit);
                                    else if (strCell.IndexOf("&编制人&") >= 0)
                                        strCell =
                                            strCell.Replace("&编制人&",
                                                            item.TheProperty.
                                                                EditerName);
                                    else if (strCell.IndexOf("&审核人&") >= 0)
                                        strCell =
                                            strCell.Replace("&审核人&",
                                                            item.TheProperty.
                                                                CheckerName);
                                    else if (strCell.IndexOf("&日期&") >= 0)
                                        strCell =
                                            strCell.Replace("&日期&",
                                                            item.TheProperty.
                                                                EditTime.
                                                                ToLongDateString().
                                                                Replace("星期一",
                                                                        "").
                                                                Replace("星期二",
                                                                        "").
                                                                Replace("星期三",
                                                                        "").
                                                                Replace("星期四",
                                                                        "").
                                                                Replace("星期五",
                                                                        "").
                                                                Replace("星期六",
                                                                        "").
                                                                Replace("星期日",
                                                                        ""));
                                    if (strOld.CompareTo(strCell) != 0)
                                        CELL.SetCellString(tmp, sumRow, curSheet,
                                                           strCell);

                                }
                        }

                    // Re-registers the moved range as the bottom title so it matches the block's
                    // new position.
                    CELL.PrintSetBottomTitle(CELL.GetRows(curSheet) - (erownum - i + 1),
                                             CELL.GetRows(curSheet) - 1);
                    CELL = null;
                    result = true;
                }
            catch (Exception exception)
                {
                    Exception e = exception;
                    result = false;
                    ProjectData.ClearProjectError();
                }
            return result;
        }

        /// <summary>
        /// When curRow passes the data area of the current page, or is -1, appends a copy of a
        /// page, advances iPageCount and moves curRow to the new page's first data row.
        /// </summary>
        public static object InsertCopy (AxCELL50Lib.AxCell cell, int curSheet, ref int iPageCount, ref int curRow, int RowPageCount, int RowTextCount, int RowBegin, int ColCount, bool newPrice)
        {
            object result = default(object);
            try
                {
                    var CELL = cell;
                    // The last data row of page p is p*RowPageCount + RowBegin + RowTextCount - 1.
                    // For example, with RowPageCount 30, RowBegin 3 and RowTextCount 20, page 0
                    // ends at row 22, so a curRow of 23 triggers a new page.
                    if ((curRow > (iPageCount*RowPageCount + RowBegin + RowTextCount - 1)) |(curRow == -1 ))
                        {
                            // With newPrice, rows 1..RowPageCount (the first page) are copied.
                            // Otherwise the current page is copied; for example, iPageCount 1 with
                            // 30 rows per page copies rows 31 to 60.
                            if (newPrice)
                                CELL.CopyRange(1, 1, ColCount, RowPageCount);
                            else
                                CELL.CopyRange(1, iPageCount*RowPageCount + 1, ColCount,
                                       (iPageCount + 1)*RowPageCount);
                                   CELL.ReDraw();
                            try
                                {
                                    // RowPageCount rows are added at the end of curSheet, at the
                                    // position given by sheet 0's row count. A failure here is
                                    // ignored, and the steps below still run.
                                    CELL.InsertRow(cell.GetRows(0), RowPageCount, curSheet);
                                }
                            catch (Exception exception)
                                {
                                    Exception ex = exception;
                                    ProjectData.ClearProjectError();
                                }
                            // The first new row gets a page break, and the copied page is pasted
                            // there.
                            CELL.SetRowPageBreak((CELL.GetRows(curSheet) - RowPageCount), 1);
                            CELL.Paste(1, (CELL.GetRows(curSheet) - RowPageCount), 0, 1, 0);
                            iPageCount = iPageCount + 1;
                            // This moves curRow to the new page's first data row; for example,
                            // RowPageCount 30, RowBegin 3 and a new iPageCount of 1 give row 33.
                            curRow = iPageCount*RowPageCount + RowBegin;
                            // Only the new page's data rows are blanked, so its headers and
                            // footers from the pasted copy remain.
                            CELL.ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1);
                        }

                    CELL = null;
                }
            catch (Exception exception)
                {
                    var e = exception;
                    Debug.Write(e.Message);
                    ProjectData.ClearProjectError();
                }
            return result;
        }
    }
}
