' Builds the fee and tax rate summary report when the project type flag is 2. It writes one row
' per fee sort, grouped under 建筑工程 and 安装工程 headings, with one column per rate name from the saved
' setup. Rates come from ItemFetchFee rows with unit %, matched to a row by fee sort id and to a
' column by exact name. SetReportFormat edits the column list, and WriteWorkSheet reads it back,
' shapes the template header, and then relies on ReportCommon for sheet copying, row advancing and
' the head and foot areas.
Imports WaterCost.Module, WaterCost.Report, System.Data.SqlClient
Public Class ReportProjTexFee
    Inherits ReportBase

    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ReportName = "5.2.1-09、工程单价费(税)率汇总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            ReportSortName = "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            TempletFileName = "清单计价_工程单价费(税)率汇总表.cll"
        End Get
    End Property
    ''' <summary>
    ''' Any other project type value matches nothing, and the default False is returned. Here every
    ''' entry of the column list, including index 0, becomes a column.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Select Case WaterCost.Module.ItemProperty.m_ItemType_ADll
            Case 2
                Dim bOk As Boolean = True
                Dim setStr As Object = LoadOption()
                If setStr Is Nothing Then
                    ' 将设置添加到配置中
                    SetReportFormat()
                End If
                ' If no list is stored, the dialog is shown once; if there is still no list, the
                ' method returns 0, which converts to False.
                setStr = LoadOption()
                If setStr Is Nothing Then
                    Return 0
                End If
                Dim strshxz As String = CStr(setStr)
                Dim shxz() As String = strshxz.Split(",")
                Dim TotalCol As Integer = shxz.Length + 4 - 1

                Dim fp As New frmReportPB '声明一个实例
                fp.Show()
                Dim proj, jBusiness As DataTable


                ' The constant rows with feesortid -100 and -200 are the group headings 一 建筑工程 and
                ' 二 安装工程. Ordering by fetchfeesorttype and then feesortid puts each heading ahead
                ' of the sorts in its group whose ids are greater than the heading's negative id.
                Dim sql As String = "  select -100 as feesortid,'一'as usercode,'建筑工程'as feesort,1 as fetchfeesorttype " & _
                      "union  select feesortid, '' as usercode, feesort,fetchfeesorttype from dbo.ItemFetchFeeSort where fetchfeesorttype=1 " & _
                      "union  select -200 as feesortid,'二'as usercode,'安装工程'as feesort,2 as fetchfeesorttype " & _
                      "union  select feesortid, '' as usercode, feesort,fetchfeesorttype from dbo.ItemFetchFeeSort where fetchfeesorttype=2 " & _
                      "order by fetchfeesorttype,feesortid"
                '取费后名称
                Dim sql1 As String = _
                     "  select feesortid, name,fee from dbo.ItemFetchFee where unit='%' ORDER BY feesortid"
                Try
                ' sql1 lists every percentage-unit fee with its sort id, name and rate; the list
                ' is filtered per row below.
                proj = _
                      SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
                jBusiness = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql1).Tables(0)
                    With cell

                        Dim bottomHead As Integer    ' 底部固定行数
                        Dim bottomTitleRow As Integer     ' 底部标题行数
                        .PrintGetBottomTitle(bottomHead, bottomTitleRow)

                        Dim sheetIndex As Integer = beginSheetIndex
                        Dim pageIndex As Integer = 1
                        Dim startCol As Integer = 5

                        Dim tableLen, lastTotalCol, textWidth() As Integer
                        Dim colNames() As String
                        Dim headBottomRow, headRow, firstPage As Integer
                        Dim sheetNumPerPage As Integer

                        ReportCommon.ReportGetTableProperty(cell, sheetIndex, tableLen, headBottomRow, lastTotalCol, headRow, colNames, textWidth, True)
                        ReportCommon.ReportFillHeadBotton(_item, cell, sheetIndex, Nothing, firstPage * tableLen + 1, firstPage * tableLen + headRow, firstPage * tableLen + headRow + headBottomRow, (firstPage + 1) * tableLen)

                        ' Inserts one column per configured name at column 6 and fixes the width
                        ' at shxz.Length + 6. Example: three names give 9 columns, with names in
                        ' columns 5 to 7, 备注 in column 8, and the rate heading merged over columns
                        ' 6 to 7.
                        .InsertCol(6, shxz.Length, 0)
                        .SetCols(shxz.Length + 6, sheetIndex)
                        lastTotalCol = shxz.Length + 6
                        '设置名称
                        For i As Integer = 0 To shxz.Length - 1
                            .SetCellString(startCol + i, headRow - 1, 0, shxz(i))
                        Next
                        .SetCellString(lastTotalCol - 1, headRow - 2, 0, "备注")
                        .MergeCells(lastTotalCol - 1, headRow - 2, lastTotalCol - 1, headRow - 1)
                        .MergeCells(6, headRow - 2, 5 + shxz.Length - 1, headRow - 2)
                        .SetCellString(6, headRow - 2, 0, "工程单价费(税)率(%)")
                        ' The title in row 2 spans up to the 备注 column, and the body is cleared
                        ' before filling.
                        .MergeCells(1, 2, lastTotalCol - 1, 2)
                        .ClearArea(1, headRow, 1, headRow + headBottomRow, 0, 1)
                        Dim curSheet As Integer = 1
                        Dim curRowAddSheetNum As Integer = 1

                        ' 复制表体内容及插入空行
                        ReportCommon.ReportCopySameSheet(cell, sheetIndex, proj, tableLen, headBottomRow, lastTotalCol, curRowAddSheetNum)

                        ' Sheets are copied for proj's row count before the loop, so every fee
                        ' sort row already has a place when it is written.
                        fp.setPB(proj.Rows.Count, 0, ReportName)

                        Dim curRow As Integer = headRow   ' 当前行

                        For Each dr As DataRow In proj.Rows
                            ' A True result from PBAdd ends the loop early.
                            If fp.PBAdd(1) Then
                                Exit For
                            End If
                            .SetCellString(1, curRow, 0, dr("usercode"))

                            .SetCellString(2, curRow, 0, dr("feesort"))
                            Dim sortid As Integer = dr("feesortid")
                            ' The filter limits the view to this sort's rates; the heading rows
                            ' -100 and -200 find rates only if ItemFetchFee uses those ids. A rate
                            ' is written only when its name exactly equals a configured name, and
                            ' unmatched names leave their cells empty.
                            jBusiness.DefaultView.RowFilter = "FeeSortID=" & sortid
                            For j As Integer = 0 To jBusiness.DefaultView.Count - 1
                                For k As Integer = 0 To shxz.Length - 1
                                    If shxz(k).Equals(jBusiness.DefaultView.Item(j).Item("name")) = True Then
                                        .SetCellDouble(startCol + k, curRow, 0, jBusiness.DefaultView.Item(j).Item("fee"))
                                    End If
                                Next
                            Next
                            If sortid <> -100 And sortid <> -200 Then

                            End If

                            ' 换页
                            ReportCommon.ReportGetCurRow(curSheet, curRow, sheetNumPerPage, tableLen, headBottomRow, headRow)

                        Next
                        ' Fills the head and foot for all pages, then clears column 1 in the first
                        ' row of each later page, at row i * tableLen + 1.
                        ReportCommon.ReportFillHeadAndBootom(_item, cell, sheetIndex, proj, tableLen, headBottomRow, lastTotalCol, curRowAddSheetNum, bottomTitleRow, bottomHead, headRow, False)
                        .SetTopRow(1)
                        For i As Integer = 1 To .PrintGetPages(0)
                            .SetCellString(1, i * tableLen + 1, 0, "")
                        Next

                    End With
                    bOk = True

                Catch ex As Exception
                    ' Any failure, including one in the two queries above, shows one generic
                    ' message without naming a row.
                    MessageBox.Show("生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    bOk = False
                Finally

                End Try
                fp.Close()
                fp = Nothing
                Return bOk

        End Select

    End Function


#Region ""

    ''' <summary>
    ''' Shows the rate setup dialog seeded with the saved list. The edited list is saved, and True
    ''' returned, only when it changed or no list existed.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim childForm As New frmReportTexFee '声明一个FORM
        Dim setStr As Object = LoadOption()
        Dim newstr As String
        With childForm
            .strSetup = CStr(setStr)
            .intLx = 1
            .sql = _item.Connection
            .loadData()
            .ShowDialog()
            newstr = .strSetup
        End With

        If setStr Is Nothing OrElse Not setStr.Equals(newstr) Then
            SaveOption(newstr)
            SetReportFormat = True
        End If
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            NeedSetFormat = True
        End Get

    End Property
#End Region
End Class
