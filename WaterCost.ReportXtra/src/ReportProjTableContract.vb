' Writes the A05 report sheet, with one block for each ProjTable row marked Contract=1, ordered by
' SmallOrder and then Treecode. Each block's head and footer come from that row plus its sort's
' name and code, and its data area holds the Contract=0 rows below it in the tree, or the row
' itself when it has none. Block layout, the option-driven row clearing and the setup dialog work
' as in the A03 report. At the end, the first cell of one row per printed page is blanked.
Imports WaterCost.Report.ReportCommon
Imports WaterCost.Module

Public Class ReportProjTableContract
    Inherits WaterCost.Report.ReportBase
    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "A05、总价承包项目分解表"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "工程量清单"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "总价承包项目分解表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        '读取数据是否需要删除“序列号”
        Dim myOption As WaterCost.ReportOption.ReportClassBJ
        Dim opt As Object
        opt = LoadOption()
        If opt Is Nothing Then
            SetReportFormat()
            opt = LoadOption()

        End If
        myOption = opt

        Dim IsShowDelOrder As Boolean = myOption.Option1


        Dim rowNum As Integer
        Dim SheetIndex As Integer

        Dim DeleteCopys As ArrayList = New ArrayList
        Dim frmPB As frmReportPB = New frmReportPB
        frmPB.Show()

        Dim bResult As Boolean
        Dim sqlstr As String
        Try
        ' total is also exposed as sortTotalProce, the column name that the A03 query gives its
        ' sort total.
        sqlstr = "select a.*,a.total as sortTotalProce from ProjTable a,dbo.ProjTableSort B  where a.Contract=1 and a.SortID=b.sortid order by SmallOrder,Treecode"

        Dim dt As DataTable
        dt = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstr).Tables(0)
        ' These empty columns are filled for each row with its sort's name and code before the
        ' row's block is written.
        dt.Columns.Add(New DataColumn("SortName", GetType(String)))
        dt.Columns.Add(New DataColumn("SortCode", GetType(String)))
        sqlstr = "select * from ItemSetup "
        Dim dr As DataRow
        dr = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstr).Tables(0).Rows(0)

            SheetIndex = beginSheetIndex
            Dim CurRow As Integer
            Dim RowCount As Integer
            Dim BlockRows As Integer
            Dim PageRows As Integer
            Dim FixedRows As Integer
            Dim intCols As Integer
            Dim insPosition As Integer
            Dim strFiled() As String
            Dim intNumDigital() As Integer


            CurRow = 1

            ReportGetTableProperty(cell, SheetIndex, BlockRows, PageRows, intCols, FixedRows, strFiled, intNumDigital, True)

            '初始化进度条
            frmPB.setPB(dt.Rows.Count, 0, ReportName)

            Dim iSortid As Integer
            Dim sTreecode As String
            Dim drSort As DataRow
            For Each drSort In dt.Rows
                If frmPB.PBAdd(1) = True Then Exit For
                iSortid = drSort("Sortid")
                sTreecode = drSort("TreeCode")
                Dim iltmName As String = ""
                Dim iltmCode As String = ""

                sqlstr = String.Format("select * from  dbo.ProjTableSort where SortID=  {0}  ", iSortid)

                Dim dtName As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstr).Tables(0)
                ' Only an exact single match is used; otherwise the name and code stay empty
                ' strings.
                If dtName.Rows.Count = 1 Then
                    iltmName = dtName.Rows(0)("SortName")
                    iltmCode = dtName.Rows(0)("SortCode")
                End If

                drSort("SortName") = iltmName
                drSort("SortCode") = iltmCode


                '插入block
                InsertCopy(cell, SheetIndex, rowNum, -1, BlockRows, PageRows, FixedRows, intCols, True)


                '填充内容
                ReportFillHeadBotton(_item, cell, SheetIndex, drSort, rowNum * BlockRows + 1, rowNum * BlockRows + FixedRows, rowNum * BlockRows + FixedRows + PageRows _
                                      , (rowNum + 1) * BlockRows, dr)
                ' Uses the same block arithmetic as A03: the data of block rowNum starts at
                ' rowNum*BlockRows+FixedRows.
                insPosition = rowNum * BlockRows + FixedRows

                cell.ClearArea(1, insPosition, intCols, insPosition + PageRows - 1, SheetIndex, 1)

                ' Selects Contract=0 rows of the same sort whose Treecode begins with this row's
                ' Treecode, comparing Len(sTreecode) characters with quotes doubled. For 0102 this
                ' takes 0102, 010201 and so on.
                sqlstr = " select * from ProjTable  where  Contract=0  and   left(treecode," & Len(sTreecode) & ")='" & Replace(sTreecode, "'", "''") & "' and sortID=" & iSortid & " order by Treecode"
                Dim dtContract As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstr).Tables(0)
                ' With no such rows, the row with exactly this Treecode is listed, and that
                ' includes the block row itself.
                If dtContract.Rows.Count = 0 Then

                    sqlstr = " select * from ProjTable where  TreeCode ='" & Replace(sTreecode, "'", "''") & "' and sortID=" & iSortid
                    dtContract = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlstr).Tables(0)
                End If

                Dim nOriRowCount As Integer = dtContract.Rows.Count
                Dim drContract As DataRow
                For Each drContract In dtContract.Rows
                    InsertCopy(cell, SheetIndex, rowNum, insPosition, BlockRows, PageRows, FixedRows, intCols, False)
                    Call FillCellData(cell, SheetIndex, drContract, insPosition, intCols, strFiled, intNumDigital)
                    insPosition = insPosition + 1
                    ' With the option on, the block is marked when it holds more rows than
                    ' PageRows, as in A03.
                    If IsShowDelOrder AndAlso RowCount <> dtContract.DefaultView.Count - 1 _
                        AndAlso nOriRowCount > PageRows AndAlso Not DeleteCopys.Contains(rowNum) Then
                        DeleteCopys.Add(rowNum)
                    End If
                    nOriRowCount = nOriRowCount - 1
                Next
                insPosition = insPosition + 1
            Next
            '删除多余的行
            For i As Integer = 0 To DeleteCopys.Count - 1
                ' This is the same row as in A03, just after the marked block's data area.
                Dim row As Integer = CInt(DeleteCopys(i)) * BlockRows + FixedRows + PageRows
                cell.ClearArea(1, row, cell.GetCols(0), row, 0, 1)
                cell.ClearGridLine(1, row, cell.GetCols(0), row, 2)
                cell.ClearGridLine(1, row, cell.GetCols(0), row, 3)
                cell.ClearGridLine(1, row, cell.GetCols(0), row, 5)
            Next

            Dim mySetpage As New SetPage
            SetPage.setP(cell, rowNum, BlockRows)
            ' As in A03, a block's worth of rows from row 1 is deleted only when rowNum is above
            ' zero.
            If rowNum > 0 Then
                cell.DeleteRow(1, BlockRows, 0)

            End If

            Dim iPage As Integer
            ' For each printed page n, column 1 of row n*BlockRows+1 is blanked; with BlockRows 35
            ' that is row 36 for page 1 and row 71 for page 2.
            For iPage = 1 To cell.PrintGetPages(0)
                cell.SetCellString(1, iPage * BlockRows + 1, 0, "")
            Next

            '代码运行正常完成
            bResult = True
        Catch ex As Exception

            ' Errors are reported in a message box, and the method returns False.
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.OKOnly + MsgBoxStyle.Information, "提示信息")
            bResult = False
        Finally
            '正常或出错都要执行这里的程序，即使用return也会执行finally语句中的代码

        End Try

        frmPB.Close()
        frmPB = Nothing
        Return bResult
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Uses the same dialog and save rule as the A03 report: it saves and returns True only when no
    ''' option existed or the new option is not Equals to the old one.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Try


            '设置完成，保存选项，检查是否和原来一致，不一致再保存
            Dim oldOption As Object
            oldOption = LoadOption()



            Dim myDig As frmClassList = New frmClassList
            If oldOption Is Nothing Then
                myDig._IsShowAllFee = False

            Else
                Dim old As WaterCost.ReportOption.ReportClassBJ = oldOption
                myDig._IsShowAllFee = old.Option1
            End If
            myDig.ShowDialog()

            Dim newOption As New WaterCost.ReportOption.ReportClassBJ
            newOption.Option1 = myDig._IsShowAllFee
            Dim Ret As Object = newOption

            myDig = Nothing
            If oldOption Is Nothing OrElse (Not oldOption.Equals(Ret)) Then

                SaveOption(Ret)
                Return True
            End If

        Catch ex As Exception

        End Try
        Return False

    End Function

End Class
