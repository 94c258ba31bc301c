' Builds three basic-unit-price reports on Cell spreadsheet templates: a material unit price
' table, a labor price calculation with one sheet per labor entry, and a plain labor price list.
' Each class inherits ReportBase, names its template file, and fills cells in WriteWorkSheet from
' SQL queries on the item's connection. The material report depends on two stored options. One is
' a bit-flag filter read by LoadOption; the other is a field-list setup read by GeteOptionAddPar.
' SetReportFormat collects both through dialogs, and WriteWorkSheet calls it when the filter
' option is missing. Template cells written as [Field] are matched to query column names when rows
' are filled.
Imports WaterCost.[Module]
Imports WaterCost.Report
Imports AxCELL50Lib
Imports C1.Win.C1FlexGrid
Imports WaterCost.Win.ModulePublic

''' <summary>
''' Material unit price report: its columns are adjusted to a user-chosen field list, and then one
''' row is written per priced material.
''' </summary>
Public Class ReportPriceMaterialNew
    Inherits ReportBase
    Public Sub New(ByVal item As [Module].ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D02、材料单价计算表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "材料单价计算表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Settles the options first, then rebuilds the template's header and placeholder cells, then
    ''' grows the sheet for the row count, and finally writes the values. Any exception after the
    ''' queries shows an error box and returns False.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim bRepeat As Boolean = False

        Dim strMaterialItem As String
        Dim RepeatBeginRow As Integer
        Dim RepeatEndRow As Integer

        Dim CurrentSheetIndex As Integer
        Dim CurrentRow As Integer
        Dim TableRowCount As Integer

        Dim TableMidBegingRow As Integer
        Dim TableColCount As Integer
        Dim arr() As String
        Dim arrFormat() As Integer
        Dim tmpStrProp() As String

        Dim colbgIsNext As Integer
        Dim rowbgIsNext As Integer

        ' With no saved filter option, the format dialogs run first so the bit tests below always
        ' have a number to parse.
        Dim strLoadOption As String = LoadOption()
        If LoadOption() Is Nothing Then
            SetReportFormat()
            strLoadOption = LoadOption()
        End If

        '检查项目是否有计算式，有，则弹出计算式手工序列编辑
        Dim tSql As String =
     "select * from dbo.PriceMaterialCalFormula "

        Dim dtView As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, tSql).Tables(0)
        Dim strSetup As String
        strSetup = GeteOptionAddPar()

        ' The formula dialog opens here only when formula rows exist and the saved setup is a bare
        ' "#0" or "#1", meaning no fields have been chosen yet. Its result is saved immediately.
        If dtView.Rows.Count > 0 AndAlso (strSetup = "#0" Or strSetup = "#1") Then

            Dim frm As New frmReportMaterialfomula
            With frm
                .strSetup = strSetup
                .sql = _item.Connection
                .loadData()
                .ShowDialog()
                strSetup = .strSetup
                SaveOptionAddPar(strSetup)
            End With

        End If

        ' The setup has the form "Field1,Field2#flag", for example "Spec,Origin#1", which gives
        ' two extra fields and a flag of 1.
        Dim FstrSetup() As String = strSetup.Split(New Char() {"#"c})

        Dim FstrRepeatColid() As String = FstrSetup(0).Split(New Char() {","c})
        ' A setup without "#" is empty or an older "0" or "1" that holds only the flag, so it lists
        ' no fields.
        If FstrSetup(0) = "" OrElse FstrSetup.Length = 1 Then FstrRepeatColid = New String() {}

        ' A flag other than "0" makes bRepeat True, which moves the Price header and placeholder
        ' to the right of the inserted fields. Without a "#" the flag defaults to "0".
        bRepeat = False
        Dim strIsByRepeatColid As String = "0"
        If FstrSetup.Length = 2 Then strIsByRepeatColid = FstrSetup(1)
        If strIsByRepeatColid = "0" Then
            bRepeat = False
        Else
            bRepeat = True
        End If

        '是主材的才列示
        Dim strAndPar2 As String
        ' The filter option is a bit set and the first matching branch wins: 2 lists main
        ' materials, 4 lists master-supplied ones, and 16 lists materials used in assort, machine,
        ' semi-ration or ration details (ration lines with Symbol 4 excluded). Every branch keeps
        ' only Price>0 and drops the units 元 and %.
        If (CInt(strLoadOption) And 2) = 2 Then
            strAndPar2 = "  FROM PriceMaterial where Price>0 and ismainmaterial=1 AND unit not in('元','%') order by MaterialCode "
            '设备--这个报表没有设备
        ElseIf (CInt(strLoadOption) And 4) = 4 Then
            strAndPar2 = "  FROM PriceMaterial where Price>0 and mastergive=1 AND unit not in('元','%') order by MaterialCode "
            '只选定额需要用到的材料，在分类中的不要列出
        ElseIf (CInt(strLoadOption) And 16) = 16 Then
            strAndPar2 = "  FROM PriceMaterial where Price>0 and    MaterialCode IN ( SELECT DetailCode FROM dbo.PriceAssortDetail union SELECT DetailCode FROM dbo.PriceMachineDetail union SELECT GljCode FROM dbo.ProjSemiRationDetail union SELECT GljCode FROM dbo.ProjRationDetail WHERE Symbol<>4 ) AND unit not in('元','%') order by MaterialCode "

            '全部材料=不包括设备
        Else
            strAndPar2 = "  FROM PriceMaterial where Price>0 AND unit not in('元','%') order by MaterialCode "
        End If

        Dim strAndPar1 As String = ""
        Dim isShowLimitPrice As Boolean = False '是否显示限价
        ' Bit 8 is independent of the filters above; it adds limitprice under the alias 限价, which
        ' the [限价] placeholder written below matches.
        If (CInt(strLoadOption) And 8) = 8 Then
            strAndPar1 = " ,limitprice as 限价  "
            isShowLimitPrice = True
        End If

        Dim strSql As String = ""
        strSql = "   SELECT *  " + strAndPar1 + strAndPar2

        Dim AlldtView As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
        ' The amount column is removed from the result before the rows are written.
        AlldtView.Columns.Remove("amount")

        Dim AllTheProperty As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0)
        ' Only the first ItemSetup row is used, as the project properties for the head and footer
        ' fill.
        Dim rowProperty As DataRow = AllTheProperty.Rows(0)

        Try

            With cell
                .PrintGetBottomTitle(colbgIsNext, rowbgIsNext)

                CurrentSheetIndex = beginSheetIndex
                ' rowIndex is passed as the column argument of the Cell calls, so the extra fields
                ' start at column 6, or column 5 when bRepeat is set.
                Dim rowIndex As Integer = 6
                ReportCommon.ReportGetTableProperty(cell, CurrentSheetIndex, RepeatBeginRow, RepeatEndRow, TableColCount, TableMidBegingRow, tmpStrProp, arrFormat, False)

                Dim col As Integer = rowIndex + 1
                ' Runs for one or more entries. An empty list is cleared above and
                ' is skipped here.
                If FstrRepeatColid.Length > 0 Then
                    ' In repeat mode the header text of column 5 and the Price placeholder are
                    ' moved to column Length+5, and the fields then overwrite columns from 5. With
                    ' two fields they land in 5 and 6, Price moves to 7, and col becomes 8.
                    If bRepeat Then
                        Dim strTmp As String = ""
                        rowIndex = 5
                        strTmp = .GetCellString(rowIndex, TableMidBegingRow - 1, CurrentSheetIndex)
                        .SetCellString(FstrRepeatColid.Length + rowIndex, TableMidBegingRow - 1, CurrentSheetIndex, strTmp)
                        .SetCellString(FstrRepeatColid.Length + rowIndex, TableMidBegingRow, CurrentSheetIndex, "[" + "Price" + "]")
                        .SetColWidth(1, .GetColBestWidth(FstrRepeatColid.Length + rowIndex), FstrRepeatColid.Length + rowIndex, CurrentSheetIndex)
                    End If
                    ' Each field gets its name as a header one row above TableMidBegingRow and its
                    ' bracketed placeholder in that row, so the second table-property read below
                    ' finds it.
                    For i As Integer = 0 To FstrRepeatColid.Length - 1

                        .SetCellString(i + rowIndex, TableMidBegingRow - 1, CurrentSheetIndex, FstrRepeatColid(i))
                        .SetCellString(i + rowIndex, TableMidBegingRow, CurrentSheetIndex, "[" + FstrRepeatColid(i) + "]")
                        .SetColWidth(1, .GetColBestWidth(i + rowIndex), i + rowIndex, CurrentSheetIndex)
                    Next
                    col = FstrRepeatColid.Length + rowIndex + 1
                End If
                ' Both branches place 限价 right after the last field. With no fields and no bRepeat
                ' that is column 7, and col becomes 8.
                If isShowLimitPrice Then

                    If bRepeat Then
                        .SetCellString(FstrRepeatColid.Length + rowIndex + 1, TableMidBegingRow - 1, CurrentSheetIndex, "限价")
                        .SetCellString(FstrRepeatColid.Length + rowIndex + 1, TableMidBegingRow, CurrentSheetIndex, "[" + "限价" + "]")
                        .SetColWidth(1, .GetColBestWidth(FstrRepeatColid.Length + rowIndex + 1), FstrRepeatColid.Length + rowIndex + 1, CurrentSheetIndex)
                    Else
                        .SetCellString(FstrRepeatColid.Length + rowIndex + 1, TableMidBegingRow - 1, CurrentSheetIndex, "限价")
                        .SetCellString(FstrRepeatColid.Length + rowIndex + 1, TableMidBegingRow, CurrentSheetIndex, "[" + "限价" + "]")
                        .SetColWidth(1, .GetColBestWidth(FstrRepeatColid.Length + rowIndex + 1), FstrRepeatColid.Length + rowIndex + 1, CurrentSheetIndex)
                    End If
                    col = FstrRepeatColid.Length + rowIndex + 2
                End If

                Try
                    ' Removes the template columns from col up to, but not including, the last
                    ' one. Failures are ignored, so a template with too few columns keeps its
                    ' layout.
                    .DeleteCol(col, (.GetCols(0) - col - 1), 0)
                Catch ex As Exception

                End Try

                ' strTmpIndex keeps the first data row from the first read and then advances one
                ' row per record. TableMidBegingRow is reset and re-read with the rebuilt
                ' placeholders, and it also bases the serial number.
                Dim strTmpIndex As Integer = TableMidBegingRow
                Dim Code As Integer = 1
                TableMidBegingRow = 0
                ReportCommon.ReportGetTableProperty(cell, CurrentSheetIndex, RepeatBeginRow, RepeatEndRow, TableColCount, TableMidBegingRow, tmpStrProp, arrFormat, True)

                ReportCommon.ReportFillHeadBotton(_item, cell, CurrentSheetIndex, Nothing, 1, TableMidBegingRow, TableMidBegingRow + RepeatEndRow, RepeatBeginRow, rowProperty) '相对位置一样，起点列号都为1

                Dim TotalRow As Integer
                '把"{1}"粘贴到正确的位置上,
                If AlldtView.Rows.Count > RepeatEndRow Then

                    ' When the records outnumber the template's data rows, the block below them is
                    ' copied. The sheet is then resized to RepeatBeginRow + records - RepeatEndRow
                    ' + 1 rows; for example 30, 50 and 20 give 61 rows.
                    .CopyRange(1, TableMidBegingRow + RepeatEndRow, TableColCount, RepeatBeginRow)
                    '按总行数拉伸一页
                    .SetRows(RepeatBeginRow + AlldtView.Rows.Count - RepeatEndRow + 1, CurrentSheetIndex)

                    ' The new rows get grid lines, and each column's font size and alignment are
                    ' copied from its first data row, with any merges in that column undone.
                    .DrawGridLine(1, TableMidBegingRow + RepeatEndRow, TableColCount, .GetRows(CurrentSheetIndex) - (RepeatBeginRow - TableMidBegingRow - RepeatEndRow), 0, 2, 15)

                    For c As Integer = 1 To TableColCount
                        Dim colAlign As Integer

                        Dim nTextSize As Integer
                        nTextSize = CInt(.GetCellFontSize(c, TableMidBegingRow, CurrentSheetIndex))

                        colAlign = .GetCellAlign(c, TableMidBegingRow, CurrentSheetIndex)
                        For r As Integer = TableMidBegingRow + RepeatEndRow To .GetRows(CurrentSheetIndex) - (RepeatBeginRow - TableMidBegingRow - RepeatEndRow)
                            .UnmergeCells(c, r, c, r)
                            .SetCellFontSize(c, r, CurrentSheetIndex, nTextSize)
                            .SetCellAlign(c, r, CurrentSheetIndex, colAlign)
                        Next
                    Next


                    ' The copied block is pasted back just below the grown data area.
                    .Paste(1, .GetRows(CurrentSheetIndex) - (RepeatBeginRow - TableMidBegingRow - RepeatEndRow) - 1, 0, 1, 0)
                End If

                Dim row As DataRow
                For Each row In AlldtView.Rows
                    For c As Integer = 1 To .GetCols(CurrentSheetIndex) - 1
                        ' A "[1]" placeholder in column 1 means a serial number counted from 1,
                        ' not a field.
                        If tmpStrProp(1) & "" = "[1]" And c = 1 Then
                            .SetCellString(1, strTmpIndex, CurrentSheetIndex, strTmpIndex - TableMidBegingRow + 1)
                        ElseIf tmpStrProp(c) <> "" Then

                            ' The brackets are stripped, so "[Price]" reads the Price column. A
                            ' DBNull value leaves the cell empty.
                            Dim Field As String = tmpStrProp(c).Substring(1, tmpStrProp(c).Length - 2)
                            If row(Field) IsNot DBNull.Value Then

                                ' For numeric values with a decimal count in arrFormat, zero
                                ' values are skipped and others are rounded through Format. For
                                ' example, 12.3456 with 2 decimals gives "#.00" and then 12.35.
                                ' All other values are written as text.
                                If IsNumeric(row(Field)) And arrFormat(c) > 0 Then
                                    If row(Field) <> 0 Then
                                        Dim TmpDouble As Decimal = row(Field)
                                        Dim strZero As String = New String("0"c, arrFormat(c))
                                        TmpDouble = Format(TmpDouble, "#." & strZero)
                                        .SetCellDouble(c, strTmpIndex, CurrentSheetIndex, TmpDouble)
                                    End If
                                Else
                                    Dim tmpStr As String = row(Field)
                                    .SetCellString(c, strTmpIndex, CurrentSheetIndex, tmpStr)
                                End If

                            End If
                        End If
                    Next
                    strTmpIndex = strTmpIndex + 1
                    CurrentRow = CurrentRow + 1
                Next

                ' On sheet 0, column 1 is cleared at row page × RepeatBeginRow + 1 for each
                ' printed page.
                For i As Integer = 1 To .PrintGetPages(0)
                    .SetCellString(1, (i * RepeatBeginRow) + 1, 0, "")
                Next

            End With

            WriteWorkSheet = True

        Catch ex As Exception
            MessageBox.Show("材料单价表生成过程中出现了错误，请重新生成！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteWorkSheet = False
        Finally

        End Try


    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Two dialogs run in turn: the first sets the filter bit set, with an unparsable saved value
    ''' falling back to 0, and the second sets the field-list setup, which is saved at once. The
    ''' filter is saved last, and the method always returns True.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim strSetup As String = ""
        Try
            strSetup = LoadOption()
            If LoadOption() Is Nothing Then strSetup = "0"
        Catch ex As Exception

        End Try


        Dim frm As New frmReportMaterial
        Try
            frm.Lx() = CInt(strSetup)
        Catch ex As Exception
            frm.Lx() = 0
        End Try
        frm.ShowDialog()
        strSetup = frm.Lx.ToString

        Dim strSetupList = GeteOptionAddPar()


        Dim frmList As New frmReportMaterialfomula
        With frmList
            .strSetup = strSetupList
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            strSetupList = .strSetup
            SaveOptionAddPar(strSetupList)
        End With

        SaveOption(strSetup)
        Return True
    End Function
End Class


''' <summary>
''' Labor budget price calculation: the template sheet is copied once per labor entry and filled
''' with that entry's calculation lines.
''' </summary>
Public Class ReportManualCompute
    Inherits ReportBase
    Public Sub New(ByVal item As [Module].ItemModule)
        MyBase.New(item)
        _conn = item.Connection
        ' The flag is set only for 2014-version projects whose RationSort is 5, and those projects
        ' are refused in WriteWorkSheet.
        is2014 = item.TheProperty.Is2014 And item.TheProperty.RationSort = 5 '判断项目的版本是否是2014版
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D01、人工预算单价计算表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "人工预算单价计算表.cll"
        End Get
    End Property
    Private _conn As SqlClient.SqlConnection = Nothing
    Private is2014 As Boolean = False '是否是2014版的报表
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        If is2014 Then '测试项目不支持2014年版
            MessageBox.Show("项目不支持当前报表！", "报表", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        Try


            ' Labor entries with an area get the area name, and entries with areakind 0 get an
            ' empty one. UNION also drops exact duplicate rows.
            Dim strsql1 As String =
            "select A.Manualcode as gljcode,A.name,A.price,B.AreaName as areakind from dbo.PriceManual A, PriceManualArea B where (A.areakind=B.id ) " &
            " union" &
    " select Manualcode as gljcode, name, price,'' as  areakind from dbo.PriceManual where areakind=0"
            Dim dtViewMan As DataTable = SqlHelper.ExecuteDataset(_conn, CommandType.Text, strsql1).Tables(0)

            Dim frm As New frmReportPB
            frm.Show()
            frm.Close()
            Try

                With cell
                    Dim beginIndex As Integer
                    Dim RepeatEndRow As Integer
                    ' Adds one sheet per entry beyond the first, then copies sheet 0 into each of
                    ' them, so every sheet starts from the same template.
                    .InsertSheet(beginSheetIndex + 1, dtViewMan.Rows.Count - 1)
                    Dim CurrentSheetIndex As Integer
                    Dim TableColCount As Integer
                    Dim dRow As Integer
                    Dim bottomTitleBegin As Integer
                    Dim bottomTitleEnd As Integer
                    .PrintGetBottomTitle(bottomTitleBegin, bottomTitleEnd)
                    For dRow = 1 To dtViewMan.Rows.Count - 1
                        .CopySheet(dRow, 0)
                    Next

                    ' These positions are declared outside the sheet loop, so a sheet without the
                    ' tags reuses the positions found on an earlier sheet.
                    Dim FieldRow As Integer = -1 '找出标题Field坐标
                    Dim FieldCol As Integer = -1
                    Dim AreaRow As Integer = -1 '找出标题AreaName坐标
                    Dim AreaCol As Integer = -1

                    For CurrentSheetIndex = 0 To dtViewMan.Rows.Count - 1

                        .SetSheetLabel(CurrentSheetIndex, dtViewMan.Rows(CurrentSheetIndex)("name"))

                        '寻找重复行
                        Dim repeatRowCount As Integer
                        Dim repeatColCount As Integer
                        Dim arrProp() As String
                        Dim arr() As Integer
                        ReportCommon.ReportGetTableProperty(cell, CurrentSheetIndex, repeatRowCount, RepeatEndRow, TableColCount, beginIndex, arrProp, arr, True)

                        ' The header area, rows 0 to beginIndex, is scanned for the {name} and
                        ' {areakind} tags, and the tags are matched without regard to case.
                        For i As Integer = 0 To beginIndex
                            For j As Integer = 0 To TableColCount - 1
                                Dim celltext As String = .GetCellString(j, i, CurrentSheetIndex)
                                If celltext.ToLower.IndexOf("{name}") >= 0 Then
                                    FieldRow = i
                                    FieldCol = j
                                ElseIf celltext.ToLower.IndexOf("{areakind}") >= 0 Then
                                    AreaRow = i
                                    AreaCol = j
                                End If
                            Next
                        Next
                        If FieldRow >= 0 Then
                            Dim celltext As String = .GetCellString(FieldCol, FieldRow, CurrentSheetIndex)
                            ' {name} is replaced inside the cell text, while the area cell is
                            ' overwritten entirely with the area name.
                            celltext = celltext.Replace("{name}", dtViewMan.Rows(CurrentSheetIndex)("name"))
                            .SetCellString(FieldCol, FieldRow, CurrentSheetIndex, celltext)
                        End If
                        If AreaCol >= 0 Then
                            .SetCellString(AreaCol, AreaRow, CurrentSheetIndex, dtViewMan.Rows(CurrentSheetIndex)("areakind"))
                        End If
                        '清除重复行
                        .ClearArea(1, beginIndex, TableColCount, beginIndex + RepeatEndRow, CurrentSheetIndex, 1)
                        '大体计算式，再一个工料机

                        Dim gljcode As String = dtViewMan.Rows(CurrentSheetIndex - beginSheetIndex)("gljcode")
                        Dim strSql As String = ""
                        ' The entry code is quoted with doubled apostrophes. The lines come back
                        ' in treecode order.
                        strSql = "select price, calbase as formula,name,usercode from dbo.pricemanualcal where gljcode='" & gljcode.Replace("'", "''") & "' order by treecode"
                        Dim dtView1 As DataTable = SqlHelper.ExecuteDataset(_conn, CommandType.Text, strSql).Tables(0)

                        ' DivRem decides how many rows to insert. With 10 template rows, 25 lines
                        ' give quotient 2 and remainder 5, so 20 rows are inserted; 20 lines give
                        ' remainder 0, so 10 are inserted.
                        If dtView1.Rows.Count > RepeatEndRow Then
                            .SetCurSheet(CurrentSheetIndex)
                            Dim YU As Integer = 0
                            Dim quotient As Integer = 0
                            Dim ac As Integer = 0
                            quotient = System.Math.DivRem(dtView1.Rows.Count, RepeatEndRow, YU)
                            If YU = 0 Then
                                ac = dtView1.Rows.Count - RepeatEndRow
                            Else
                                ac = RepeatEndRow * quotient
                            End If
                            .InsertRow(beginIndex + 1, ac, CurrentSheetIndex)
                            ' On rows beyond the template's own, columns 2-3 are merged for the
                            ' name and columns 4-5 for the formula.
                            For i As Integer = beginIndex + 1 To beginIndex + dtView1.Rows.Count - RepeatEndRow
                                .MergeCells(2, i, 3, i)
                                .MergeCells(4, i, 5, i)
                            Next

                        End If


                        ' Each line fills columns 1, 2, 4 and 6 with usercode, name, formula and
                        ' price, starting at beginIndex.
                        For i As Integer = 0 To dtView1.Rows.Count - 1
                            Dim Price As Double
                            Price = dtView1.Rows(i)("price")
                            .SetCellDouble(6, i + beginIndex, CurrentSheetIndex, Price)
                            .SetCellString(4, i + beginIndex, CurrentSheetIndex, dtView1.Rows(i)("Formula") & "")
                            .SetCellString(2, i + beginIndex, CurrentSheetIndex, dtView1.Rows(i)("name") & "")
                            .SetCellString(1, i + beginIndex, CurrentSheetIndex, dtView1.Rows(i)("usercode") & "")

                        Next
                    Next
                    WriteWorkSheet = True
                End With
            Catch ex As Exception
                WriteWorkSheet = False
            End Try
        Catch ex As Exception
            WriteWorkSheet = False
        Finally

        End Try


    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

End Class


''' <summary>
''' Labor unit price list: every PriceManual row is written by manualcode onto the template through
''' ReportCommon.FillData.
''' </summary>
Public Class ReportManual
    Inherits ReportBase
    Public Sub New(ByVal item As [Module].ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D01-1、人工单价表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "人工单价表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim strsql1 As String =
           "SELECT *  " &
  " FROM dbo.PriceManual " &
  " order by manualcode"
        ReportCommon.FillData(_item, strsql1, cell, 0, 0)
        Return True
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The body is empty, so the method returns the Boolean default, False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

    End Function
End Class
