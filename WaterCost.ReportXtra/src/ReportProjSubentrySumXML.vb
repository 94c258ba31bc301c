' Builds the data for a grouped project price composition report, one row per bill item, with one
' column per visible fee name. WriteWorkSheet reads the items, adds a decimal column for each fee,
' and fills those columns from stored-procedure sums and ProjFee results, scaled by the item
' quantity and a unit divisor. It then copies the rows into the session temp table #T one insert
' at a time and duplicates #T into #TT. Rows flagged by dbo.FUN_GetIsNode get subtree sums in #TT,
' and #TT is read back in report order. Fee columns are matched by position, so the fee list order
' has to stay the same across the DataTable, #T and #TT.
Imports WaterCost.Report
Imports WaterCost.Module
Imports C1.Win.C1FlexGrid
Imports AxCELL50Lib

''' <summary>
''' Report class whose only real work is WriteWorkSheet; the other members return fixed names, the
''' template file name, and format flags.
''' </summary>
Public Class ReportProjSubentrySumXML
    Inherits ReportBase

    Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub
    ''' <summary>
    ''' Fixed title for this report, as shown in its Return line.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "C02、分组工程报价组成表(按清单打印)"
        End Get
    End Property
    ''' <summary>
    ''' Name of the .cll template file used for this report.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "分组工程报价组成表(按清单).cll"
        End Get
    End Property
    ''' <summary>
    ''' Group name under which this report is listed with related reports.
    ''' </summary>
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "分组工程报价组成表及工程单价汇总表"
        End Get
    End Property
    ''' <summary>
    ''' Puts the resource text for "txt_SubentrySum" on the given control and always reports
    ''' success.
    ''' </summary>
    Public Overrides Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        ctl.Text = Resource.Items("txt_SubentrySum")
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the whole run finishes, and also when an error was caught and shown to the
    ''' user. An item with a negative fee sort makes it return True early, before any temp table is
    ''' built.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim sltStr As String
        Dim r As Boolean = True
        Dim PB As New frmReportPB
        ' The legacy "*=" operator makes ProjPrice an outer join, so items with no price row are
        ' kept with null FeeSortID and unit. ProjTableSort supplies smallorder, which comes first
        ' in the sort so the groups appear in their set order.
        Dim sql As String = " SELECT A.*,B.FeeSortID , [DBO].FUN_GetUnitPreNum(B.unit) unitnum,c.smallorder " & _
      "  FROM ProjTable A , ProjPrice B  ,ProjTableSort C  " & _
        "where a.PriceID*=B.priceID and c.sortid=a.sortid order by c.smallorder, A.sortId,A.Treecode "
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sql).Tables(0)
        Dim feenamesql As String
        Dim dtfeename, dtFeeMatch As DataTable
        ' Only fees marked isshow=1 become report columns. Each distinct name becomes one column,
        ' in the order the rows come back.
        feenamesql = "select distinct  Name  from dbo.ItemFetchFee  where isshow=1 "
        dtfeename = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, feenamesql).Tables(0)
        Dim sqlFeeMach As String
        ' Maps a displayed fee name (trueName) to a fixed column name (FixCol). Rows with an empty
        ' trueName are left out, so they can never match.
        sqlFeeMach = "select trueName,FixCol  from dbo.XMLFeeMatch  where trueName<>'' "
        dtFeeMatch = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, sqlFeeMach).Tables(0)
        sltStr = ""
        ' Joins the names with commas and splits them again to get the columns array. A fee name
        ' that contains a comma would therefore turn into two columns.
        For index As Integer = 0 To dtfeename.Rows.Count - 1
            sltStr = sltStr + dtfeename.Rows(index)(0) + ","
        Next
        ' Needs at least one visible fee name. With none, sltStr is empty and Substring(0, -1)
        ' throws, and this line is outside the Try.
        sltStr = sltStr.Substring(0, sltStr.Length - 1)
        Dim columns() As String = sltStr.Split(",")
        Dim nColumns As Integer = columns.Length + 4 - 1
        dt.Columns.Add(New DataColumn("RationCode", GetType(String)))
        ' Index of the first fee column. Fee column k sits at dataBeginIndex + k, and the last
        ' one, at dataBeginIndex + columns.Length - 1, holds the item total.
        Dim dataBeginIndex As Integer = dt.Columns.Count
        For i As Integer = 0 To columns.Length - 1
            Dim nFeeMatch() As DataRow = dtFeeMatch.Select(String.Format("trueName ='{0}'", columns(i)))
            If nFeeMatch.Length > 0 Then
                ' The DataTable column takes the FixCol name when a match exists. Otherwise it
                ' takes the fee name plus its index, for example "一类费1" when i is 1. The names
                ' only need to be unique here, because later steps copy values by position.
                dt.Columns.Add(nFeeMatch(0)("FixCol"), Type.GetType("System.Decimal"))
            Else
                dt.Columns.Add(columns(i) & i.ToString, Type.GetType("System.Decimal"))
            End If
        Next
        Dim rationSql As String
        ' Loads every price-to-ration link once, ordered by priceid. Each item then filters this
        ' table with RowFilter instead of querying again.
        rationSql = "select A.priceid,A.rationid,B.sort as FeesortId ,A.amount,B.unit as Deunit ,B.name as Dname,B.rationcode as decode ,'' as Iname ,0.00 as DAMOUNT ,'' as chapter ,'' as ContractCode,0.00 as IAmount,0.00 as Iprice ,'' as Iunit ,'' as Icode ,dbo.FUN_GetUnitPreNum(B.unit) as RationUnitPre from projPriceandration A , ProjRation B where A.rationid=B.rationid order by A.priceid"
        Dim dtRation As DataTable = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, rationSql).Tables(0)
        Dim bSucced As Boolean
        Dim code, Name As String
        Try
            PB.Show()
            PB.setPB(dt.Rows.Count, 0, Me.ReportName)
            For Each dr As DataRow In dt.Rows
                ' A True result from PBAdd ends the item loop early. Items not yet reached keep
                ' null fee columns, and the insert step later writes those as 0.
                If PB.PBAdd(1) Then
                    Exit For
                End If
                dr("RationCode") = ""
                Dim priceID As Integer = dr("priceid")
                ' Appending "" and using Val turns the null FeeSortID from the outer join into 0,
                ' so only an explicitly negative sort stops the report.
                Dim FeeSortID As Integer = Val(dr("FeesortId") & "")
                code = dr("Code")
                Name = dr("name")
                If FeeSortID < 0 Then
                    MessageBox.Show("清单项【" & dr("code") & "  " & dr("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ' Closes the progress form here because this Return skips the close at the end
                    ' of the method.
                    PB.Close()
                    PB = Nothing
                    Return True

                End If

                ' Unit prefix number from dbo.FUN_GetUnitPreNum. Every per-unit sum below is
                ' multiplied by the item amount and divided by this value. For example, a labor
                ' sum of 120, an amount of 50 and a divisor of 100 give 60.00.
                Dim nprenum As Double = Val(dr("unitNum") & "")
                ' Mode 1 of this procedure returns one row. Column 0 is the labor sum, and column
                ' 1 is a fee name (EquipmenSum) used later to find a row in dtmp2. The code
                ' expects that row to exist.
                Dim dtmp1 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & priceID & ",1").Tables(0)
                Dim LaborSum As Double = 0
                Dim MaterialSum As Double = 0
                If Not dtmp1.Rows(0)(0) Is DBNull.Value Then LaborSum = CType(dtmp1.Rows(0)(0), Double)
                Dim EquipmenSum As String = ""
                If Not dtmp1.Rows(0)(1) Is DBNull.Value Then EquipmenSum = dtmp1.Rows(0)(1)
                ' The last fee column always receives the item total, or 0 when the total is null
                ' or not positive. The column loop below stops one short of it, so this value is
                ' never overwritten.
                If Not dr("total") Is DBNull.Value AndAlso dr("total") > 0 Then
                    dr(columns.Length + dataBeginIndex - 1) = dr("total")
                Else
                    dr(columns.Length + dataBeginIndex - 1) = 0
                End If
                Dim nAmout As Decimal = dr("amount")
                ' Any failure while working on one item is passed to the outer handler, which
                ' names the item in its message.
                Try
                    ' Items with no price (priceID 0 after the outer join) skip all fee work. They
                    ' keep an empty RationCode, and only the last column is set.
                    If priceID > 0 Then
                        Dim sqlLabor As String
                        ' Query text from the resource table, filled with the price id and 2. It
                        ' is run later only for the "主要材料" and "甲供材料" columns, which read its
                        ' first and second result tables.
                        sqlLabor = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), priceID, 2)

                        '汇总工料机
                        Dim sqlRationCode As String

                        sqlRationCode = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & "{0}"
                        Dim dtRationCode As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(sqlRationCode, priceID)).Tables(0)
                        Dim strRationCode As String = ""
                        Dim strItemCode As String = ""
                        For Each nRow1 As DataRow In dtRationCode.Rows
                            strItemCode = Trim(nRow1(0))


                            ' Codes longer than two characters lose up to two leading non-digit
                            ' characters. For example, "YA0102" becomes "A0102" and then "0102",
                            ' while "12-3" stays unchanged. The second check does not recheck the
                            ' length, so "ABC" ends as "C".
                            If strItemCode.Length > 2 Then
                                If Left(strItemCode, 1) >= "0" And Left(strItemCode, 1) <= "9" Then
                                Else
                                    strItemCode = Right(strItemCode, strItemCode.Length - 1)
                                    If Left(strItemCode, 1) >= "0" And Left(strItemCode, 1) <= "9" Then
                                    Else
                                        strItemCode = Right(strItemCode, strItemCode.Length - 1)
                                    End If
                                End If
                            End If
                            ' Each code is added with a leading comma, and the comma before the
                            ' first code is removed after the loop. Codes "0102" and "0305" end up
                            ' as "0102,0305".
                            strRationCode = strRationCode & "," & strItemCode
                        Next
                        If strRationCode.StartsWith(",") Then
                            strRationCode = Right(strRationCode, strRationCode.Length - 1)
                        End If
                        dr("RationCode") = strRationCode

                        ' This filter stays on dtRation's default view until the next item
                        ' replaces it.
                        dtRation.DefaultView.RowFilter = String.Format("PriceId = {0}", priceID)
                        For i As Integer = 0 To dtRation.DefaultView.Count - 1
                            Dim rationid As Integer = dtRation.DefaultView.Item(i).Row("rationid")
                            '得到取费类，与清单项相关，根据工程项目级别，和项目所在的城市，子工程相关
                            Dim itemfee As ProjFee = ProjFee.GetProjFee(Me._item.Connection, FeeSortID)
                            Dim dtRationFee, dtRationFeeSum As DataTable
                            ' LoadRationFee fills dtRationFee and dtRationFeeSum through ByRef
                            ' parameters. Column 1 of dtRationFee is the key passed to TheValue
                            ' and TheBaseValue.
                            itemfee.LoadRationFee(priceID, rationid, dtRationFee, dtRationFeeSum)
                            itemfee.ResetConstValues()
                            itemfee.ComputeFee()
                            For ind As Integer = 0 To dtRationFee.Rows.Count - 1
                                ' Column 5 gets the computed value. Rows whose column 2 is "%"
                                ' also get their base value in column 3.
                                dtRationFee.Rows(ind)(5) = itemfee.TheValue(dtRationFee.Rows(ind)(1))
                                If "%".Equals(dtRationFee.Rows(ind)(2)) Then
                                    dtRationFee.Rows(ind)(3) = itemfee.TheBaseValue(dtRationFee.Rows(ind)(1))
                                End If
                            Next
                            Dim sqlInsert As String
                            Dim sqlXMLFee As String
                            sqlInsert = "insert into XMLNormsItem (  UnitProjectID, Priceid, RationID,treeid, NormItemID, Code, Name, Unit, Quantity,   Rate, Total, Remark, StandardCode, NormLibrary, FeeFileID, Sequence"
                            sqlXMLFee = ""
                            Dim nFeeMatch() As DataRow = dtFeeMatch.Select("Fixcol ='LaborRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set LaborRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If
                            nFeeMatch = dtFeeMatch.Select("Fixcol ='MaterialRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set MaterialRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If
                            nFeeMatch = dtFeeMatch.Select("Fixcol ='MachineRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set MachineRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If
                            nFeeMatch = dtFeeMatch.Select("Fixcol ='OtherRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set OtherRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If
                            nFeeMatch = dtFeeMatch.Select("Fixcol ='SiteRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set SiteRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If

                            nFeeMatch = dtFeeMatch.Select("Fixcol ='IndirectRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set IndirectRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If

                            nFeeMatch = dtFeeMatch.Select("Fixcol ='ProfitRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set ProfitRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If
                            nFeeMatch = dtFeeMatch.Select("Fixcol ='TaxRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set TaxRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If
                            nFeeMatch = dtFeeMatch.Select("Fixcol ='FixtrueRate'")
                            If nFeeMatch.Length > 0 Then
                                Dim nFeeName As Object = nFeeMatch(0)("trueName")
                                Dim nFeeValueRow() As DataRow = dtRationFee.Select(String.Format("Name ='{0}'", nFeeName))
                                If nFeeValueRow.Length > 0 Then
                                    sqlXMLFee = String.Format("UPDATE XMLNormsItem set FixtrueRate={0} where UnitProjectID={1} and Priceid={2} and RationID={3} and treeid ={4}", nFeeValueRow(0)("Price"), dr("sortid"), priceID, rationid, dr("treeid"))
                                End If
                            End If
                        Next
                        '得到取费类，与清单项相关，根据工程项目级别，和项目所在的城市，子工程相关
                        Dim fee As ProjFee = ProjFee.GetProjFee(Me._item.Connection, FeeSortID)
                        Dim dtmp2, dtmpSum As DataTable
                        fee.GetReportPriceFee(priceID, dtmp2, dtmpSum)

                        ' Starts at 1 and ends at columns.Length - 2. The first fee column is
                        ' never computed, and the last one already holds the total.
                        For i As Integer = 1 To columns.Length - 2
                            Dim dValue As Double = 0
                            If columns(i) = "一类费" Then
                                ' Each value is rounded with Format "0.00" and converted back to a
                                ' number, and negative results are clamped to 0.
                                dValue = Format(LaborSum * Convert.ToDouble(nAmout) / nprenum, "0.00")
                                If dValue < 0 Then
                                    dValue = 0
                                End If

                            ElseIf columns(i) = "二类费" Then


                                ' "三类费" is loaded only here, when it directly follows "二类费". In
                                ' that case the material sum is also taken out of this column. If
                                ' "三类费" appears without "二类费" before it, MaterialSum stays 0 for
                                ' its branch. The index i + 1 is at most columns.Length - 1, so it
                                ' stays in range.
                                If columns(i + 1) = "三类费" Then
                                    Dim dtmp3 As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "exec PR_Report_SumProjPriceOnePrice " & priceID & ",3").Tables(0)
                                    If Not dtmp3.Rows(0)(0) Is DBNull.Value Then MaterialSum = dtmp3.Rows(0)(0) & ""
                                    For Each dr2 As DataRow In dtmp2.Rows
                                        If dr2("name") = EquipmenSum Then
                                            ' Value is the matching fee total minus labor and
                                            ' material, both scaled. For example, with a total of
                                            ' 500, an amount of 2, a divisor of 1, labor of 100
                                            ' and material of 150, the result is 1000.00 - 500.00
                                            ' = 500.
                                            dValue = Format(dr2("total") * nAmout / nprenum, "0.00") - Format((LaborSum + MaterialSum) * Convert.ToDouble(nAmout) / nprenum, "0.00")
                                            If dValue < 0 Then
                                                dValue = 0
                                            End If
                                            Exit For
                                        End If
                                    Next
                                Else
                                    For Each dr2 As DataRow In dtmp2.Rows
                                        If dr2("name") = EquipmenSum Then
                                            ' Without a following "三类费" column, only labor is
                                            ' subtracted from the matched fee total.
                                            dValue = Format(dr2("total") * nAmout / nprenum, "0.00") - Format(LaborSum * Convert.ToDouble(nAmout) / nprenum, "0.00")
                                            If dValue < 0 Then
                                                dValue = 0
                                            End If
                                            Exit For
                                        End If
                                    Next
                                End If

                            ElseIf columns(i) = "三类费" Then
                                ' Uses the MaterialSum loaded in the "二类费" branch of this same
                                ' loop, so that column has to come first.
                                dValue = Format(MaterialSum * Convert.ToDouble(nAmout) / nprenum, "0.00")
                                If dValue < 0 Then
                                    dValue = 0
                                End If
                            ElseIf columns(i) = "主要材料" Then
                                ' Runs the resource query again on each use. "主要材料" reads table 0,
                                ' and "甲供材料" below reads table 1 of the same result.
                                Dim dtMaterial As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlLabor).Tables(0)
                                Dim dTmp As Decimal = 0

                                If dtMaterial.Rows.Count > 0 Then
                                    If Not dtMaterial.Rows(0)(0) Is DBNull.Value Then dTmp = dtMaterial.Rows(0)(0)

                                    '按比例计算材料价差
                                    dValue = Format(Convert.ToDouble(dTmp * nAmout) / nprenum, "0.00")
                                End If
                            ElseIf columns(i) = "甲供材料" Then
                                Dim dtMaterial As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlLabor).Tables(1)
                                Dim dTmp As Decimal = 0

                                If dtMaterial.Rows.Count > 0 Then
                                    If Not dtMaterial.Rows(0)(0) Is DBNull.Value Then dTmp = dtMaterial.Rows(0)(0)

                                    '按比例计算材料价差
                                    dValue = Format(Convert.ToDouble(dTmp * nAmout) / nprenum, "0.00")
                                End If
                            Else
                                ' Any other fee name takes the dtmp2 row with exactly that name.
                                ' If there is no match, the column stays 0.
                                For Each nRow As DataRow In dtmp2.Rows
                                    If nRow("name") = columns(i) Then
                                        dValue = Format(nRow("total") * nAmout / nprenum, "0.00")
                                        Exit For
                                    End If
                                Next

                            End If
                            ' Column i is written at i + dataBeginIndex, matching the column
                            ' layout built before the loop.
                            dr(i + dataBeginIndex) = dValue
                        Next
                    End If
                Catch ex As Exception
                    ' Rethrows unchanged, so the outer handler shows the code and name of the item
                    ' being processed.
                    Throw
                End Try
            Next
            '建立表结构，这个表不能用游标来填充，一定要一步一步的填充
            Dim strNewCols As String = "SELECT 0 as smallorder,0 as SortID,0 as TreeID,cast('' as varchar(100)) as TreeCode ,cast('' as varchar(500)) as code,cast('' as varchar(1000)) as Rationcode,cast('' as varchar(1000)) as name,cast('' as varchar(100)) as unit  ,cast(0 as decimal(18,2)) as amount,cast(0 as decimal(18,2)) as total, "
            For i As Integer = 1 To columns.Length - 1
                strNewCols = strNewCols & "cast (0 as decimal(18,4)) as [" & columns(i) & i.ToString & "] ,"
            Next
            strNewCols = strNewCols.Substring(0, strNewCols.Length - 1)
            strNewCols = strNewCols & "  into #T "
            Dim strClear As String = "Delete from #T"
            ' Removes leftover temp tables from an earlier run on the same session. The error
            ' raised when a table does not exist is ignored.
            Try
                SqlHelper.ExecuteNonQuery(Me._item.Connection, CommandType.Text, " drop table #T")
            Catch ex As Exception
            End Try
            Try
                SqlHelper.ExecuteNonQuery(Me._item.Connection, CommandType.Text, " drop table #TT")
            Catch ex As Exception
            End Try

            ' #T and #TT last only for the database session, so every statement from here on has
            ' to run on the same session.
            SqlHelper.ExecuteNonQuery(Me._item.Connection, CommandType.Text, strNewCols)
            ' Removes the single placeholder row that the SELECT ... INTO left behind.
            SqlHelper.ExecuteNonQuery(Me._item.Connection, CommandType.Text, strClear)
            Dim strInsert As String = "Insert into  #T (smallorder,SortID,TreeID,TreeCode,code,Rationcode,name,unit,amount,total,"
            For i As Integer = 1 To columns.Length - 1
                strInsert = strInsert & " [" & columns(i) & i.ToString & "] ,"
            Next
            strInsert = strInsert.Substring(0, strInsert.Length - 1)
            strInsert = strInsert + ") values ("
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim sqlrowDatas As String
                Try

                    ' Text values are quoted with single quotes doubled. Numbers are joined as
                    ' text directly.
                    sqlrowDatas = dt.Rows(i)("smallorder") & "," & dt.Rows(i)("SortID") & "," & dt.Rows(i)("treeid") & ",'" & Replace(dt.Rows(i)("treecode") & "", "'", "''") & "','" & Replace(dt.Rows(i)("code") & "", "'", "''") & "','" & Replace(dt.Rows(i)("rationcode") & "", "'", "''") & "','" & Replace(dt.Rows(i)("name") & "", "'", "''") & "','" & Replace(dt.Rows(i)("unit") & "", "'", "''") & "', " & dt.Rows(i)("amount") & "," & IIf(dt.Rows(i)("total") Is DBNull.Value, 0, dt.Rows(i)("total")) & ","
                    ' Copies fee columns 1 onward in order, matching the bracketed columns in
                    ' strInsert. Column 0 is not exported, and nulls are written as 0.
                    For index As Integer = dataBeginIndex + 1 To dt.Columns.Count - 1
                        If dt.Rows(i)(index) Is DBNull.Value Then
                            sqlrowDatas = sqlrowDatas & "0,"
                        Else
                            sqlrowDatas = sqlrowDatas & dt.Rows(i)(index) & ","
                        End If
                    Next
                    sqlrowDatas = sqlrowDatas.Substring(0, sqlrowDatas.Length - 1)
                Catch ex As Exception

                End Try
                sqlrowDatas = strInsert + sqlrowDatas + ")"
                Try
                    ' If a row's insert fails, that row is left out of #T and the loop moves on.
                    SqlHelper.ExecuteNonQuery(Me._item.Connection, CommandType.Text, sqlrowDatas)
                Catch ex As Exception

                End Try

            Next
            Dim StrSelt As String
            ' #TT is the copy that gets the rolled-up values. Sums are always read from #T, whose
            ' values do not change, so a parent's new total is never counted again in a parent
            ' above it.
            StrSelt = "SELECT * INTO #TT FROM #T"
            SqlHelper.ExecuteNonQuery(Me._item.Connection, CommandType.Text, StrSelt)
            Dim strUpdate As String = "UPDATE #T SET "
            Dim Strsel As String
            Strsel = "select * , dbo.FUN_GetIsNode(sortid,treecode) as isnode from #T"
            Dim DTT As DataTable = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, Strsel).Tables(0)
            Dim treeid As Integer
            Dim sortid As Integer
            Dim treecode As String
            Dim StrU As String
            Dim DTSum As DataTable
            Dim StrSQL As String
            For index As Integer = 0 To DTT.Rows.Count - 1
                ' For each flagged row, sums every row in the same sort whose treecode starts with
                ' its own, the row itself included. For example, "001" sums "001", "001001" and
                ' "001002".
                If DTT.Rows(index)("isnode") = True Then
                    treecode = DTT.Rows(index)("treecode")
                    treeid = DTT.Rows(index)("treeid")
                    sortid = DTT.Rows(index)("SortID")
                    StrSQL = " "
                    For i As Integer = 1 To columns.Length - 1
                        StrSQL = StrSQL & "SUM ( [" & columns(i) & i.ToString & "]) AS  [" & columns(i) & i.ToString & "],"
                    Next
                    StrSQL = "SELECT " & StrSQL.Substring(0, StrSQL.Length - 1)
                    StrSQL = StrSQL & " FROM #T WHERE  Sortid = " & sortid & " AND left(treecode,len('" & Replace(treecode, "'", "''") & "'))='" & Replace(treecode, "'", "''") & "'"
                    DTSum = SqlHelper.ExecuteDataset(Me._item.Connection, CommandType.Text, StrSQL).Tables(0)
                    StrU = ""
                    ' DTSum column i - 1 holds the sum for fee column i. Only columns 1 to
                    ' columns.Length - 2 are updated, so the last column (the total) keeps the
                    ' row's own value in #TT.
                    For i As Integer = 1 To columns.Length - 2
                        StrU = StrU & " [" & columns(i) & i.ToString & "] = " & DTSum.Rows(0)(i - 1) & ","
                    Next
                    StrU = "UPDATE #TT SET " & StrU.Substring(0, StrU.Length - 1) & " WHERE treeid= " & treeid
                    SqlHelper.ExecuteNonQuery(Me._item.Connection, CommandType.Text, StrU)
                End If
            Next

            ' Reads the rolled-up rows in report order, smallorder first, with each row's node
            ' flag.
            Dim strSelect As String = "SELECT * ,dbo.FUN_GetIsNode( sortid, treecode) as Node  FROM #TT Order by SmallOrder,  SortID,TreeCode"
            Dim dtDetail As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSelect).Tables(0)
            Dim strsel1 As String
            strsel1 = "insert into XMLBQItem (UnitProjectID,BQItemID,treecode,code,name,Feature,unit,Quantity,rate,total,ZYJSTKBM, Remark, IsPriceCeiling, TopUnitPrice, Sequence) select sortid,treeid,treecode,code,name,'',amount,price,total,itemcode,memo,0,0,0)  FROM #TT Order by SmallOrder,  SortID,TreeCode"
            Dim SqlDel As String
            SqlDel = "delete from dbo.XMLBQItem "

            Dim strUpdateFeeSQL As String
            For i As Integer = 0 To dtDetail.Rows.Count - 1
                strUpdateFeeSQL = ""
                If dtDetail.Columns.IndexOf("LaborRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.LaborRate =B.LaborRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                If dtDetail.Columns.IndexOf("MaterialRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.MaterialRate =B.MaterialRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                If dtDetail.Columns.IndexOf("MachineRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.MachineRate =B.MachineRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                If dtDetail.Columns.IndexOf("OtherRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.OtherRate =B.OtherRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                If dtDetail.Columns.IndexOf("SiteRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.SiteRate =B.SiteRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                If dtDetail.Columns.IndexOf("IndirectRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.IndirectRate =B.IndirectRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                If dtDetail.Columns.IndexOf("ProfitRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.ProfitRate =B.ProfitRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                If dtDetail.Columns.IndexOf("TaxRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.TaxRate =B.TaxRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                If dtDetail.Columns.IndexOf("FixtrueRate") > 0 Then
                    strUpdateFeeSQL = "UPDATE A set A.FixtrueRate =B.FixtrueRate from XMLBQItem A, #TT B where A.UnitProjectID=B.sortid and A.BQItemID=B.treeid "
                End If

                Dim UpdateSql As String

                UpdateSql = "Update XMLBQItem set Sequence ={0} where UnitProjectID={1} and BQItemID={2}"
                UpdateSql = String.Format(UpdateSql, i, dtDetail.Rows(i)("sortid"), dtDetail.Rows(i)("treeid"))

            Next
            bSucced = True
        Catch ex As Exception
            ' code and Name still hold the last item the loop reached, so the message points at
            ' that item even when the error comes from the temp-table stage.
            MessageBox.Show("报表生成过程中出现了错误,清单位置： 编号" + code + " 名称" + Name + " ,请检查后重新运行！ 详细信息如下：" + ex.Message, "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Information)
            bSucced = True
        Finally
        End Try
        ' Closes the progress form on both the success path and the caught-error path.
        PB.Close()
        PB = Nothing
        Return bSucced
    End Function

    ''' <summary>
    ''' Always True, so the caller asks for formatting. SetReportFormat below does nothing and
    ''' reports success.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Return True
    End Function
End Class
