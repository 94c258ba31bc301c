' Builds a unit-price analysis report into a Cell worksheet, giving each bill item (price)
' returned by the PR_Report_ProjPrice procedure its own block of pages, with a list of main
' materials at its foot. WriteWorkSheet reads the "@"-separated option string that SetReportFormat
' edits and saves, and asks the user for a sort and for main-material settings. For each price it
' copies a template page, fills that page's header and footer through the ReportCommon_Temp
' helpers and ReportFillHeadBottonOther, then writes ration, fee and material lines with
' FillCellData. The private InsertCopy appends a new page whenever the current row runs past a
' page's body area, and it keeps iPageCount in step, which all the row arithmetic depends on. The
' shared strZC-style fields and the dtMemo cache carry state between these methods, and at the end
' the template page at the top is deleted once at least one page was added.
Imports WaterCost.Module
Imports WaterCost.Report
Imports AxCELL50Lib

Public Class ReportProjPrice_JCMX001
    Inherits ReportBase
    ''' <summary>
    ''' Heading text typed into the main-material dialog; it is written above the main-material list
    ''' of every price.
    ''' </summary>
    Private mainMaterialMemo As String

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' Also passed to the progress form as its caption through setPB.
            Return "B04-05、价差明细(表尾增加主材)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            ' Cell template whose first page is copied as the starting page of each price.
            Return "单价分析表(人材机价差).cll"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
    ''' <summary>
    ''' Cache of every ration detail memo, loaded by FillCellData the first time a "memo" column is
    ''' filled; WriteWorkSheet sets it to Nothing at its start so each run queries again.
    ''' </summary>
    Dim dtMemo As DataTable
    ''' <summary>
    ''' Returns True on every normal exit, including the early stop on a bad fee type; an error
    ''' inside the main loop is reported in a message box and the sheet is still paged afterwards.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim strMemo As String = ""
        Dim i, j As Integer
        Dim drRow As DataRow

        Dim strArr() As String
        Dim SeqType As Integer
        Dim GljDetail As Integer
        Dim iPageCount As Integer
        Dim RowPageCount As Integer
        Dim RowTextCount As Integer
        Dim RowBegin As Integer
        Dim ColCount As Integer
        Dim strFiled() As String
        Dim intArr() As Integer
        Dim selSheet As Integer
        Dim t_i As Integer
        Dim dtRation, dtGLJFee, dtMainMaterialFee As DataTable
        Dim setp As SetPage

        Dim ShowAllRation As Boolean
        Dim ShowAmount As Boolean
        Dim MergeSort As Boolean
        Dim ShowPrice As Boolean
        Dim ShowTitle As Boolean
        Dim ShowFeeBase As Boolean


        ' These defaults stay in force for any field the option string fails to supply.
        t_i = 0

        ShowAllRation = False
        ShowAmount = True
        ShowPrice = False
        MergeSort = False
        ShowTitle = True
        ShowFeeBase = True
        dtMemo = Nothing
        Dim splitGljCode As Integer

        ' Option fields split on "@": 0 selects t_i, 1 ShowAllRation, 2 the numbering style
        ' SeqType, 3 the space-separated labels for style 50, 4 GljDetail, 5 "1" to move "%"
        ' prices into amount, 6 ShowPrice and 7 MergeSort; 8 and 9 are read only when there are at
        ' least ten fields. Any exception, such as too few fields, is swallowed and keeps whatever
        ' was parsed before it.
        Dim str As String = LoadOption()
        Try
            Dim var() As String = str.Split("@")
            If var(0) = "1" Then t_i = 1

            If var(1) = "1" Then ShowAllRation = True

            ' Int throws on non-numeric text, which ends parsing here through the empty Catch.
            SeqType = Int(var(2))

            If var(2) = "50" Then
                strArr = var(3).Split(" ")
            End If

            GljDetail = Int(var(4))
            If var(5) = "1" Then
                ShowAmount = False
            End If
            If var(6) = "1" Then ShowPrice = True
            If var(7) = "1" Then MergeSort = True
            If var.Length >= 10 Then
                If var(8) = "1" Then
                    ShowTitle = True
                Else
                    ShowTitle = False
                End If
                If var(9) = "1" Then
                    ShowFeeBase = True
                Else
                    ShowFeeBase = False
                End If
            End If
        Catch ex As Exception
        End Try
        Dim SortId As Integer
        ' Batch creation shows no dialog, so sort 0 is used and splitGljCode keeps its default of
        ' 0.
        If ReportIsBatchCreate Then

            SortId = 0
        Else
            Dim frm As New frmTableSortSel()
            With frm
                .SQLCON = _item.Connection
                .ShowDialog()
                ' The dialog's lX and iD become the second and third arguments of the stored
                ' procedure.
                SortId = .lX
                splitGljCode = .iD
            End With
            frm.Close()
        End If


        Dim sqlR As String = " exec PR_Report_ProjPrice  " & t_i & ", " & SortId & "," & splitGljCode & " "

        Dim dReport_ As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlR).Tables(0)

        ' Filled for each row inside the main loop from ProjTableSort.
        dReport_.Columns.Add(New DataColumn("SortName", GetType(String)))
        dReport_.Columns.Add(New DataColumn("SortCode", GetType(String)))

        ' Whole catalogue of main materials, where Price falls back to price when limitprice is 0;
        ' Amount and total start at zero and get values only when merged with a price's used
        ' materials.
        Dim dtMainMaterial As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "select Materialcode as code ,Name,Unit, case limitprice when 0 then price else  limitprice end as Price,0.0000 as AMount,0.0000 as total,Memo from pricematerial where isMainMaterial=1 order by Memo").Tables(0)

        Dim frmr As New frmReportPB
        frmr.Show()

        Dim iDeno As Integer = 1


        Dim dtFeeType As DataTable

        ' Fee definitions; each ration line later finds its own by treeid to read the calbase
        ' formula.
        dtFeeType = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)

        Dim dtItem As DataRow
        ' ItemSetup must hold at least one row, and this lookup sits outside the Try below.
        dtItem = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        Try
            With cell
                selSheet = beginSheetIndex
                ' Reads the template layout: rows per page, body rows, column count, first body
                ' row, and each column's bracketed field name (such as "[TOTAL]") with its digit
                ' setting.
                ReportCommon_Temp.ReportGetTableProperty(cell, selSheet, RowPageCount, RowTextCount, ColCount, RowBegin, strFiled, intArr, True)
                ReportCommon_Temp.ReportSetcolumNumdig(_item, cell, selSheet, strFiled, RowBegin, RowTextCount, ColCount)
                frmr.setPB(dReport_.Rows.Count, 0, ReportName)
                Dim MainMaterialREC As Boolean = True
                Dim arySum As New ArrayList
                Dim isNewPriceSum As Boolean = True
                mainMaterialMemo = ""
                ' Defaults to the column count when no [TOTAL] field exists; the search strips
                ' brackets and ignores case.
                Dim FieldFormat As Integer = .GetCols(selSheet)

                For i = 0 To strFiled.Length - 1
                    If Not strFiled(i) Is Nothing Then
                        If strFiled(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                            FieldFormat = i
                            Exit For
                        End If

                    End If
                Next
                Dim FieldPrice As Integer = .GetCols(selSheet)
                For i = 0 To strFiled.Length - 1
                    If Not strFiled(i) Is Nothing Then
                        If strFiled(i).Replace("[", "").Replace("]", "").ToUpper.Equals("PRICE") Then
                            FieldPrice = i
                            Exit For
                        End If

                    End If
                Next


                '-----------------------最后一行，生成主材----------------------------
                Dim MainMaterialTotal As Boolean = False
                ' TextBox1 gives the heading, CheckBox1 keeps main-material prices, CkbOtherRow
                ' numbers the rows and merges memos, and CkbOnlyUsed lists only the materials this
                ' price uses.
                Dim frpriceZC As New frmPriceZCSetup()
                frpriceZC.ShowDialog()
                mainMaterialMemo = frpriceZC.TextBox1.Text
                Dim showduihao As Boolean = frpriceZC.CheckBox1.Checked
                MainMaterialTotal = frpriceZC.CkbOtherRow.Checked
                MainMaterialREC = frpriceZC.CkbOnlyUsed.Checked
                Dim showDetailDes As Boolean = frpriceZC.CheckMemo.Checked
                frpriceZC.Close()
                For Each drRow In dReport_.Rows


                    Dim shunxu As Double = 1
                    Try
                        shunxu = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(" select dbo.FUN_GetUnitPreNum('{0}'),dbo.FUN_GetUnitPreNum('{1}') , dbo.FUN_GetUnitMain('{1}')", drRow("Deunit"), drRow("unit"))).Tables(0).Rows(0)(0)
                    Catch ex As Exception

                    End Try

                    ' When PBAdd returns True the loop stops, and the pages built so far are still
                    ' paged and cleaned up below.
                    If frmr.PBAdd(1) Then
                        Exit For
                    End If

                    Dim realPriceId As Integer = drRow("priceid")
                    Dim mainSortname As String = ""
                    Dim mainsortcode As String = ""

                    Dim sortIdValue As Object = drRow("SortID")
                    ' top 1 yields zero or one row; with none, the sort name and code are written
                    ' as empty text.
                    Dim sqlSort As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & CInt(sortIdValue) & "  order by B.sortid ", realPriceId)
                    Dim dtSort As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlSort).Tables(0)
                    If dtSort.Rows.Count = 1 Then
                        mainSortname = dtSort.Rows(0)("SortName")
                        mainsortcode = dtSort.Rows(0)("SortCode")
                    End If
                    drRow("SortName") = mainSortname
                    drRow("SortCode") = mainsortcode


                    ' With t_i = 0 only the first row of each PriceID gets a page block and later
                    ' rows with the same PriceID are skipped; any other t_i gives every row its
                    ' own block.
                    If t_i = 0 Then
                        If arySum.Contains(realPriceId) Then
                            isNewPriceSum = False
                        Else
                            arySum.Add(realPriceId)
                            isNewPriceSum = True
                        End If

                    Else
                        isNewPriceSum = True
                    End If

                    Dim FetchNumIndex As Integer
                    If isNewPriceSum Then
                        FetchNumIndex = 0
                        Dim feetypeb As Integer

                        feetypeb = drRow("FeesortId")
                        ' A negative FeesortId means no valid fee method: the user is warned and
                        ' the method returns True at once, skipping the final paging and template
                        ' removal.
                        If feetypeb < 0 Then
                            MessageBox.Show("清单项【" & drRow("code") & "  " & drRow("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            frmr.Close()
                            frmr = Nothing
                            Return True
                        End If

                        ' Table 3 of this resource query supplies the material lines printed under
                        ' fee lines whose formula holds "{价差}".
                        sqlR = String.Format(Resource.Items("Report_ProjPrice_SumMaterialOld_Allmaterial"), realPriceId, 1)
                        Dim ds_R As Object = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlR)
                        Dim dtMaterial1 As DataTable = ds_R.Tables(3)

                        ' Reset for each price, so the {主材}, {业主供材} and unit placeholders in
                        ' ReportFillHeadBottonOther are replaced with empty text.
                        strZC = ""
                        strZcUnit = ""
                        strYZGC = ""
                        strYzgcUnit = ""

                        Dim dePrice As Integer = Val(drRow("DEunit") & " ")
                        If dePrice = 0 Then dePrice = 1
                        ' GetReportPriceFee fills the ration lines, their fee detail rows and the
                        ' main-material fee rows of this price into the three tables declared
                        ' above.
                        Dim priceFee As ProjFee = ProjFee.GetProjFee(_item.Connection, feetypeb)
                        priceFee.GetReportPriceFee(realPriceId, dtRation, dtGLJFee, dtMainMaterialFee)

                        ' Same argument layout as the private InsertCopy, where a row of -1 forces
                        ' a new page and True copies it from the template page.
                        ReportCommon_Temp.InsertCopy(cell, selSheet, iPageCount, -1, RowPageCount, RowTextCount, RowBegin, ColCount, True)

                        ' With RowPageCount 30, RowBegin 5, RowTextCount 20 and iPageCount 2, the
                        ' header range is rows 61 to 65 and the footer range rows 85 to 90.
                        ReportCommon_Temp.ReportFillHeadBotton_20121119(_item, cell, selSheet, drRow, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowBegin, iPageCount * RowPageCount + RowBegin + RowTextCount, (iPageCount + 1) * RowPageCount, t_i)
                        ReportFillHeadBottonOther(_item, cell, selSheet, drRow, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowBegin, iPageCount * RowPageCount + RowBegin + RowTextCount, (iPageCount + 1) * RowPageCount)
                        ReportCommon_Temp.ReportFillHeadBotton(_item, cell, selSheet, drRow, iPageCount * RowPageCount + 1, iPageCount * RowPageCount + RowBegin, iPageCount * RowPageCount + RowBegin + RowTextCount, (iPageCount + 1) * RowPageCount, dtItem)
                        ' sp is the next row to write: it starts at the first body row of the
                        ' current page and moves down one row per printed line.
                        Dim sp As Integer = iPageCount * RowPageCount + RowBegin
                        .ClearArea(1, sp, ColCount, sp + RowTextCount - 1, selSheet, 1)
                        Dim dr As DataRow


                        For Each dr In dtRation.Rows
                            ' Moves a "%" line's rate into amount; a price of 5 becomes amount 5
                            ' and price 0.
                            If Not ShowAmount Then
                                If (dr("unit") = "%" And dr("price") IsNot DBNull.Value) Then
                                    dr("amount") = dr("price")
                                    dr("price") = 0
                                End If
                            End If
                            If ShowPrice Then
                                ' Swaps amount and price of "%" lines; with option 5 also set,
                                ' price 5 and amount 3 end as price 5 and amount 0.
                                If (dr("unit") = "%" And dr("price") IsNot DBNull.Value) Then
                                    Dim v As Object
                                    v = dr("amount")
                                    dr("amount") = dr("price")
                                    dr("price") = v
                                End If
                            End If
                            ' Type code of the line; "16" lines print no row of their own, and
                            ' their UserCode text, split on spaces, is handed out in order to the
                            ' detail rows written below them.
                            Dim strGlj As String = priceFee.GetFormulaType(dr(2))
                            If strGlj <> "16" Then
                                ReportCommon_Temp.InsertCopy(cell, selSheet, iPageCount, sp, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                ReportCommon_Temp.FillCellData(cell, selSheet, dr, sp, ColCount, strFiled, intArr)
                                sp = sp + 1
                            End If
                            Dim strUserCodeText() As String = Nothing
                            If strGlj = "16" Then
                                strUserCodeText = CStr(dr("UserCode")).Split(" ")
                            End If
                            Dim dvFeetype As DataView = dtFeeType.DefaultView
                            ' dvFeetype(0) needs a matching fee row; without one the exception
                            ' reaches the outer Catch and ends the report with a message.
                            dvFeetype.RowFilter = "treeid=" & dr(0)
                            ' The Replace-and-compare tests whether calbase contains the "{价差}"
                            ' marker.
                            If Replace(dvFeetype(0).Row("calbase"), "{价差}", "") <> dvFeetype(0).Row("calbase") Then
                                ' Reading back the TOTAL cell of the line just written and turning
                                ' on zero hiding makes a zero total show blank.
                                Dim FeeTotal As Decimal = .GetCellDouble(FieldFormat, sp - 1, selSheet)
                                .SetCellDouble(FieldFormat, sp - 1, selSheet, FeeTotal)
                                .SetCellHideZero(FieldFormat, sp - 1, selSheet, 1)
                                FetchNumIndex = 0

                                If GljDetail = 1 Then
                                    If strGlj <> "" Then
                                        ' strGlj serves as an IN list, so it must be a
                                        ' comma-separated list of GljSort values.
                                        dtGLJFee.DefaultView.RowFilter = "GljSort in (" & strGlj & ")"
                                        For i = 0 To dtGLJFee.DefaultView.Count - 1

                                            If strGlj = "16" Then
                                                If i < strUserCodeText.Length Then
                                                    dtGLJFee.DefaultView(i).Row("UserCode") = strUserCodeText(i)
                                                End If
                                                ReportCommon_Temp.InsertCopy(cell, selSheet, iPageCount, sp, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                                FillCellData(cell, selSheet, dtGLJFee.DefaultView(i).Row, sp, ColCount, strFiled, intArr, realPriceId)
                                                sp = sp + 1
                                            End If
                                        Next
                                    End If
                                End If
                                If GljDetail <> 1 Then
                                    If Not MergeSort Then FetchNumIndex = 0
                                    ' Every row of dtMaterial1 is printed under this fee line;
                                    ' column 1 gets a label unless the line type is "16".
                                    For i = 0 To dtMaterial1.Rows.Count - 1
                                        InsertCopy(cell, selSheet, iPageCount, sp, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                        FillCellData(cell, selSheet, dtMaterial1.Rows(i), sp, ColCount, strFiled, intArr, realPriceId)
                                        If Not strGlj = "16" Then
                                            FetchNumIndex = FetchNumIndex + 1
                                            ' Label styles: 10 keeps what FillCellData wrote, 20
                                            ' gives "1", 30 "(1)", 40 "1)" and 50 the next user
                                            ' token.
                                            Select Case SeqType
                                                Case 10
                                                Case 20
                                                    strMemo = (FetchNumIndex).ToString

                                                    cell.SetCellString(1, sp, selSheet, strMemo)
                                                Case 30
                                                    strMemo = "(" & (FetchNumIndex).ToString & ")"
                                                    cell.SetCellString(1, sp, selSheet, strMemo)
                                                Case 40
                                                    strMemo = (FetchNumIndex).ToString & ")"
                                                    cell.SetCellString(1, sp, selSheet, strMemo)
                                                Case 50
                                                    ' When lines outnumber tokens, strMemo keeps its
                                                    ' last value, so with tokens a and b the third line
                                                    ' is labelled b again.
                                                    If UBound(strArr, 1) >= FetchNumIndex - 1 Then
                                                        strMemo = strArr(FetchNumIndex - 1)
                                                    End If
                                                    cell.SetCellString(1, sp, selSheet, strMemo)
                                            End Select
                                        End If
                                        sp = sp + 1
                                    Next
                                End If

                            ElseIf Replace(dvFeetype(0).Row("calbase"), "{甲供材料原价}", "") <> dvFeetype(0).Row("calbase") Then
                                Dim FeeTotal As Decimal = .GetCellDouble(FieldFormat, sp - 1, selSheet)
                                .SetCellDouble(FieldFormat, sp - 1, selSheet, FeeTotal)
                                .SetCellHideZero(FieldFormat, sp - 1, selSheet, 1)
                                ' The fee line's own label decides how its materials are numbered.
                                Dim srcGljv As String = .GetCellString(1, sp - 1, selSheet)


                                ' A trailing "." or "*" is removed from the printed label but kept
                                ' in srcGljv for the numbering below.
                                If srcGljv.EndsWith(".") Then
                                    .SetCellString(1, sp - 1, selSheet, srcGljv.Substring(0, srcGljv.Length - 1))
                                End If
                                If srcGljv.EndsWith("*") Then
                                    .SetCellString(1, sp - 1, selSheet, srcGljv.Replace("*", ""))
                                End If
                                FetchNumIndex = 0
                                If Not dtMainMaterialFee Is Nothing Then
                                    If dtMainMaterialFee.Rows.Count >= 1 Then
                                        If GljDetail = 1 Then
                                            If strGlj <> "" Then
                                                For i = 0 To dtMainMaterialFee.Rows.Count - 1
                                                    ReportCommon_Temp.InsertCopy(cell, selSheet, iPageCount, sp, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                                    FillCellData(cell, selSheet, dtMainMaterialFee.Rows(i), sp, ColCount, strFiled, intArr, realPriceId)
                                                    sp = sp + 1
                                                Next
                                            End If
                                        End If
                                        If GljDetail <> 1 Then
                                            If Not MergeSort Then FetchNumIndex = 0
                                            For i = 0 To dtMainMaterialFee.Rows.Count - 1
                                                InsertCopy(cell, selSheet, iPageCount, sp, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                                FillCellData(cell, selSheet, dtMainMaterialFee.Rows(i), sp, ColCount, strFiled, intArr, realPriceId)
                                                If Not strGlj = "16" Then
                                                    FetchNumIndex = FetchNumIndex + 1
                                                    ' Here style 10 prints the material's code when it
                                                    ' is not empty.
                                                    If SeqType = 10 Then
                                                        If dtMainMaterialFee.Rows(i).Item("code") <> "" Then
                                                            cell.SetCellString(1, sp, selSheet, dtMainMaterialFee.Rows(i).Item("code"))
                                                        End If
                                                    ElseIf SeqType = 20 Then
                                                        strMemo = (FetchNumIndex).ToString

                                                        cell.SetCellString(1, sp, selSheet, strMemo)
                                                    ElseIf SeqType = 30 Then
                                                        strMemo = "(" & (FetchNumIndex).ToString & ")"
                                                        cell.SetCellString(1, sp, selSheet, strMemo)
                                                    ElseIf SeqType = 40 Then
                                                        strMemo = (FetchNumIndex).ToString & ")"
                                                        cell.SetCellString(1, sp, selSheet, strMemo)
                                                    ElseIf SeqType = 50 Then
                                                        If UBound(strArr, 1) >= FetchNumIndex - 1 Then
                                                            strMemo = strArr(FetchNumIndex - 1)
                                                        End If
                                                        cell.SetCellString(1, sp, selSheet, strMemo)
                                                    End If
                                                    ' These override the style label: a fee label "3."
                                                    ' numbers its materials "3.1", "3.2", while a label
                                                    ' ending in "*" numbers them 1, 2.
                                                    If srcGljv.EndsWith(".") Then
                                                        strMemo = srcGljv & (FetchNumIndex).ToString
                                                        cell.SetCellString(1, sp, selSheet, strMemo)
                                                    End If
                                                    If srcGljv.EndsWith("*") Then
                                                        strMemo = (FetchNumIndex).ToString
                                                        cell.SetCellString(1, sp, selSheet, strMemo)
                                                    End If
                                                End If
                                                sp = sp + 1
                                            Next
                                        End If
                                    End If
                                End If
                            Else

                                If strGlj <> "" Then
                                    dtGLJFee.DefaultView.RowFilter = "GljSort in (" & strGlj & ")"

                                    ' Numbering carries on from earlier lines only when MergeSort
                                    ' is on and strGlj is "32"; otherwise it restarts at 1.
                                    If strGlj <> "32" Then FetchNumIndex = 0
                                    If Not MergeSort Then FetchNumIndex = 0
                                    For i = 0 To dtGLJFee.DefaultView.Count - 1
                                        ' Changes the underlying dtGLJFee row, so a "%" line shows
                                        ' zero price and amount with unit 元 wherever that row is
                                        ' used later.
                                        If ShowAllRation AndAlso dtGLJFee.DefaultView(i).Row("unit") = "%" Then
                                            dtGLJFee.DefaultView(i).Row("price") = 0
                                            dtGLJFee.DefaultView(i).Row("amount") = 0
                                            dtGLJFee.DefaultView(i).Row("unit") = "元"
                                        End If

                                        If strGlj = "16" Then
                                            If i < strUserCodeText.Length Then
                                                dtGLJFee.DefaultView(i).Row("UserCode") = strUserCodeText(i)

                                            End If
                                        End If
                                        InsertCopy(cell, selSheet, iPageCount, sp, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                                        FillCellData(cell, selSheet, dtGLJFee.DefaultView(i).Row, sp, ColCount, strFiled, intArr, realPriceId)
                                        If Not strGlj = "16" Then
                                            FetchNumIndex = FetchNumIndex + 1
                                            Select Case SeqType
                                                Case 10
                                                Case 20
                                                    strMemo = (FetchNumIndex).ToString
                                                    cell.SetCellString(1, sp, selSheet, strMemo)

                                                Case 30
                                                    strMemo = "(" & (FetchNumIndex).ToString & ")"
                                                    cell.SetCellString(1, sp, selSheet, strMemo)
                                                Case 40
                                                    strMemo = (FetchNumIndex).ToString & ")"
                                                    cell.SetCellString(1, sp, selSheet, strMemo)
                                                Case 50

                                                    If UBound(strArr, 1) >= FetchNumIndex - 1 Then
                                                        strMemo = strArr(FetchNumIndex - 1)
                                                    End If
                                                    cell.SetCellString(1, sp, selSheet, strMemo)

                                            End Select

                                        End If

                                        sp = sp + 1
                                    Next
                                End If
                            End If


                        Next

                        '------------------重新生成主材表
                        sqlR = String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), realPriceId, 1)
                        Dim dtMaterialonly As DataTable

                        ' Main materials actually used by this price.
                        dtMaterialonly = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlR).Tables(0)
                        Dim dtSumMa As DataTable
                        dtSumMa = dtMainMaterial.Copy
                        Dim dtResultMa As DataTable = dtMaterialonly

                        ' With CkbOnlyUsed off, every catalogue main material is listed and rows
                        ' are matched by Name to copy amount, price, total and unit; unmatched
                        ' ones keep zero amount and the catalogue price, and a repeated name takes
                        ' the last match.
                        If Not MainMaterialREC Then
                            For i = 0 To dtSumMa.Rows.Count - 1
                                For j = 0 To dtMaterialonly.Rows.Count - 1
                                    If dtMaterialonly.Rows(j).Item("Name") = dtSumMa.Rows(i).Item("Name") Then

                                        dtSumMa.Rows(i).Item("Amount") = dtMaterialonly.Rows(j).Item("Amount")

                                        dtSumMa.Rows(i).Item("Price") = dtMaterialonly.Rows(j).Item("Price")

                                        dtSumMa.Rows(i).Item("total") = dtMaterialonly.Rows(j).Item("total")

                                        dtSumMa.Rows(i).Item("unit") = dtMaterialonly.Rows(j).Item("unit")

                                    End If
                                Next
                            Next
                            dtResultMa = dtSumMa
                        End If


                        ' The heading row spans columns 1 and 2 and is written only when there is
                        ' at least one material.
                        If dtResultMa.Rows.Count > 0 Then
                            ReportCommon.InsertCopy(cell, selSheet, iPageCount, sp, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                            .MergeCells(1, sp, 2, sp)
                            .SetCellString(1, sp, 0, mainMaterialMemo)
                            sp = sp + 1
                        End If

                        FetchNumIndex = 0
                        For i = 0 To dtResultMa.Rows.Count - 1

                            Dim memoColumn As String = dtResultMa.Rows(i)("Memo") & ""
                            ' Removes the markers "[01]" through "[15]" before printing, so "[03]"
                            ' followed by text prints only the text.
                            memoColumn = memoColumn.Replace("[01]", "").Replace("[02]", "").Replace("[03]", "").Replace("[04]", "").Replace("[05]", "").Replace("[06]", "").Replace("[07]", "").Replace("[08]", "").Replace("[09]", "").Replace("[10]", "").Replace("[11]", "").Replace("[12]", "").Replace("[13]", "").Replace("[14]", "").Replace("[15]", "")
                            dtResultMa.Rows(i)("Memo") = memoColumn
                            ' With CheckBox1 off, price and total are zeroed, and FillCellData
                            ' leaves zero numbers blank.
                            If Not showduihao Then
                                dtResultMa.Rows(i)("price") = 0
                                dtResultMa.Rows(i)("total") = 0
                            End If

                            InsertCopy(cell, selSheet, iPageCount, sp, RowPageCount, RowTextCount, RowBegin, ColCount, False)
                            FillCellData(cell, selSheet, dtResultMa.Rows(i), sp, ColCount, strFiled, intArr, realPriceId)
                            ' Numbers the material rows from 1; when prices are hidden, columns 5
                            ' to 7 are merged to hold the memo instead.
                            If MainMaterialTotal Then
                                .SetCellString(1, sp, 0, 1 + i)


                                If Not showduihao Then
                                    .MergeCells(5, sp, 7, sp)
                                    .SetCellString(5, sp, 0, dtResultMa.Rows(i)("Memo") & "")
                                    .SetCellAlign(5, sp, 0, 33)
                                End If
                            End If
                            FetchNumIndex = FetchNumIndex + 1
                            sp = sp + 1
                        Next

                        ' Extends the same 5-to-7 merge over the page's remaining body rows so the
                        ' empty rows match the filled ones.
                        For i = sp To iPageCount * RowPageCount + RowTextCount + RowBegin - 1
                            If MainMaterialTotal And Not showduihao Then
                                .MergeCells(5, i, 7, i)
                            End If
                        Next
                        sp = sp + 1

                    End If

                Next

            End With
        Catch ex As Exception
            ' drRow is the report row that was being processed when the error was raised.
            MessageBox.Show("单价生成错误，错误位置在清单项【" & drRow("code") & "  " & drRow("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        setp = New SetPage
        ' Page setup uses the final page count left by the InsertCopy calls.
        setp.setP(cell, iPageCount, RowPageCount)
        ' Deletes rows 1 to RowPageCount, the template page that each price copied, once at least
        ' one page was appended.
        If iPageCount > 0 Then
            cell.DeleteRow(1, RowPageCount, 0)
        End If

        WriteWorkSheet = True
        frmr.Close()
        frmr = Nothing

    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Loads the saved option string into frmReportProjPrice1, lets the user edit it, and saves the
    ''' form's St string; field positions match those WriteWorkSheet parses.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        '取出string    过录入的值
        Dim strValue As String
        Dim iOK As Integer

        Try
            strValue = LoadOption()
        Catch ex As Exception
        End Try
        Dim frm As New frmReportProjPrice1
        With frm
            ' When LoadOption fails, strValue stays Nothing and the form opens with its own
            ' defaults.
            If Not strValue Is Nothing Then
                Try
                    Dim var() As String = strValue.Split("@")
                    If var(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    ' Only "1" ticks a box here; any other value leaves the control at its default
                    ' rather than clearing it.
                    If var(1) = "1" Then
                        .CheckBoxGlj.Checked = True

                    End If
                    If var(2) = "10" Then
                        .btn1.Checked = True

                    ElseIf var(2) = "20" Then
                        .btn2.Checked = True

                    ElseIf var(2) = "30" Then
                        .btn3.Checked = True

                    ElseIf var(2) = "40" Then
                        .btn4.Checked = True

                    ElseIf var(2) = "50" Then
                        .btn5.Checked = True

                        ' The label text is restored only for style 50.
                        .TextBoxSplit.Text = var(3)

                    End If
                    If var(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If var(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If var(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If
                    If var(7) = "1" Then
                        .CheckBoxContinues.Checked = True

                    End If

                    ' Like WriteWorkSheet, fields 8 and 9 are read only when at least ten fields
                    ' exist.
                    If var.Length >= 10 Then
                        If var(8) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If var(9) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If

            .ShowDialog()


            ' iOK is never assigned and so holds 0; the option is saved when St is Nothing or
            ' differs from 0, and otherwise the function returns the default False.
            If .St Is Nothing OrElse (Not .St.Equals(iOK)) Then
                SaveOption(.St)
                Return True
            End If
        End With
    End Function


    ''' <summary>
    ''' Starts a new page when curRow has run past the current page's body, or when curRow is -1; it
    ''' updates iPageCount and curRow by reference so the caller's sp follows.
    ''' </summary>
    Private Function InsertCopy(ByVal cell As AxCell, ByVal curSheet As Integer, _
   ByRef iPageCount As Integer, ByRef curRow As Integer, _
   ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, _
   ByVal RowBegin As Integer, _
   ByVal ColCount As Integer, _
   ByVal newPrice As Boolean)
        Try

            With cell
                '如果当前行超过页尾的行，说明需要换页了
                If curRow > (iPageCount * RowPageCount + RowBegin + RowTextCount - 1) Or curRow = -1 Then

                    ' True copies the template page; False copies the current page, whose header
                    ' and footer were already filled for this price, so continuation pages repeat
                    ' them.
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount)
                    Else
                        .CopyRange(1, iPageCount * RowPageCount + 1, ColCount, (iPageCount + 1) * RowPageCount)
                    End If
                    .ReDraw()
                    Try
                        ' Inserting at the current row count appends RowPageCount rows at the end;
                        ' a failure here is ignored.
                        .InsertRow(cell.GetRows(curSheet), RowPageCount, curSheet)
                    Catch ex As Exception

                    End Try
                    ' The page break goes at the first appended row, so each copied block prints
                    ' as its own page.
                    .SetRowPageBreak(.GetRows(curSheet) - RowPageCount, 1)

                    '增加页尾
                    .Paste(1, .GetRows(curSheet) - RowPageCount, 0, 1, 0)
                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin

                    ' Clears the body rows copied from the previous page, leaving only the header
                    ' and footer.
                    .ClearArea(1, curRow, ColCount, curRow + RowTextCount - 1, curSheet, 1)

                End If
            End With

        Catch ex As Exception

        End Try


    End Function
    ''' <summary>
    ''' Shared by every instance; WriteWorkSheet resets them for each price and
    ''' ReportFillHeadBottonOther substitutes them into placeholders.
    ''' </summary>
    Public Shared strZC As String
    Public Shared strZcUnit As String
    Public Shared strYZGC As String
    Public Shared strYzgcUnit As String
    ''' <summary>
    ''' Replaces placeholders in the header rows RowHeadBegin to RowHeadEnd and the footer rows
    ''' RowBottonBegin to RowBottonEnd; every error is swallowed.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As WaterCost.Module.ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)


        Try
            Dim i As Integer
            Dim Col As Integer
            With cell
                Dim strCellValue As String
                Dim strNewValue As String
                For i = RowHeadBegin To RowBottonEnd
                    ' Jumping i over the body skips its rows; with a header range of 61 to 65 and
                    ' a footer range of 85 to 90, rows 66 to 84 are not touched.
                    If i = RowHeadEnd + 1 Then
                        i = RowBottonBegin
                    End If
                    For Col = 1 To .GetCols(curSheet) - 1


                        strCellValue = .GetCellString(Col, i, curSheet) & ""
                        strNewValue = strCellValue

                        ' Only the first "{...}" token of a cell is replaced, found from the first
                        ' "{" to the first "}".
                        If InStr(strCellValue, "{") > 0 And InStr(strCellValue, "}") > 0 And InStr(strCellValue, "{") < InStr(strCellValue, "}") Then
                            '分解出需要转换的变量
                            Dim strOldFiled As String
                            strOldFiled = strCellValue.Substring(InStr(strCellValue, "{") - 1, InStr(strCellValue, "}") - InStr(strCellValue, "{") + 1)

                            If strOldFiled.ToUpper = "{deunit}".ToUpper Then
                                ' Case-insensitive match; the value is the dtRow column named
                                ' inside the braces.
                                strNewValue = Replace(strCellValue, strOldFiled, dtRow(strOldFiled.Substring(1, strOldFiled.Length - 2)))
                            ElseIf strOldFiled.ToUpper = "{DECODE}" Then
                                ' {DECODE}, in any letter case, becomes the comma-joined ration
                                ' codes of this price.
                                Dim strSql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))

                                Dim ds As DataTable
                                Dim row As DataRow
                                Dim strtemp As String
                                Dim strJ As String
                                ds = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                For Each row In ds.Rows
                                    strJ = Trim(row(0))
                                    ' A code longer than two characters loses up to two leading
                                    ' non-digits, so "AB12" becomes "12" and "12A" stays as it is.
                                    If strJ.Length > 2 Then
                                        If Not Left(strJ, 1) = "0" And Not Left(strJ, 1) = "1" And Not Left(strJ, 1) = "2" And Not Left(strJ, 1) = "3" And Not Left(strJ, 1) = "4" And Not Left(strJ, 1) = "5" And Not Left(strJ, 1) = "6" And Not Left(strJ, 1) = "7" And Not Left(strJ, 1) = "8" And Not Left(strJ, 1) = "9" Then
                                            strJ = Right(strJ, strJ.Length - 1)
                                            If Not Left(strJ, 1) = "0" And Not Left(strJ, 1) = "1" And Not Left(strJ, 1) = "2" And Not Left(strJ, 1) = "3" And Not Left(strJ, 1) = "4" And Not Left(strJ, 1) = "5" And Not Left(strJ, 1) = "6" And Not Left(strJ, 1) = "7" And Not Left(strJ, 1) = "8" And Not Left(strJ, 1) = "9" Then
                                                strJ = Right(strJ, strJ.Length - 1)
                                            End If
                                        End If
                                    End If

                                    strtemp = strtemp & "," & strJ
                                Next
                                If strtemp.Length > 0 Then
                                    strtemp = Right(strtemp, strtemp.Length - 1)
                                End If


                                strNewValue = Replace(strCellValue, strOldFiled, strtemp)
                            ElseIf strOldFiled = "{DECODEANDNUM}" Then
                                Dim strSql As String = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & CInt(dtRow("priceId"))
                                Dim ds As DataTable
                                Dim row As DataRow
                                Dim strtemp As String
                                Dim strJ As String
                                ds = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)
                                For Each row In ds.Rows
                                    strJ = Trim(row(0))
                                    If strJ.Length > 2 Then
                                        If Not Left(strJ, 1) = "0" And Not Left(strJ, 1) = "1" And Not Left(strJ, 1) = "2" And Not Left(strJ, 1) = "3" And Not Left(strJ, 1) = "4" And Not Left(strJ, 1) = "5" And Not Left(strJ, 1) = "6" And Not Left(strJ, 1) = "7" And Not Left(strJ, 1) = "8" And Not Left(strJ, 1) = "9" Then
                                            strJ = Right(strJ, strJ.Length - 1)
                                            If Not Left(strJ, 1) = "0" And Not Left(strJ, 1) = "1" And Not Left(strJ, 1) = "2" And Not Left(strJ, 1) = "3" And Not Left(strJ, 1) = "4" And Not Left(strJ, 1) = "5" And Not Left(strJ, 1) = "6" And Not Left(strJ, 1) = "7" And Not Left(strJ, 1) = "8" And Not Left(strJ, 1) = "9" Then
                                                strJ = Right(strJ, strJ.Length - 1)
                                            End If
                                        End If
                                    End If

                                    strtemp = strtemp & "," & strJ & "*" & Val(Trim(row(1) & ""))
                                Next
                                If strtemp.Length > 0 Then
                                    strtemp = Right(strtemp, strtemp.Length - 1)
                                End If
                                strNewValue = Replace(strCellValue, strOldFiled, strtemp)
                            ElseIf InStr(strOldFiled, "{主材}") > 0 Then
                                strNewValue = Replace(strCellValue, strOldFiled, strZC)
                            ElseIf InStr(strOldFiled, "{主材/单位}") > 0 Then
                                strNewValue = Replace(strCellValue, strOldFiled, strZcUnit)
                            ElseIf InStr(strOldFiled, "{业主供材}") > 0 Then
                                strNewValue = Replace(strCellValue, strOldFiled, strYZGC)
                            ElseIf InStr(strOldFiled, "{业主供材/单位}") > 0 Then
                                strNewValue = Replace(strCellValue, strOldFiled, strYzgcUnit)
                            End If
                        End If

                        ' A cell is written only when its text changed.
                        If Not strCellValue = strNewValue Then
                            .SetCellString(Col, i, curSheet, strNewValue)
                        End If


                    Next Col
                Next i
            End With


        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Writes one data row into curRow, mapping each column's bracketed field name to a DtRow
    ''' column; an error in one column skips only that column.
    ''' </summary>
    Public Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Dim strMemo As String

        Dim strColValue As String
        Dim iColIndex1 As Integer
        Try
            With cell

                For iColIndex1 = 1 To ColCount

                    Try

                        ' "[name]" becomes "name"; entries of two characters or fewer are skipped,
                        ' and a Nothing entry throws and is swallowed for that column.
                        If strFiled(iColIndex1).Length > 2 Then
                            strColValue = strFiled(iColIndex1).Substring(1, strFiled(iColIndex1).Length - 2)

                            If strColValue = "memo" Then
                                ' The memo query runs once and is cached in dtMemo for the rest of
                                ' the run.
                                If dtMemo Is Nothing Then
                                    Dim sqlMemo As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B , (select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name from priceMaterial  union select machinecode gljcode,name from pricemachine  union select assortcode gljcode,name from priceassort union select Pricecode gljcode,name from ProjSemiPrice) as C where a.rationid=b.rationid  and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, sqlMemo).Tables(0)

                                End If
                                ' Single quotes are doubled to fit the RowFilter syntax; the first
                                ' memo matching price and name is written.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & Replace(DtRow("name") & "", "'", "''") & "'"

                                If dtMemo.DefaultView.Count >= 1 Then
                                    .SetCellString(iColIndex1, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                End If


                            Else
                                If Not DtRow(strColValue) Is System.DBNull.Value Then

                                    ' usercode is always written as text, even when it looks
                                    ' numeric.
                                    If strColValue = "usercode" Then
                                        strMemo = DtRow(strColValue)
                                        .SetCellString(iColIndex1, curRow, curSheet, strMemo)
                                    ElseIf IsNumeric(DtRow(strColValue)) Then
                                        Dim num As Decimal
                                        num = DtRow(strColValue)
                                        ' A value of zero leaves the cell blank.
                                        If Not num = 0 Then
                                            .SetCellDouble(iColIndex1, curRow, curSheet, num)
                                        End If
                                    Else
                                        strMemo = DtRow(strColValue)
                                        .SetCellString(iColIndex1, curRow, curSheet, strMemo)
                                    End If
                                End If
                            End If

                        End If
                    Catch ex As Exception

                    End Try

                Next iColIndex1
            End With

        Catch ex As Exception
            MessageBox.Show("出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & ex.Message)
        End Try
    End Function
End Class
