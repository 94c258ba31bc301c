' Builds the contract measure-item breakdown report into a Cell workbook, only for items whose
' `m_ItemType_ADll` is 2. Each contract row (`Contract=1`) from `ProjTable` gets its sort name and
' code from `ProjTableSort` and a fresh page copied from the template rows. Its detail rows
' (`Contract=0`) are then filled beneath it. After all pages exist, the template page is deleted
' and header placeholders are replaced page by page. Head and bottom areas are filled last from
' the same table.
Imports WaterCost.Module

Public Class ReportProjTableContract

    Inherits Report.ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-18、措施项目分解表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_措施项目分解表.cll"
        End Get
    End Property
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, _
         ByVal endSheetIndex As Integer) As Boolean

        Dim PageCount, RowCount As Integer, BeginRow As Integer, BeginCol As Integer, EndCol As Integer
        Dim ColFormat() As Integer
        Dim ColFieldIndex() As String
        Dim beginPageRow As Integer, EndRow As Integer

        If ItemProperty.m_ItemType_ADll <> 2 Then
            Return False
        End If

        Dim PBForm As New frmReportPB()
        PBForm.Show()

        Try
        Dim g_Str As String = "select *,cast(total as int  ) sortTotalProce from ProjTable  where Contract=1 order by sortID,Treecode "

        ' `SortName` and `SortCode` are not in the query result, so they are added here and set
        ' per row in the loop, before the head and bottom fill reads the row.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, g_Str).Tables(0)

        dt.Columns.Add(New DataColumn("SortName", GetType(System.String)))
        dt.Columns.Add(New DataColumn("SortCode", GetType(System.String)))

            Dim c As AxCELL50Lib.AxCell = cell
            Dim CellP As Integer
            Dim iCurIndex As Integer = beginSheetIndex
            Dim SheetCount As Integer = 1


            c.PrintGetBottomTitle(BeginRow, beginPageRow)

            ReportCommon.ReportGetTableProperty(cell, iCurIndex, RowCount, EndRow, EndCol, BeginCol, ColFieldIndex, _
                    ColFormat, True)

            PBForm.setPB(dt.Rows.Count, 0, ReportName)

            Dim sortID As Integer
            Dim curRowCode As String
            Dim SortName, SortCode As String
            For Each dr As DataRow In dt.Rows
                ' When `PBAdd` returns True the loop stops early, and the pages already built
                ' still go through the finishing steps below.
                If PBForm.PBAdd(1) = True Then
                    Exit For
                End If
                sortID = dr.Item("Sortid")
                curRowCode = dr.Item("TreeCode")
                SortName = ""
                SortCode = ""
                Dim g_Str2 As String = String.Format("select * from  dbo.ProjTableSort where SortID=  {0}  ", sortID)
                Dim dt1 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, g_Str2).Tables(0)
                ' The sort fields stay empty unless exactly one `ProjTableSort` row matches, so a
                ' missing or duplicated `SortID` leaves them blank.
                If dt1.Rows.Count = 1 Then
                    SortName = dt1.Rows(0).Item("SortName")
                    SortCode = dt1.Rows(0).Item("SortCode")
                End If
                dr.Item("SortName") = SortName
                dr.Item("SortCode") = SortCode
                ' Passing -1 copies a whole template page, which advances `PageCount`. The offsets
                ' that follow are relative to that page's first row.
                ReportCommon.InsertCopy(cell, iCurIndex, PageCount, -1, RowCount, EndRow, BeginCol, EndCol, True)

                ReportCommon.ReportFillHeadBotton(_item, cell, iCurIndex, dr, PageCount * RowCount + 1, PageCount * RowCount + BeginCol, PageCount * RowCount + BeginCol + EndRow, (PageCount + 1) * RowCount)

                ' First data row of the current page. For example, `PageCount`=2, `RowCount`=30
                ' and `BeginCol`=4 give row 64.
                CellP = PageCount * RowCount + BeginCol
                c.ClearArea(1, CellP, EndCol, CellP + EndRow - 1, iCurIndex, 1)
                ' Single quotes are doubled so the tree code can sit inside the SQL string
                ' literal.
                Dim safeRowCode As String = Replace(curRowCode, "'", "''")
                ' Rows match by tree-code prefix. Contract row "01" picks up "0101" and "0102" in
                ' tree-code order, within the same `sortID`.
                g_Str = " select * from ProjTable  where  Contract=0  and   left(treecode," & Len(curRowCode) & ")='" & safeRowCode & "' and sortID=" & sortID & " order by Treecode"
                Dim dt2 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, g_Str).Tables(0)
                ' With no detail rows, the contract row itself is printed, so no page is left
                ' empty.
                If dt2.Rows.Count = 0 Then
                    g_Str = " select * from ProjTable where  TreeCode ='" & safeRowCode & "' and sortID=" & sortID
                    dt2 = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, g_Str).Tables(0)
                End If
                For Each dr1 As DataRow In dt2.Rows
                    ReportCommon.InsertCopy(cell, iCurIndex, PageCount, CellP, RowCount, EndRow, BeginCol, EndCol, False)
                    ReportCommon.FillCellData(cell, iCurIndex, dr1, CellP, EndCol, ColFieldIndex, ColFormat)
                    CellP = CellP + 1
                Next
                ' The extra increment leaves one blank row after each group.
                CellP = CellP + 1
            Next

            Dim setP As New SetPage
            setP.setP(cell, PageCount, RowCount)
            If PageCount > 0 Then
                ' The first `RowCount` rows are the template page that every page was copied from.
                ' It is removed once at least one page has been produced.
                c.DeleteRow(1, RowCount, 0)
            End If
            Dim iRow, iCol, I As Integer, s1 As String, s2 As String
            For iRow = 0 To PageCount - 1
                ' This scans each page's top rows, from its first row down to `BeginCol` rows
                ' below it. With `RowCount`=30 and `BeginCol`=4, page 2 scans rows 30 to 34.
                For I = iRow * RowCount To iRow * RowCount + BeginCol
                    For iCol = 1 To c.GetCols(iCurIndex) - 1
                        s1 = c.GetCellString(iCol, I, iCurIndex) & ""
                        s2 = s1
                        ' The `ElseIf` chain replaces at most one of these three placeholders per
                        ' cell, while `{pageCount}` is checked independently.
                        If InStr(s1, "{ContractCode}") > 0 Then
                            s1 = Replace(s1, "{ContractCode}", _item.TheProperty.ContractCode)
                        ElseIf InStr(s1, "{ItemName}") > 0 Then
                            s1 = Replace(s1, "{ItemName}", _item.TheProperty.ItemName)
                        ElseIf InStr(s1, "{pageId}") > 0 Then
                            s1 = Replace(s1, "{pageId}", CStr(iRow + 1))
                        End If
                        If InStr(s1, "{pageCount}") > 0 Then
                            s1 = Replace(s1, "{pageCount}", CStr(PageCount))
                        End If
                        ' A cell is written back only if a replacement changed it.
                        If s2 <> s1 Then
                            c.SetCellString(iCol, I, iCurIndex, s1)
                        End If
                    Next
                Next
            Next
            ReportCommon.ReportFillHeadAndBootom(_item, cell, iCurIndex, dt, RowCount, EndRow, EndCol, PageCount, beginPageRow, _
                                    BeginRow, BeginCol, False)

            c = Nothing
            WriteWorkSheet = True
        Catch ex As Exception
            ' Any failure during generation shows a message and returns False. The progress form
            ' is still closed below.
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.Information, "提示信息")
            WriteWorkSheet = False
        Finally
        End Try
        PBForm.Close()
        PBForm = Nothing
        Return WriteWorkSheet
    End Function

    ''' <summary>
    ''' No separate format pass is requested, and `SetReportFormat` simply reports success.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Return True
    End Function

End Class
