' Builds a cell-control worksheet report that breaks each project item's unit price into labour,
' material, machine and user-chosen fee columns, grouped by item sort. WriteWorkSheet reads a
' saved option string, creating one through SetReportFormat when none exists, and a separate
' roll-up flag. It then loads the items, computes per-item fee amounts through ProjFee, stages the
' rows in the session temp tables #T and #TT, and writes summed subtotals into the parent node
' rows of #TT. Finally it copies template pages per sort and writes each row into the cells.
' Errors during generation end in a message box that names the last item being processed.
Imports WaterCost.Report
Imports WaterCost.[Module]
Imports AxCELL50Lib.AxCell
Imports System.Data.SqlClient

Public Class ReportProjSubentrySum02
    Inherits ReportBase

    Public Sub New(ByVal item As WaterCost.[Module].ItemModule)
        MyBase.New(item)
    End Sub

#Region " 报表基础 "
    ''' <summary>
    ''' Also passed to the progress form as its label while items are processed.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "C02-2、分部(分项)工程单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Name of the cell template file that supplies the page layout, header rows and column
    ''' positions used by WriteWorkSheet.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "分部(分项)工程单价分析表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "分组工程报价组成表及工程单价汇总表"
        End Get
    End Property


    ''' <summary>
    ''' 设置工具列表中以该报表为名称的按钮显示
    ''' </summary>
    Public Overrides Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        ' The caption comes from the shared resource table under the key txt_SubentrySum.
        ctl.Text = Resource.Items.Item("txt_SubentrySum")
        Return True
    End Function

    ''' <summary>
    ''' 重载
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim tmpCode As String, tmpName As String
        Dim bottomRow As Short, bottomCol As Short
        Dim endCol As Integer
        Dim formatWidth() As Integer
        Dim pagercount, startRow, HeadRowCount, FootRowCount As Integer
        Dim HeadRowTxt() As String

        ' A missing option means no format was ever set, so the setup dialog runs once and the
        ' option is read again.
        Dim tmpOption As Object = Me.LoadOption
        If tmpOption Is Nothing Then
            Me.SetReportFormat()
        End If

        tmpOption = Me.LoadOption
        If tmpOption Is Nothing Then
            ' 如果还是空，则表示用户取消操作，则取消生成报表
            Return False
        End If

        ' The option has the form "names#flag,layer", for example "X,A,B#0,2": X, A and B become
        ' strList, isNode becomes False and nodeLayer becomes 2.
        Dim userConfig As String = tmpOption

        Dim feepar() As String = userConfig.Split(CType("#", Char))
        ' An empty fee-name part leaves nothing to report, so generation stops and returns False.
        If (feepar(0).Length <= 0) Then

            Return False
        End If


        ' strList(0) never gets its own value column. The fee loops below start at index 1, so
        ' with {"X","A","B"} only A and B are computed.
        Dim strList As String() = feepar(0).Split(CType(",", Char))
        Dim probWithZJ As Boolean = True '默认 TRUE
        Dim isNode As Boolean = True
        Dim nodeLayer As Integer = 1
        ' Without a second part, every row is listed (isNode True) and the layer stays 1.
        If feepar.Length >= 2 Then
            Dim tmppar() As String = feepar(1).Split(CType(",", Char))
            ' tmppar must hold at least two numeric values, or CInt fails before the Try block.
            nodeLayer = CInt(tmppar(1))
            If CInt(tmppar(0)) = 1 Then
                isNode = True
            Else
                isNode = False
            End If

        End If

        Dim userPar As String = Me.GeteOptionAddPar()
        ' The roll-up flag is stored apart from the main option. Any value other than "0" or "1"
        ' makes the user answer the question, and the answer is saved for the next run.
        Select Case userPar
            Case "0"
                probWithZJ = False
            Case "1"
                probWithZJ = True
            Case Else
                If MessageBox.Show("" & "是否向上汇总?", "报表选项", _
                  MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = _
                   DialogResult.Yes Then
                    userPar = "1"
                    probWithZJ = True
                Else
                    userPar = "0"
                    probWithZJ = False
                End If
                Me.SaveOptionAddPar(userPar)
        End Select


        ' 取下标后的第一行数据的行号
        Dim tmpRow As Integer = strList.Length + 4 - 1 ' 先简单做，缺省行号从3开始计数，显示时加1，即报表中从第4行开始

        ' The progress form stays open until the end of the method, or until the early return for
        ' a bad fee sort.
        Dim FormPrg01 As New frmReportPB
        FormPrg01.Show()

        Dim sql As String
        ' One row per project item with its price's fee sort and the unit factor from
        ' FUN_GetUnitPreNum, ordered by sort order, sort and tree code so parents precede
        ' children.
        sql = "" & _
                        " SELECT  A.*," & _
                        "B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum,c.smallorder  " & _
                        " FROM ProjTable A left join ProjPrice B on a.PriceID =B.priceID  " & _
                        " ,ProjTableSort C  where  c.sortid=a.sortid order by c.smallorder, A.sortId,A.Treecode "
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        ' Working columns filled in the item loop and copied into #T later.
        dt.Columns.Add(New DataColumn("RationCode", GetType(String)))
        dt.Columns.Add("工料机单价", Type.GetType("System.Decimal"))
        dt.Columns.Add("工料机人工费", Type.GetType("System.Decimal"))
        dt.Columns.Add("工料机材料费", Type.GetType("System.Decimal"))
        dt.Columns.Add("工料机机械使用费", Type.GetType("System.Decimal"))
        dt.Columns.Add("工料机单价合计", Type.GetType("System.Decimal"))
        ' colcount marks where the fee columns start. Fee i gets the name strList(i) & i, so names
        ' that repeat in the option still give distinct columns.
        Dim colcount As Integer = dt.Columns.Count
        For i As Integer = 0 To strList.Length - 1
            dt.Columns.Add(strList(i) & i.ToString, Type.GetType("System.Decimal"))
        Next
        Dim sqlg1 As String
        sqlg1 = " select * from ItemSetup "
        ' Rows(0) requires ItemSetup to hold at least one row. That row feeds the page headers and
        ' footers.
        Dim dr1 As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlg1).Tables(0).Rows(0)
        Try
            With cell
                .PrintGetBottomTitle(bottomRow, bottomCol)
                Dim bg1 As Short = beginSheetIndex
                Dim iLoop As Integer
                Dim item As Integer
                Dim dr As DataRow
                Dim pagerow As Integer
                pagerow = 1
                ' Reads the template sheet's head and foot row counts, last column, first data row
                ' and column widths into the local variables.
                ReportCommon.ReportGetTableProperty(cell, bg1, HeadRowCount, FootRowCount, _
                  endCol, startRow, HeadRowTxt, formatWidth, True)
                Dim a As Integer

                ' The template holds seven fee columns. With more, extra columns are inserted at
                ' 15. For example, strList.Length 10 inserts 3 columns, merges header rows in
                ' columns 14 to 17 and widens endCol by 3.
                If strList.Length - 1 > 7 Then
                    .InsertCol(15, strList.Length - 1 - 7 + 1, bg1)
                    For tmpI As Integer = 14 To 14 + strList.Length - 1 - 7 + 1
                        .MergeCells(tmpI, startRow - 3, tmpI, startRow - 2)
                    Next
                    endCol = endCol + strList.Length - 1 - 7 + 1
                End If
                ' Headers from fee 4 onward are written here. Fee a goes to column a+10, so fee 4
                ' lands in column 14 with the number "13". Fees 1 to 3 keep their template
                ' headers.
                For a = 4 To strList.Length - 1
                    .SetCellString(a + 14 - 4, startRow - 3, 0, strList(a))
                    .SetCellString(a + 14 - 4, startRow - 1, 0, CStr(a + 13 - 4))
                Next

                ' The last three columns get sequence numbers after the fee columns. With
                ' strList.Length 8 they read 18, 19 and 20 from left to right.
                .SetCellString(.GetCols(bg1) - 1, startRow - 1, 0, CStr(strList.Length + 14 - 4 + 2))
                .SetCellString(.GetCols(bg1) - 2, startRow - 1, 0, CStr(strList.Length + 14 - 4 + 1))
                .SetCellString(.GetCols(bg1) - 3, startRow - 1, 0, CStr(strList.Length + 14 - 4))

                .ClearArea(1, startRow, 1, startRow + FootRowCount - 1, 0, 1)

                FormPrg01.setPB(dt.Rows.Count, 0, ReportName)
                iLoop = startRow
                For Each dr In dt.Rows
                    ' When PBAdd returns True the loop stops early. Items not reached keep null
                    ' values, which are zeroed before staging.
                    If FormPrg01.PBAdd(1) Then Exit For

                    ' RationCode is never filled. It is set to an empty string so it can be quoted
                    ' into the insert text later.
                    dr("RationCode") = ""
                    Dim priceid As Integer
                    priceid = dr("priceid")
                    Dim FeesortId As Integer
                    ' Val of an empty string is 0, so a missing fee sort gives 0, not a negative
                    ' value.
                    FeesortId = Val(dr("FeesortId") & "")
                    Dim 人工费 As String = "人工费"
                    Dim 材料费 As String = "材料费"
                    Dim 机械使用费 As String = "机械使用费"
                    ' Three SELECTs in one batch return three result tables, indexed 0 to 2. The
                    ' calbase values are matched with their braces, exactly as written.
                    sql = " select name from ItemFetchFee where calbase= '{人工费}' and FeesortId = {0} " & _
                    " select name from ItemFetchFee where calbase='{材料费}' and FeesortId = {0}" & _
                    " select name from ItemFetchFee where calbase='{机械使用费}' and FeesortId = {0}"
                    sql = sql.Replace("{0}", FeesortId.ToString)
                    Dim ds1 As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql)
                    ' When a fee sort defines no row for a base, the default Chinese name stays
                    ' and is matched against fee rows by that literal text.
                    If ds1.Tables(0).Rows.Count >= 1 Then
                        人工费 = ds1.Tables(0).Rows(0)("name")
                    End If
                    If ds1.Tables(1).Rows.Count >= 1 Then
                        材料费 = ds1.Tables(1).Rows(0)("name")
                    End If
                    If ds1.Tables(2).Rows.Count >= 1 Then
                        机械使用费 = ds1.Tables(2).Rows(0)("name")
                    End If
                    Dim sqlFeeJe As String
                    sqlFeeJe = " select name from ItemFetchFee where  FeesortId = {0} order by treecode "
                    sqlFeeJe = sqlFeeJe.Replace("{0}", FeesortId.ToString)
                    tmpCode = dr.Item("Code")
                    tmpName = dr.Item("name")
                    ' Only a negative fee sort stops the report here. The method returns True
                    ' after closing the progress form, so no sheet content is written.
                    If FeesortId < 0 Then
                        MessageBox.Show("清单项【" & dr("code") & "  " & dr("name") & "】 没有选择正确的取费方式，请检查后重新生成！", _
                          "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        FormPrg01.Close()
                        FormPrg01 = Nothing
                        Return True
                    End If
                    Dim frcdUnitNum As Double
                    frcdUnitNum = Val(dr.Item("unitNum") & "")
                    Dim amount1 As Decimal
                    amount1 = CDec(dr("amount"))
                    ' Errors in one item's fee calculation end the report with a message naming
                    ' that item.
                    Try

                        ' Items without a price (priceid 0 or less) get no fee values, and all
                        ' their working columns end up 0.
                        If priceid > 0 Then
                            Dim projfee1 As WaterCost.[Module].ProjFee
                            Dim dtPriceFee, dtMaterialFee As DataTable
                            projfee1 = WaterCost.[Module].ProjFee.GetProjFee(_item.Connection, FeesortId)
                            ' Fills dtPriceFee with rows holding a fee name and its total. Every
                            ' lookup below matches rows by name and takes the first match only.
                            projfee1.GetReportPriceFee(priceid, dtPriceFee, dtMaterialFee)
                            Dim 人工费单价 As Double = 0
                            Dim 材料费单价 As Double = 0
                            Dim 机械使用费单价 As Double = 0
                            Dim row01 As DataRow
                            ' Per-unit labour price is total divided by the unit factor. For
                            ' example, total 500 and unitnum 100 give 5.
                            For Each row01 In dtPriceFee.Rows
                                If row01.Item("name") = 人工费 Then
                                    人工费单价 = CDbl(row01.Item("total") / frcdUnitNum)
                                    Exit For
                                End If
                            Next


                            Dim row02 As DataRow
                            For Each row02 In dtPriceFee.Rows
                                If row02.Item("name") = 材料费 Then
                                    材料费单价 = CDbl(row02.Item("total") / frcdUnitNum)
                                    Exit For
                                End If
                            Next
                            Dim row03 As DataRow
                            For Each row03 In dtPriceFee.Rows
                                If row03.Item("name") = 机械使用费 Then

                                    机械使用费单价 = CDbl(row03.Item("total") / frcdUnitNum)

                                    Exit For
                                End If
                            Next
                            Dim j As Integer
                            ' Each chosen fee's amount is total times item quantity divided by the
                            ' unit factor, rounded to two places. For example, 500 × 20 / 100
                            ' gives 100.00. A fee name not found in dtPriceFee gives 0.
                            For j = 1 To strList.Length - 1
                                Dim row1 As DataRow
                                Dim tmpFeeJe As Double = 0
                                For Each row1 In dtPriceFee.Rows
                                    If row1.Item("name") = strList(j) Then
                                        tmpFeeJe = Format(row1.Item("total") * amount1 / frcdUnitNum, "0.00")
                                        If row1.Item("name") = 人工费 Then
                                            dr("工料机人工费") = row1.Item("total") / frcdUnitNum
                                        End If
                                        If row1.Item("name") = 材料费 Then
                                            dr("工料机材料费") = row1.Item("total") / frcdUnitNum
                                        End If
                                        ' The combined unit price and its total are written only
                                        ' when the machine fee is one of the chosen columns. With
                                        ' 5 + 3 + 2 = 10 per unit and amount 20, the total is 200.
                                        If row1.Item("name") = 机械使用费 Then
                                            dr("工料机机械使用费") = row1.Item("total") / frcdUnitNum

                                            dr("工料机单价") = 人工费单价 + 材料费单价 + 机械使用费单价
                                            dr("工料机单价合计") = 人工费单价 * Convert.ToDouble(amount1) + 材料费单价 * Convert.ToDouble(amount1) + 机械使用费单价 * Convert.ToDouble(amount1)
                                        End If


                                        Exit For
                                    End If
                                Next
                                ' j + colcount is the column named strList(j) & j, because column
                                ' colcount+0 belongs to the unused strList(0).
                                dr(j + colcount) = tmpFeeJe
                            Next
                        End If

                    Catch ex As Exception
                        Throw
                    End Try
                    iLoop = iLoop + 1
                Next

                Dim strselectdt As String

                ' SELECT ... INTO #T creates the staging table from a one-row literal. Fee columns
                ' are decimal(18,4) and named like the DataTable columns. The seed row is deleted
                ' right after creation.
                strselectdt = "SELECT 0 as smallorder,0 as SortID,0 as TreeID,cast('' as varchar(100)) as TreeCode" _
                            & " ,cast('' as varchar(500)) as code,cast('' as varchar(1000)) as Rationcode" _
                            & ",cast('' as varchar(1000)) as name,cast('' as varchar(100)) as unit " _
                            & " ,cast(0 as decimal(18,2)) as amount,cast(0 as decimal(18,2)) as price,cast(0 as decimal(18,2)) as total, " _
                            & " cast(0 as decimal(18,2)) as 工料机人工费," _
                            & " cast(0 as decimal(18,2)) as 工料机材料费," _
                            & " cast(0 as decimal(18,2)) as 工料机机械使用费," _
                            & " cast(0 as decimal(18,2)) as 工料机单价," _
                            & " cast(0 as decimal(18,2)) as 工料机单价合计,"

                For pp As Integer = 1 To strList.Length - 1

                    strselectdt = strselectdt & "cast (0 as decimal(18,4)) as [" & strList(pp) & pp.ToString & "] ,"
                Next
                ' Drops the trailing comma left by the column loop. The same trim follows each
                ' comma-built list below.
                strselectdt = strselectdt.Substring(0, strselectdt.Length - 1)
                strselectdt = strselectdt & "  into #T "

                Dim strdeletedt As String
                strdeletedt = "Delete from #T"

                ' Leftover #T and #TT from an earlier run are dropped first. An error when they
                ' don't exist is ignored. These steps rely on the temp tables staying visible
                ' across the separate calls on _item.Connection.
                Try
                    sql = " drop table #T"
                    SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, sql)
                Catch ex As Exception

                End Try
                Try
                    sql = " drop table #TT"
                    SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, sql)
                Catch ex As Exception

                End Try
                SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, strselectdt)
                SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, strdeletedt)


                Dim strAddInt As String


                ' The column order here must match the order in which strValues is built below.
                strAddInt = "Insert into  #T (smallorder,SortID,TreeID,TreeCode,code,Rationcode,name,unit,amount,price,total,工料机人工费,工料机材料费,工料机机械使用费,工料机单价,工料机单价合计,"

                For pp As Integer = 1 To strList.Length - 1
                    strAddInt = strAddInt & " [" & strList(pp) & pp.ToString & "] ,"
                Next
                strAddInt = strAddInt.Substring(0, strAddInt.Length - 1)
                strAddInt = strAddInt & ") values ("

                For mm As Integer = 0 To dt.Rows.Count - 1
                    Dim strValues As String
                    tmpCode = dt.Rows(mm)("code") & ""
                    tmpName = dt.Rows(mm)("name") & ""

                    ' CStr cannot convert DBNull, so empty working values become 0 before the
                    ' insert text is built.
                    If dt.Rows(mm)("工料机人工费") Is DBNull.Value Then
                        dt.Rows(mm)("工料机人工费") = 0
                    End If
                    If dt.Rows(mm)("工料机材料费") Is DBNull.Value Then
                        dt.Rows(mm)("工料机材料费") = 0
                    End If
                    If dt.Rows(mm)("工料机机械使用费") Is DBNull.Value Then
                        dt.Rows(mm)("工料机机械使用费") = 0
                    End If
                    If dt.Rows(mm)("工料机单价") Is DBNull.Value Then
                        dt.Rows(mm)("工料机单价") = 0
                    End If
                    If dt.Rows(mm)("工料机单价合计") Is DBNull.Value Then
                        dt.Rows(mm)("工料机单价合计") = 0
                    End If
                    ' If building the values text or the insert fails, the report ends with a
                    ' message naming that item.
                    Try
                        ' Text values are quoted with doubled single quotes. Numbers are inserted
                        ' as CStr text.
                        strValues = CStr(dt.Rows(mm)("smallorder")) & "," & CStr(dt.Rows(mm)("SortID")) & "," & CStr(dt.Rows(mm)("treeid")) & ",'" & CStr(dt.Rows(mm)("treecode")).Replace("'", "''") & _
                        "','" & CStr(dt.Rows(mm)("code")).Replace("'", "''") & "','" & CStr(dt.Rows(mm)("rationcode")).Replace("'", "''") _
                        & "','" & CStr(dt.Rows(mm)("name")).Replace("'", "''") & "','" & CStr(dt.Rows(mm)("unit")).Replace("'", "''") _
                        & "', " & CStr(dt.Rows(mm)("amount")) & "," & CStr(dt.Rows(mm)("Price")) _
                        & "," & CStr(dt.Rows(mm)("total")) _
                        & "," & CStr(dt.Rows(mm)("工料机人工费")) _
                        & "," & CStr(dt.Rows(mm)("工料机材料费")) _
                        & "," & CStr(dt.Rows(mm)("工料机机械使用费")) _
                        & "," & CStr(dt.Rows(mm)("工料机单价")) _
                        & "," & CStr(dt.Rows(mm)("工料机单价合计")) _
                        & ","
                        ' Starts at colcount+1, skipping the column for strList(0), which has no
                        ' #T column.
                        For qq As Integer = colcount + 1 To dt.Columns.Count - 1
                            If dt.Rows(mm)(qq) Is DBNull.Value Then
                                strValues = strValues + "0,"
                            Else
                                strValues = strValues & CStr(dt.Rows(mm)(qq)) & ","
                            End If
                        Next
                        strValues = strValues.Substring(0, strValues.Length - 1)
                    Catch ex As Exception
                        Throw
                    End Try
                    strValues = strAddInt & strValues & ")"
                    Try
                        SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, strValues)
                    Catch ex As Exception
                        Throw
                    End Try


                Next


                Dim strTmpTable As String

                ' #TT is a copy of #T. Sums are read from #T and written into #TT, so a parent's
                ' total never includes subtotals already written into other parents.
                strTmpTable = "SELECT * INTO #TT FROM #T"
                SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, strTmpTable)


                Dim updatestr As String
                updatestr = "UPDATE #T SET "
                Dim strdt As String
                strdt = "select * , dbo.FUN_GetIsNode(sortid,treecode) as isnode from #T"

                Dim dtss As DataTable
                dtss = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strdt).Tables(0)




                Dim dtSon As DataTable
                Dim i As Integer
                Dim treecode As String
                Dim treeID As Integer
                Dim sortID As Integer
                Dim strSum As String
                Dim strAddInt01 As String
                For i = 0 To dtss.Rows.Count - 1

                    ' Only rows that FUN_GetIsNode flags get a roll-up. Other rows keep their own
                    ' values.
                    If CBool(dtss.Rows(i)("isnode")) = True Then

                        treecode = dtss.Rows(i)("treecode")
                        treeID = dtss.Rows(i)("treeid")
                        sortID = dtss.Rows(i)("SortID")

                        strSum = " sum( 工料机单价合计 ) as  工料机单价合计 ,"
                        For n As Integer = 1 To strList.Length - 1

                            strSum = strSum & "SUM ( [" & strList(n) & n.ToString & "]) AS  [" & strList(n) & n.ToString & "],"

                        Next
                        strSum = "SELECT " & strSum.Substring(0, strSum.Length - 1)

                        ' Sums every row of the same sort whose tree code starts with this node's
                        ' code, the node itself included. For example, node "0001" covers "0001",
                        ' "00010001" and "00010002".
                        strSum = strSum & " FROM #T WHERE " & " Sortid = " & sortID & " AND left(treecode,len('" & treecode.Replace("'", "''") & "'))='" & treecode.Replace("'", "''") & "'"

                        dtSon = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSum).Tables(0)

                        strAddInt01 = " 工料机单价合计 = " & CStr(dtSon.Rows(0)("工料机单价合计")) & ","
                        For r As Integer = 1 To strList.Length - 1
                            ' dtSon's column 0 holds the summed total, so column r is the sum for
                            ' fee r.
                            strAddInt01 = strAddInt01 & " [" & strList(r) & r.ToString & "] = " & CStr(dtSon.Rows(0)(r)) & ","
                        Next

                        strAddInt01 = "UPDATE #TT SET " & strAddInt01.Substring(0, strAddInt01.Length - 1) & " WHERE treeid= " & treeID

                        SqlHelper.ExecuteNonQuery(_item.Connection, CommandType.Text, strAddInt01)


                    End If


                Next


                Dim strsql As String
                strsql = "SELECT * ,dbo.FUN_GetIsNode( sortid, treecode) as Node " & _
                            " FROM #TT Order by SmallOrder,  SortID,TreeCode"
                ' Without full listing, only node rows down to nodeLayer are kept. Depth is
                ' len(treecode)/4, so "00010002" has depth 2.
                If Not isNode Then
                    strsql = " SELECT * ,dbo.FUN_GetIsNode( sortid, treecode) as Node " & _
                " FROM #TT " & _
                " where    dbo.FUN_GetIsNode( sortid, treecode) =1 and len( treecode)/4<= " & nodeLayer.ToString & _
                " order by SmallOrder,sortid,treecode"
                End If

                Dim dt_detail As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strsql).Tables(0)
                Dim Totalstr As String
                ' One page group is made per sort that has items, in the sorts' SmallOrder.
                Totalstr = "  SELECT sortID, sortcode,sortname , " & _
                  "  cast( sortTotalProce as numeric(20,2)) as sortTotalProce , " & _
                  " cast(sortTotalProce as  numeric(20,2)  ) sortTotal, " & _
                  " sortfixturetotal,sortfixturetotal+sortTotalProce total,  " & _
                  " sortdrivetotal, sortothertotal  " & _
                  " FROM ProjTableSort where sortID in(select distinct sortID from projtable)    " & _
                  " order by SmallOrder "

                Dim dtTotal As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, Totalstr).Tables(0)
                Dim ht As New ArrayList

                For Each sortrow As DataRow In dtTotal.Rows
                    Dim rowSortID As Integer
                    rowSortID = sortrow.Item("Sortid")

                    ' pagercount is never assigned in this method, so every row offset below
                    ' depends on the value ReportCommon.InsertCopy leaves in it.
                    ReportCommon.InsertCopy(cell, bg1, pagercount, -1, HeadRowCount, _
                      FootRowCount, startRow, endCol, True) '生成新表
                    ReportCommon.ReportFillHeadBotton(_item, cell, bg1, sortrow, _
                                pagercount * HeadRowCount + 1, pagercount * HeadRowCount + startRow, pagercount * HeadRowCount + startRow + FootRowCount, (pagercount + 1) * HeadRowCount, dr1)
                    ' First data row of the current page: page index times head rows, plus the
                    ' template's first data row.
                    iLoop = pagercount * HeadRowCount + startRow
                    .ClearArea(1, iLoop, endCol, iLoop + FootRowCount - 1, bg1, 1)

                    ' Limits the detail view to this sort's rows. Row numbers restart at 1 for
                    ' each sort.
                    dt_detail.DefaultView.RowFilter = "sortID =" & rowSortID
                    Dim blankrows As Integer = dt_detail.DefaultView.Count
                    For i = 0 To dt_detail.DefaultView.Count - 1

                        '活动行插入
                        ReportCommon.InsertCopy(cell, bg1, pagercount, iLoop, HeadRowCount, _
                                        FootRowCount, startRow, endCol, False) '生成新表
                        .SetCellString(1, iLoop, 0, (i + 1).ToString)  ' 序号 
                        .SetCellString(2, iLoop, 0, dt_detail.DefaultView.Item(i).Item("code"))  ' 编号 
                        .SetCellString(3, iLoop, 0, dt_detail.DefaultView.Item(i).Item("name"))  '名称 
                        .SetCellString(4, iLoop, 0, dt_detail.DefaultView.Item(i).Item("unit"))  '单位
                        .SetCellDouble(6, iLoop, 0, dt_detail.DefaultView.Item(i).Item("工料机单价"))

                        .SetCellDouble(7, iLoop, 0, dt_detail.DefaultView.Item(i).Item("工料机人工费"))
                        .SetCellDouble(8, iLoop, 0, dt_detail.DefaultView.Item(i).Item("工料机材料费"))
                        .SetCellDouble(9, iLoop, 0, dt_detail.DefaultView.Item(i).Item("工料机机械使用费"))

                        ' With roll-up on, every row shows the total. With it off, node rows leave
                        ' column 10 blank and only leaf rows show it.
                        If probWithZJ OrElse Not CBool(dt_detail.DefaultView.Item(i).Item("Node")) Then .SetCellDouble(10, iLoop, 0, dt_detail.DefaultView.Item(i).Item("工料机单价合计"))

                        Dim bln_IsNodeItem As Boolean

                        bln_IsNodeItem = dt_detail.DefaultView.Item(i).Item("Node")
                        ' Price and total are shown only when total is positive, under the same
                        ' node rule as column 10.
                        If dt_detail.DefaultView.Item(i).Item("total") IsNot DBNull.Value AndAlso _
                            dt_detail.DefaultView.Item(i).Item("total") > 0 Then
                            If Not probWithZJ Then
                                If Not bln_IsNodeItem Then
                                    .SetCellDouble(.GetCols(bg1) - 2, iLoop, 0, dt_detail.DefaultView.Item(i).Item("price")) '单价
                                    .SetCellDouble(.GetCols(bg1) - 3, iLoop, 0, dt_detail.DefaultView.Item(i).Item("total")) '合计

                                End If
                            Else
                                .SetCellDouble(.GetCols(bg1) - 2, iLoop, 0, dt_detail.DefaultView.Item(i).Item("price")) '单价
                                .SetCellDouble(.GetCols(bg1) - 3, iLoop, 0, dt_detail.DefaultView.Item(i).Item("total")) '合计

                            End If
                        End If

                        Dim frcrAmount As Decimal = dt_detail.DefaultView.Item(i).Item("amount")
                        ' Quantities of zero or less leave column 5 blank.
                        If frcrAmount > 0 Then .SetCellDouble(5, iLoop, 0, Format(frcrAmount, ".00"))
                        Dim frcr01 As Double
                        frcr01 = Format(dt_detail.DefaultView.Item(i).Item("工料机单价合计"), "0.00")
                        ' For a Double, Nothing is 0, so zero totals leave the cell empty.
                        If frcr01 <> Nothing Then

                            If Not probWithZJ Then
                                If Not bln_IsNodeItem Then

                                    .SetCellDouble(10, iLoop, 0, frcr01) ' 工料机单价合计
                                End If
                            Else

                                .SetCellDouble(10, iLoop, 0, frcr01) ' 工料机单价合计
                            End If
                        End If

                        Dim j As Integer

                        j = 1
                        Dim frcr02 As Double
                        For item = 1 To strList.Length - 1
                            ' In dt_detail, columns 0 to 15 are the fixed #T columns, so fee item
                            ' 1 sits at index 16 and is written to cell column 11.
                            frcr02 = Format(dt_detail.DefaultView.Item(i).Item(item + 15), "0.00")
                            If frcr02 <> Nothing Then
                                If Not probWithZJ Then
                                    If Not bln_IsNodeItem Then
                                        .SetCellDouble(item + 10, iLoop, 0, frcr02)
                                    End If


                                Else

                                    .SetCellDouble(item + 10, iLoop, 0, frcr02)

                                End If
                            End If
                        Next    ' 循环费用列完毕

                        iLoop = iLoop + 1
                        ' blankrows counts the rows still to write. When more remain than
                        ' FootRowCount, the page index is recorded so one row can be cleared
                        ' below.
                        If i <> dt_detail.DefaultView.Count - 1 Then
                            If blankrows > FootRowCount Then

                                If Not ht.Contains(pagercount) Then ht.Add(pagercount)

                            End If
                        End If
                        blankrows = blankrows - 1
                    Next
                    ' Leaves one spare row after each sort before the next page copy.
                    iLoop = iLoop + 1
                Next

                Dim rowindex As Integer
                For rowindex = 0 To ht.Count - 1
                    Dim delrow As Integer
                    ' The cleared row sits FootRowCount rows below the first data row of each
                    ' recorded page. Its content and three grid-line types are removed across all
                    ' columns of sheet 0.
                    delrow = CInt(ht.Item(rowindex)) * HeadRowCount + startRow + FootRowCount
                    .ClearArea(1, delrow, .GetCols(0), delrow, 0, 1)
                    .ClearGridLine(1, delrow, .GetCols(0), delrow, 2)
                    .ClearGridLine(1, delrow, .GetCols(0), delrow, 3)
                    .ClearGridLine(1, delrow, .GetCols(0), delrow, 5)

                Next

                ' Once pagercount is above zero, the first HeadRowCount rows of sheet 0 are
                ' deleted.
                If pagercount > 0 Then .DeleteRow(1, HeadRowCount, 0)
            End With
        Catch ex As Exception

            ' tmpCode and tmpName hold the item reached last: from the item loop or the staging
            ' loop, otherwise the last staged row. The method still returns True after this
            ' message.
            MessageBox.Show("报表生成过程中出现了错误,清单位置： 编号" & tmpCode & " 名称" & tmpName & " ,请检查后重新运行！" & _
              " 详细信息如下：" & ex.Message, "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally

        End Try

        FormPrg01.Close()
        FormPrg01 = Nothing
        Return True

    End Function
#End Region

    ''' <summary>
    ''' Tells the base class that this report has a format dialog, supplied by SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Shows the fee-column dialog with the current option, then asks the roll-up question. The
    ''' roll-up answer is always saved. The main option is saved only when none existed or the
    ''' dialog returned a different string. Returns True in every case.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim frmsetup As New frmReportSubentrySum
        Dim strresult As String

        Dim feepar As String = Me.LoadOption()
        frmsetup.PnlSet.Visible = True

        With frmsetup

            ' The dialog starts from the saved option, uses mode value 100 and the project
            ' connection, and its strSetup holds the result after it closes.
            .strSetup = feepar
            .intLx = 100
            .sql = _item.Connection

            .loadData()
            .ShowDialog()
            strresult = .strSetup
        End With

        Dim Saveoptionstr As String = "0"
        If MessageBox.Show("" & "是否向上汇总?", "报表选项", _
            MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = _
               DialogResult.Yes Then
            Saveoptionstr = "1"
        End If
        Me.SaveOptionAddPar(Saveoptionstr)
        If feepar Is Nothing OrElse Not feepar.Equals(strresult) Then
            Me.SaveOption(strresult)
        End If

        Return True

    End Function
End Class
