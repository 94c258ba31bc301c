' Builds the concrete and mortar mix-ratio calculation sheet in a Cell spreadsheet control, with
' one row for each mix that the bill's priced items use. WriteWorkSheet first decides whether
' limit prices or ordinary prices are printed. It loads a saved option, or asks through
' SetReportFormat when the project has limit material prices. It then queries the mixes, the
' distinct detail items that become column pairs, and each mix's detail amounts, and fills the
' template while a progress form runs. SetReportFormat keeps the Yes/No answer through SaveOption
' for later runs.
Imports WaterCost.[Module]
Imports WaterCost.Report

Public Class ReportAssort001
    Inherits ReportBase

    Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "D04、混凝土及砂浆配合比计算表(按清单打印)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "基础单价计算表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "混凝土及砂浆配合比计算表(格式1).cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim strSql As String = "select * from ItemSetup where LimitMaterialPrice=1"
        ' Any ItemSetup row with LimitMaterialPrice=1 means the limit-price question applies; with
        ' none, myreport stays at its default and ordinary prices are printed.
        Dim tempTable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
        Dim myreport As DialogResult = Nothing
        If tempTable.Rows.Count > 0 Then
            '弹出对话框
            Dim obj As Object = Me.LoadOption
            ' With no saved choice, prompt once and reload; if there is still nothing, the report
            ' is abandoned with False.
            If obj Is Nothing Then
                Me.SetReportFormat()
            End If
            obj = Me.LoadOption
            If obj Is Nothing Then
                Return False
            End If
            myreport = CType(obj, DialogResult)
        End If


        Dim pdlg As New ReportXtra.frmReportPB
        pdlg.Show()

        Dim sql As String
        ' Selects PriceAssort mixes whose code is an H-coded detail of a priced item's ration,
        ' either directly or through an R-coded detail that names a semi-product price whose own
        ' rations use H codes, ordered by table sortid then treecode.
        sql = "SELECT PA.* ,TT.code as TableCode ,TT.name as ListName " & _
                "FROM PriceAssort PA , (SELECT T.code,T.name, PG.Gljcode,T.sortid ,T.treecode " & _
                "from dbo.ProjTable T  ,(select PR.PRICEID ,RD.Gljcode from dbo.ProjPriceAndRation PR,dbo.ProjRation R,dbo.ProjRationDetail RD " & _
                "where PR.RationID=R.RationID AND R.RationID=RD.RationID AND RD.Gljcode like 'H%' " & _
                "UNION  select PR.PRICEID,S.Gljcode  from dbo.ProjPriceAndRation PR,dbo.ProjRation R,dbo.ProjRationDetail RD, " & _
                "(SELECT SP.PriceCode,SRD.Gljcode FROM dbo.ProjSemiPrice  SP ,dbo.ProjSemiRation SR ,dbo.ProjSemiRationDetail SRD " & _
                "WHERE  SP.PriceCode=SR.PriceCode AND SR.RationID=SRD.RationID AND SRD.GljCode like 'H%' ) S " & _
                "where PR.RationID=R.RationID AND R.RationID=RD.RationID AND RD.Gljcode like 'R%'" & _
                "AND RD.Gljcode =S.PriceCode) PG  where T.priceid>0 AND T.priceid=PG.priceid) TT  WHERE PA.Assortcode=TT.Gljcode " & _
                "ORDER BY TT.sortid ,TT.treecode"


        Dim tableTable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)

        sql = "exec PR_Report_AssortSelectDistinctDetail "

        ' Each distinct detail item returned here gets its own pair of columns: amount and total.
        Dim feeTable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)

        ' The first ItemSetup row fills the template's header and footer fields.
        Dim detailRow As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)


        Try
            With cell
                Dim assortCode As String
                Dim titleBegin, titleEnd As Integer
                Dim row, sheet, col As Integer
                Dim beginRow As Integer
                Dim PageCol As Integer
                Dim ReportBottons() As String
                Dim ReportColIndex() As Integer
                ' The bottom title range is read before rows are inserted so it can be placed
                ' again at the sheet's new end.
                .PrintGetBottomTitle(titleBegin, titleEnd)
                ' Below, col is used as the first data row index and sheet as the number of data
                ' rows the template provides.
                ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, beginRow, sheet, row, col, ReportBottons, ReportColIndex, True)
                ReportCommon.ReportFillHeadBotton(_item, cell, beginSheetIndex, Nothing, PageCol * beginRow + 1, PageCol * beginRow + col, PageCol * beginRow + col + sheet, (PageCol + 1) * beginRow, detailRow)

                ' Two columns are added for every detail item beyond the first, so three items add
                ' four columns.
                .InsertCol(10, (feeTable.Rows.Count - 1) * 2, 0)

                For i As Integer = 0 To feeTable.Rows.Count - 1
                    ' Item i gets columns 9+2i and 10+2i: its name is merged across both, and the
                    ' sub-headings are placed on the next row down. For example, i=1 uses columns
                    ' 11 and 12.
                    .MergeCells((8 + i * 2 + 1), col - 2, (8 + i * 2 + 2), col - 2)
                    .SetCellString((8 + i * 2 + 1), col - 2, 0, feeTable.Rows(i)("name"))
                    .SetCellString((8 + i * 2 + 1), col - 1, 0, "数量(" & feeTable.Rows(i)("unit") & ")")
                    .SetCellString((8 + i * 2 + 2), col - 1, 0, "合计(元)")
                Next


                .ClearArea(1, col, 1, col + sheet, 0, 1)
                ' Extra rows are inserted only when the mixes outnumber the template's data rows,
                ' so writing never runs into the footer.
                If tableTable.Rows.Count > sheet Then
                    .InsertRow(col + 1, tableTable.Rows.Count - sheet, 0)
                End If
                pdlg.setPB(tableTable.Rows.Count, 0, Me.ReportName)
                Dim irow As Integer = col
                Dim rowl As DataRow
                For Each rowl In tableTable.Rows
                    ' A True return from PBAdd ends the loop, leaving the remaining mixes
                    ' unwritten.
                    If (pdlg.PBAdd(1)) Then
                        Exit For
                    End If
                    assortCode = rowl("AssortCode")
                    ' Single quotes are doubled so the code stays inside the SQL string literal.
                    sql = "exec PR_Report_AssortDetail_SelectALL '" & assortCode.Replace("'", "''") & "'"

                    Dim detailTable As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)


                    .SetCellString(1, irow, 0, rowl("tablecode"))
                    .SetCellString(2, irow, 0, rowl("listname"))
                    .SetCellString(3, irow, 0, rowl("name"))
                    .SetCellString(4, irow, 0, CStr(rowl("ConcreteGrade")).Replace(ChrW(&HE000), ""))

                    .SetCellString(5, irow, 0, rowl("CementGrade"))
                    .SetCellString(6, irow, 0, rowl("MixtureRatio"))
                    .SetCellString(7, irow, 0, rowl("WaterCementRatio"))


                    If myreport = DialogResult.Yes Then
                        ' Format with ".00" followed by CDbl rounds the unit price to two
                        ' decimals, so 3.456 becomes 3.46.
                        .SetCellDouble(8, irow, 0, CDbl(Format(rowl("limitprice"), ".00")))
                    Else
                        .SetCellDouble(8, irow, 0, CDbl(Format(rowl("price"), ".00")))
                    End If


                    For icol As Integer = 0 To feeTable.Rows.Count - 1
                        Dim code As String = feeTable.Rows(icol)("detailcode")
                        Dim Unit As String = feeTable.Rows(icol)("unit")
                        ' Matches both detail code and unit; the cells are filled only when
                        ' exactly one row matches, and zero or several matches leave the pair
                        ' blank.
                        detailTable.DefaultView.RowFilter = "detailCode = '" & Replace(code, "'", "''") & "' and unit='" & Replace(Unit, "'", "''") & "'"
                        If detailTable.DefaultView.Count = 1 Then

                            Dim number As Double = CDbl(detailTable.DefaultView.Item(0)("newamount"))
                            Dim price As Double = 0
                            If myreport = DialogResult.Yes Then
                                ' The total is unit price times amount, so 0.35 at 400 gives 140.
                                price = CDbl(detailTable.DefaultView.Item(0)("limitprice")) * number
                            Else
                                price = CDbl(detailTable.DefaultView.Item(0)("price")) * number
                            End If

                            ' Zero or negative values leave the cell empty instead of showing 0.
                            If number > 0 Then
                                .SetCellDouble(8 + icol * 2 + 1, irow, 0, CDbl(ModuleUtility.RoundEx(CDec(number), 3)))
                            End If
                            If price > 0 Then
                                .SetCellDouble(8 + icol * 2 + 2, irow, 0, CDbl(ModuleUtility.RoundEx(CDec(price), 2)))
                            End If
                        End If

                    Next

                    irow = irow + 1

                Next

                ' Re-applies the bottom title to the last rows of the sheet, keeping the original
                ' height of titleEnd-titleBegin+1 rows.
                .PrintSetBottomTitle(.GetRows(beginSheetIndex) - (titleEnd - titleBegin + 1), .GetRows(beginSheetIndex) - 1)
            End With
        Catch ex As Exception
            ' A failure is reported to the user, but the function still returns True below.
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.Information, "提示信息")
        Finally
            ' Finally closes the progress form whether the loop completes, stops early or throws.
            pdlg.Close()
            pdlg = Nothing
        End Try
        Return True


    End Function
#Region "设置配置文件"

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Asks the Yes/No question each time and saves the answer only when it differs from the stored
    ''' one, returning True then; otherwise the function returns the default False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim obj As Object = Me.LoadOption
        Dim myreport As DialogResult = MessageBox.Show("该项目计算了材料限价，是否按限价打印？", "配合比单价", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
        If obj Is Nothing OrElse Not obj.Equals(myreport) Then
            Me.SaveOption(myreport)
            Return True
        End If
    End Function


#End Region

End Class
