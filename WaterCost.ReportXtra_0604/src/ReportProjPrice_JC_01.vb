' Builds a paged unit-price analysis sheet in an AxCell control, with one group of pages for each
' price item that PR_Report_ProjPrice returns. Each group gets its header and footer placeholders,
' fee rows, resource or semi-product detail rows, and three closing rows of grouped material
' totals. WriteWorkSheet drives the whole process: it parses the saved option text, runs the
' queries, and fills the shared arrays for each item before calling ReportFillHeadBottonOther,
' which reads those arrays, so that order must be kept. InsertCopy adds a page copied from a
' template page whenever the rows overflow. FillCellData and FillCellData_comm write one DataRow
' across one sheet row by field name. SetReportFormat edits and saves the option text that
' WriteWorkSheet reads.
Imports System.Data.SqlClient
Imports System.Data
Imports WaterCost.Module
Imports System.Windows.Forms

Imports WaterCost.Win
Imports AxCELL50Lib
Imports Microsoft.VisualBasic
Imports WaterCost.Report
''' <summary>
''' Every query below runs on _item.Connection. The option text is read with LoadOption and written
''' with SaveOption as two parts joined by "!".
''' </summary>
Public Class ReportProjPrice_JC_01
    Inherits ReportBase

    ''' <summary>
    ''' Labels for the user-defined material groups in UnitList, rebuilt for each printed price
    ''' item. They are Shared, so the values outlive the instance and are overwritten item by item
    ''' before that item's header placeholders are filled.
    ''' </summary>
    Public Shared strZC01() As String
    Public Shared strZc01Unit() As String
    ''' <summary>
    ''' Text of the form name(unit) from the first table of the material summary. The Unit variant
    ''' holds the same labels, paired with amounts divided by DEunit.
    ''' </summary>
    Public Shared strZC() As String
    Public Shared strZcUnit() As String
    ''' <summary>
    ''' Same layout as strZC, but built from the second table of the material summary.
    ''' </summary>
    Public Shared strYZGC() As String
    Public Shared strYzgcUnit() As String

    ''' <summary>
    ''' Text amounts are formatted as 0.00. The two Double arrays below instead hold the
    ''' material-group totals, and both are computed from the same sum.
    ''' </summary>
    Public Shared strZCAmount() As String
    Public Shared strZcUnitAmount() As String
    Public Shared strYZGCAmount() As String
    Public Shared strYzgcUnitAmount() As String
    Public Shared strZC01Amount() As Double
    Public Shared strZc01UnitAmount() As Double

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)

    End Sub


    ''' <summary>
    ''' Cache of ration-detail memos, reset to Nothing at the start of every WriteWorkSheet run.
    ''' FillCellData loads it on the first "memo" column and only filters it afterwards, so later
    ''' items reuse one query.
    ''' </summary>
    Dim dtMemo As DataTable


    Protected Overrides ReadOnly Property ReportName() As String
        Get
            ' Also passed to the progress form as its caption.
            Return "B07、价差明细(电价差,油料价差,不计费机械燃油价差,其他价差)及单耗表格 格式2"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(主材耗量统计).cll"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property


    ''' <summary>
    ''' Returns True whether or not an error occurs. Errors inside the fill loop are reported by a
    ''' message box, after which page numbering and template removal still run. The early return for
    ''' a missing fee method skips those two steps.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim UnitList As String()

        Dim iTab As Integer
        Dim iPageCount As Integer

        Dim iKind As Integer

        Dim iFunc As Integer
        Dim strOption As String
        Dim i As Integer
        Dim priceFeeDig As Integer

        Dim isshowZc As Boolean = False
        Dim isshowGlj As Boolean = True
        Dim isshowChange As Boolean = False

        ' 1 when the first option field is "1". It is passed to the procedure as its first
        ' argument and switches off the once-per-priceID filter below.
        Dim ZcFeeUnit As Integer = 0  '是否作为计算基础
        Dim dtGLjFee As DataTable
        Dim r As DataRow
        Dim iHeadLine As Integer = 0
        Dim iTotalPage As Integer = 0

        dtMemo = Nothing

        ' Option layout: the part before "!" holds "@" fields in order — ZcFeeUnit flag, isshowZc,
        ' iKind, custom labels (used only when iKind is 50), priceFeeDig, inverted isshowGlj,
        ' isshowChange. The part after "!" holds UnitList before "#%$".
        strOption = CType(LoadOption(), String)

        '按企业定额 按子目还是按人材机建立

        '0，不计费机械燃油价差 1，电价差 
        '2，油料价差 3，其他价差 
        '4，定额综合调整人工费 
        '5，定额综合调整机械费 
        '6，定额设备费 
        '7，设备费 8，主材 
        '9，设备费与主材的运杂费和采保费;18，设备费采保费

        '@按12(人材机)取费基础序号 排序（0、按工料机顺序排序； 1、按工料机名称排序）
        '不计费机械燃油 不计费  @是否只显示计费主材和设备  @是否显示单位工程价差
        '价差明细表第一列显示：0、序号；1、工料机代码；10、序号1、2、3；20、序号(1)、(2)、(3)30、序号1）、2）、3）40、自定义

        Dim arrOption() As String

        Dim arrSplit() As String
        Dim strSplit() As String
        Dim arrSplitGLjType() As String  '工料机生成方式 0、人材机  1、清单项
        '//分解存储的数据
        Try
            ' A short option text stops the parse at the first missing field; earlier fields keep
            ' what they set and later ones keep their defaults. Example "1@0@20": ZcFeeUnit 1 and
            ' iKind 20 are set, then arrSplit(4) throws, leaving priceFeeDig 0, isshowGlj True and
            ' isshowChange False.
            arrOption = strOption.Split("!"c)
            arrSplit = arrOption(0).Split("@"c)
            If (arrSplit(0) = "1") Then
                ZcFeeUnit = 1
            End If
            If (arrSplit(1) = "1") Then
                isshowZc = True
            End If
            iKind = Int(arrSplit(2))
            If arrSplit(2) = "50" Then
                ' The custom labels are space-separated; numbering later picks them by position.
                strSplit = arrSplit(3).Split(" "c)
            End If
            priceFeeDig = Int(arrSplit(4))
            If (arrSplit(5) = "1") Then
                isshowGlj = False
            End If
            If (arrSplit(6) = "1") Then
                isshowChange = True
            End If
        Catch ex As Exception
        End Try
        '//以下为保存取费代码，是多选
        '//分解存储的取费代码
        If (arrOption.Length > 1) Then
            ' Split with a string delimiter matches the whole "#%$" sequence. Each "&" entry of
            ' UnitList is read later as label|x|code*code.
            arrSplitGLjType = Split(arrOption(1), "#%$")
            UnitList = arrSplitGLjType(0).Split("&"c)
        End If


        '选择方式 按树 0 还是按钮 1
        '@是否分页显示
        '分几页
        '节点号分页

        '按造用户选择的条件来获取每条清单的节点号
        If Me.ReportIsBatchCreate Then '如果是批量生成报表 不显示选择界面  
            ' Batch runs skip the dialog; iFunc becomes 0 and iPageCount keeps its Integer default
            ' of 0.
            iFunc = 0
        Else
            Dim objForm As New frmTableSortSel
            With objForm
                .SQLCON = _item.Connection
                .ShowDialog()
                ' The dialog's lX and iD values become the procedure's second and third arguments.
                iFunc = .lX  '节点号
                iPageCount = .iD  '表格排序id号
            End With
            objForm.Close()
        End If


        Dim str(6) As String
        ' The parts concatenate to " exec PR_Report_ProjPrice  1, 5,3 " for ZcFeeUnit 1, iFunc 5
        ' and iPageCount 3. All three values are Integers, so only digits and an optional sign
        ' enter the text.
        str(0) = " exec PR_Report_ProjPrice  "
        str(1) = CStr(ZcFeeUnit)
        str(2) = ", "
        str(3) = CStr(iFunc)
        str(4) = ","
        str(5) = CStr(iPageCount)
        str(6) = " "
        '按照用户定制的节点取费顺序来排序
        Dim strSql As String = String.Concat(str)
        dtGLjFee = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
        ' These columns are filled for each row inside the loop, so the row handed to the
        ' header-fill routines carries the sort name and code.
        dtGLjFee.Columns.Add(New DataColumn("SortName", GetType(String)))
        dtGLjFee.Columns.Add(New DataColumn("SortCode", GetType(String)))

        ' All three digit counts default to 2. PRICEDIG always comes from ITEMSETUP, while
        ' gljPRICEDIG and GljAMountDig are read only when verinfo exceeds 201004. They fill the
        ' second to fourth placeholders of Report_SUMGlj_priceO7.
        Dim ItemSetUp_QuantityDect As Integer = 2
        Dim iPriceAmount As Integer = 2
        Dim iQuantity As Integer = 2
        strSql = "SELECT PRICEDIG ,  verinfo  FROM DBO.ITEMSETUP"
        Dim strSqlModel As String = "SELECT PRICEDIG ,  gljPRICEDIG ,  GljAMountDig   FROM DBO.ITEMSETUP"
        Dim dtModel As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
        ItemSetUp_QuantityDect = dtModel.Rows(0).Item(0)
        If (dtModel.Rows(0).Item(1) > 201004) Then
            dtModel = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSqlModel).Tables(0)
            ' Column 2 is GljAMountDig and column 1 is gljPRICEDIG, so iPriceAmount and iQuantity
            ' get them in that order.
            iPriceAmount = dtModel.Rows(0).Item(2)
            iQuantity = dtModel.Rows(0).Item(1)
        End If

        Dim objFrm As New frmReportPB
        ' Shown modeless so the loop can update it. PBAdd returning True cancels the run through
        ' ExitCreate.
        objFrm.Show()
        Dim k As Integer
        '**********************************************************************
        '增加表头基本信息 项目信息 工程信息 标段信息
        Dim ds As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, "Select * from ItemFetchFee order by FeeSortID,   TreeCode").Tables(0)
        Dim rowItemSetUp As DataRow = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)

        '建立一个常用的清单取费表结构
        Dim iRowBase As Integer
        Dim iRowText As Integer
        Dim iColBase As Integer
        Dim iColText As Integer
        Dim strFiledArr() As String
        Dim intNumDigital() As Integer
        Try
            With cell
                '求得相应数据的列数（单价分析表专用）
                Dim CurSheet As Integer = beginSheetIndex

                Dim i1 As Integer

                Dim iCurRowIndex As Integer
                Dim iTreeCode As Integer

                Dim pInfo As String = ""
                Dim priceID As Integer

                Dim shensuonum As Integer

                ' Fills the by-reference layout values. Going by their use below, iRowBase is rows
                ' per page, iColBase the offset of the first data row in a page, iRowText the data
                ' rows per page, iColText the column count, and strFiledArr the bracketed field
                ' name of each column.
                ReportCommon_Temp.ReportGetTableProperty(cell, CurSheet, iRowBase, iRowText, iColText, iColBase, strFiledArr, intNumDigital, True)
                ReportCommon_Temp.ReportSetcolumNumdig(_item, cell, CurSheet, strFiledArr, iColBase, iRowText, iColText)

                Dim iColAmount, iColPrice As Integer
                ' Index i of strFiledArr is the sheet column i, so the matching index is used
                ' directly as a column number. When no [TOTAL] field exists, the sheet's column
                ' count is used.
                iColAmount = cell.GetCols(CurSheet)
                For i = 0 To strFiledArr.Length - 1
                    If Not strFiledArr(i) Is Nothing Then
                        If strFiledArr(i).Replace("[", "").Replace("]", "").ToUpper.Equals("TOTAL") Then
                            iColAmount = i
                            Exit For
                        End If
                    End If
                Next
                iColPrice = cell.GetCols(CurSheet)
                For i = 0 To strFiledArr.Length - 1
                    If Not strFiledArr(i) Is Nothing Then
                        If strFiledArr(i).Replace("[", "").Replace("]", "").ToUpper.Equals("PRICE") Then
                            iColPrice = i
                            Exit For
                        End If
                    End If
                Next

                ' A Nothing string compares equal to "" in VB, so both cases become [tempNothing].
                ' That name matches the empty-string tempNothing columns added to dtPriceFee and
                ' dtPriceGlj, so those cells are written as empty text.
                For i = 0 To strFiledArr.Length - 1
                    If strFiledArr(i) = "" Then strFiledArr(i) = "[tempNothing]"
                Next

                objFrm.setPB(dtGLjFee.Rows.Count, 0, ReportName) '设置进度条

                ' Holds the priceIDs already printed. ArrayList.Contains compares the boxed
                ' Integers by value.
                Dim sortPricelist As ArrayList = New ArrayList
                Dim addSP As Boolean = True

                For Each r In dtGLjFee.Rows

                    If (objFrm.PBAdd(1)) Then
                        GoTo ExitCreate
                    End If

                    priceID = r("priceid")
                    ' Appending "" turns a null treeId into an empty string, which Val reads as 0.
                    iTreeCode = CType(Val(r("treeId") & ""), Integer)
                    Dim SortName As String = ""
                    Dim SortCode As String = ""
                    '并将该清单单价的节点号和名称填入到返回表里面

                    Dim objSortID As Object = r("SortID")
                    ' SortID is placed into the text as it stands. The sort name and code are set
                    ' only when exactly one row comes back; otherwise both stay empty.
                    Dim strSql2 As String = String.Format("select top 1 B.* from  dbo.ProjPrice A ,dbo.ProjTableSort B,dbo.ProjTable  C  where C.PriceID=A.PriceID and C.SortID=B.SortID   and A.PriceID={0} and b.sortid=" & objSortID & "  order by B.sortid ", priceID)
                    Dim dtPrice As DataTable = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql2).Tables(0)
                    If dtPrice.Rows.Count = 1 Then
                        SortName = dtPrice.Rows(0).Item("SortName")
                        SortCode = dtPrice.Rows(0).Item("SortCode")
                    End If
                    r("SortName") = SortName
                    r("SortCode") = SortCode

                    '同一个清单、人材机多次显示问题
                    If ZcFeeUnit = 0 Then
                        '按人材机进行报表
                        If sortPricelist.Contains(priceID) Then
                            addSP = False
                        Else
                            sortPricelist.Add(priceID)
                            addSP = True
                        End If

                    Else
                        addSP = True
                    End If

                    If addSP Then

                        ' Resource totals for the item's tree node. Each row's gljcode and amount
                        ' feed the material-group sums below.
                        Dim dtMainZC As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(Resource.Items("Report_SUMGlj_priceO7"), iTreeCode, ItemSetUp_QuantityDect, iQuantity, iPriceAmount)).Tables(0)


                        Dim decAmount As Decimal = Val(r("amount") & "")
                        ' The trailing space makes a null DEunit read as 0, which is then replaced
                        ' by 1 so every later division by intdecimalUnit is defined.
                        Dim intdecimalUnit As Integer = Val(r("DEunit") & " ")
                        If intdecimalUnit = 0 Then intdecimalUnit = 1
                        If decAmount = 0 Then decAmount = 1

                        If dtMainZC.Rows.Count > 0 Then

                            ' Each array gets one slot more than UnitList has entries, and the
                            ' extra slot stays empty. When dtMainZC has no rows the arrays are
                            ' reset to empty ones.
                            ReDim strZC01(UBound(UnitList) + 1)
                            ReDim strZC01Amount(UBound(UnitList) + 1)
                            ReDim strZc01Unit(UBound(UnitList) + 1)
                            ReDim strZc01UnitAmount(UBound(UnitList) + 1)

                            ' Only entries with exactly three "|" parts add amounts; the others
                            ' keep a zero total but still supply their label. Example
                            ' "Steel|t|G1*G2" with rows G1 = 120 and g2 = 30 gives 150, the code
                            ' match being case-insensitive. With DEunit 100, 1.5 is passed to
                            ' RoundEx with 2 digits.
                            For i = 0 To UBound(UnitList)
                                Dim dblTotalPrice As Decimal = 0
                                Dim GetCodeBase As String() = Split(UnitList(i), "|")
                                '计算主材
                                If UBound(GetCodeBase) = 2 Then

                                    ' A code listed twice in the same entry adds its matching rows
                                    ' twice.
                                    Dim RationList() As String = Split(GetCodeBase(2), "*")
                                    For j As Integer = 0 To UBound(RationList)
                                        With dtMainZC
                                            For m As Integer = 0 To dtMainZC.Rows.Count - 1

                                                If Trim(.Rows(m).Item("gljcode") & "").ToUpper = RationList(j).ToUpper Then
                                                    dblTotalPrice = dblTotalPrice + Val(.Rows(m).Item("amount") & "")
                                                End If
                                            Next
                                        End With
                                    Next
                                End If
                                strZC01(i) = GetCodeBase(0)
                                strZC01Amount(i) = WinUtility.RoundEx(dblTotalPrice / intdecimalUnit, 2)

                                strZc01Unit(i) = GetCodeBase(0)
                                strZc01UnitAmount(i) = WinUtility.RoundEx(dblTotalPrice / intdecimalUnit, 2)
                            Next i
                        Else
                            ReDim strZC01(-1)
                            ReDim strZC01Amount(-1)
                            ReDim strZc01Unit(-1)
                            ReDim strZc01UnitAmount(-1)
                        End If

                        shensuonum = 0

                        '最后才是添加分项信息
                        Dim feeSortId As Integer = r("FeesortId")
                        ' A negative fee sort stops the whole report after the warning. The method
                        ' returns True at once, without page numbering or removal of the template
                        ' page.
                        If feeSortId < 0 Then
                            MessageBox.Show("清单项【" & r("code") & "  " & r("name") & "】 没有选择正确的取费方式，请检查后重新生成！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            objFrm.Close()
                            objFrm = Nothing
                            WriteWorkSheet = True
                            Exit Function
                        End If
                        Dim dsFeeBase, dsFeeBaseWithLimit, dsMaterial, dsSemiProduct, dtPriceFee, dtPriceGlj As DataTable
                        ' Four tables come back: the fee base, the limited fee base, a one-cell
                        ' material total, and the semi-product rows listed later.
                        Dim sp_result As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, String.Format(Resource.Items("Report_ProjPrice_SumMaterial"), priceID, 1))

                        dsFeeBase = sp_result.Tables(0)
                        dsFeeBaseWithLimit = sp_result.Tables(1)
                        dsMaterial = sp_result.Tables(2)
                        dsSemiProduct = sp_result.Tables(3)

                        '主材合计
                        Dim dtmct As Decimal = dsMaterial.Rows(0).Item(0) & "0"


                        ' ReDim to Rows.Count leaves one more slot than there are rows. That last
                        ' slot stays Nothing, and the header placeholders can still reach it by
                        ' index.
                        ReDim strZC(dsFeeBase.Rows.Count)
                        ReDim strZcUnit(dsFeeBase.Rows.Count)
                        ReDim strZCAmount(dsFeeBase.Rows.Count)
                        ReDim strZcUnitAmount(dsFeeBase.Rows.Count)

                        ReDim strYZGC(dsFeeBaseWithLimit.Rows.Count)
                        ReDim strYzgcUnit(dsFeeBaseWithLimit.Rows.Count)
                        ReDim strYZGCAmount(dsFeeBaseWithLimit.Rows.Count)
                        ReDim strYzgcUnitAmount(dsFeeBaseWithLimit.Rows.Count)

                        For i1 = 0 To dsFeeBase.Rows.Count - 1
                            Dim Row1 As DataRow = dsFeeBase.Rows(i1)
                            strZC(i1) = Row1.Item("name") & "(" & Row1.Item("unit") & ")"
                            strZCAmount(i1) = Format(Row1.Item("amount"), "0.00")
                            strZcUnit(i1) = Row1.Item("name") & "(" & Row1.Item("unit") & ")"
                            ' Example: amount 250 with DEunit 100 is written as "2.50".
                            strZcUnitAmount(i1) = Format(Row1.Item("amount") / intdecimalUnit, "0.00")
                        Next

                        For i1 = 0 To dsFeeBaseWithLimit.Rows.Count - 1
                            Dim Row1 As DataRow = dsFeeBaseWithLimit.Rows(i1)
                            strYZGC(i1) = Row1.Item("name") & "(" & Row1.Item("unit") & ")"
                            strYZGCAmount(i1) = Format(Row1.Item("amount"), "0.00")
                            strYzgcUnit(i1) = Row1.Item("name") & "(" & Row1.Item("unit") & ")"
                            strYzgcUnitAmount(i1) = Format(Row1.Item("amount") / intdecimalUnit, "0.00")
                        Next

                        Dim bs As ProjFee = ProjFee.GetProjFee(_item.Connection, feeSortId) '取得下次操作的主数据!
                        ' dtPriceFee and dtPriceGlj have no value before this call and are used
                        ' right after, so it supplies both tables.
                        bs.GetReportPriceFee(priceID, dtPriceFee, dtPriceGlj, Nothing)
                        Dim dcL As New DataColumn
                        dcL.DataType = System.Type.GetType("System.String")
                        dcL.AllowDBNull = False
                        dcL.Caption = "tempNothing"
                        dcL.ColumnName = "tempNothing"
                        dcL.DefaultValue = ""
                        ' AllowDBNull False with default "" means every existing and new row reads
                        ' "" here. dcLD has no DataType set, so it uses the DataColumn default of
                        ' String.
                        dtPriceFee.Columns.Add(dcL)
                        Dim dcLD As New DataColumn
                        dcLD.AllowDBNull = False
                        dcLD.Caption = "tempNothing"
                        dcLD.ColumnName = "tempNothing"
                        dcLD.DefaultValue = ""
                        dtPriceGlj.Columns.Add(dcLD)
                        '开始生成取费
                        ReportCommon_Temp.InsertCopy(cell, CurSheet, iTab, -1, iRowBase, iRowText, iColBase, iColText, True)
                        ' Example with iRowBase 40, iColBase 6, iRowText 30 and iTab 2: the header
                        ' spans rows 81–86, data starts at 86, and the footer spans rows 116–120.
                        ' ReportFillHeadBottonOther must run after the shared arrays above are
                        ' filled.
                        ReportCommon_Temp.ReportFillHeadBotton_20121119(_item, cell, CurSheet, r, iRowBase * iTab + 1, iRowBase * iTab + iColBase, iRowBase * iTab + iColBase + iRowText, (iTab + 1) * iRowBase, ZcFeeUnit <> 0)
                        ReportFillHeadBottonOther(_item, cell, CurSheet, r, iRowBase * iTab + 1, iRowBase * iTab + iColBase, iRowBase * iTab + iColBase + iRowText, (iTab + 1) * iRowBase)
                        ReportCommon_Temp.ReportFillHeadBotton(_item, cell, CurSheet, r, iRowBase * iTab + 1, iRowBase * iTab + iColBase, iRowBase * iTab + iColBase + iRowText, (iTab + 1) * iRowBase, rowItemSetUp)
                        iCurRowIndex = iRowBase * iTab + iColBase
                        ' Clears the copied data area so only rows written for this item remain.
                        cell.ClearArea(1, iCurRowIndex, CInt(iColText), (iCurRowIndex + iRowText - 1), CurSheet, 1)

                        Dim Row As DataRow
                        '判断是否隐藏合价=单价
                        For Each Row In dtPriceFee.Rows
                            ' When both flags are set the two steps combine. For a "%" row with
                            ' price 8 and amount 120, the first step gives amount 8 and price 0,
                            ' and the swap then gives amount 0 and price 8.
                            If (isshowGlj = False) Then
                                '合价=单价
                                If Row("unit") = "%" And (Not Row("price") Is DBNull.Value) Then
                                    Row("amount") = Row("price")
                                    Row("price") = 0
                                End If
                            End If
                            If (isshowChange = True) Then
                                '降合价和单价对调
                                If Row("unit") = "%" And (Not Row("price") Is DBNull.Value) Then
                                    Dim a As Object = Row("amount")
                                    Row("amount") = Row("price")
                                    Row("price") = a
                                End If
                            End If

                            Dim gljsort As String
                            ' Column 2 holds the fee name, which GetFormulaType turns into a
                            ' GljSort list. A result of "16" suppresses the fee row itself and
                            ' supplies UserCode replacements for the detail rows that follow.
                            gljsort = bs.GetFormulaType(Row(2))

                            If gljsort <> "16" Then
                                ' Moves to a new page only when iCurRowIndex is past the current
                                ' page's last data row.
                                ReportCommon_Temp.InsertCopy(cell, CurSheet, iTab, iCurRowIndex, iRowBase, iRowText, iColBase, iColText, False)
                                FillCellData_comm(cell, CurSheet, Row, iCurRowIndex, CInt(iColText), strFiledArr, intNumDigital)
                                iCurRowIndex = iCurRowIndex + 1
                            End If
                            Dim arrcodestr() As String = Nothing
                            If gljsort = "16" Then
                                ' Space-separated codes, applied by position to the "16" detail
                                ' rows; rows beyond the list keep their own UserCode.
                                arrcodestr = CType(Row("UserCode"), String).Split(" "c)
                            End If
                            '再添加名称和各个工料机
                            ds.DefaultView.RowFilter = "treeid=" & Row(0)
                            ' Replacing the {价差} token changes the text only when calbase contains
                            ' it, so this tests for the token's presence.
                            If Replace(ds.DefaultView(0).Row("calbase"), "{价差}", "") <> ds.DefaultView(0).Row("calbase") Then
                                '存在
                                '按材料现实  不计费机械燃油价差、电价差、油料价差、其他价差
                                Dim decvalue As Decimal = cell.GetCellDouble(iColAmount, iCurRowIndex - 1, CurSheet) - CType(dtmct, Double)
                                If decvalue < 0 Then
                                    decvalue = 0
                                End If
                                cell.SetCellDouble(iColAmount, iCurRowIndex - 1, CurSheet, CType(decvalue, Double))
                                cell.SetCellHideZero(iColAmount, iCurRowIndex - 1, CurSheet, CInt(1))
                                shensuonum = 0
                                ' In this mode only "16" groups list their resource rows; other
                                ' sorts add nothing here.
                                If priceFeeDig = 1 Then
                                    If (gljsort <> "") Then
                                        dtPriceGlj.DefaultView.RowFilter = "GljSort in (" & gljsort & ")"
                                        For k = 0 To dtPriceGlj.DefaultView.Count - 1
                                            If gljsort = "16" Then
                                                If k < arrcodestr.Length Then
                                                    dtPriceGlj.DefaultView.Item(k).Row.Item("UserCode") = arrcodestr(k)
                                                End If
                                                ReportCommon_Temp.InsertCopy(cell, CurSheet, iTab, iCurRowIndex, iRowBase, iRowText, iColBase, iColText, False)
                                                FillCellData(cell, CurSheet, dtPriceGlj.DefaultView.Item(k).Row, iCurRowIndex, CInt(iColText), strFiledArr, intNumDigital, priceID)
                                                iCurRowIndex = iCurRowIndex + 1
                                            End If
                                            '再按顺序进行添加
                                        Next
                                    End If
                                End If

                                If priceFeeDig <> 1 Then
                                    ' Semi-product rows of the item are listed instead, numbered
                                    ' through shensuonum, which restarts at 0 for each such fee
                                    ' row.
                                    For k = 0 To dsSemiProduct.Rows.Count - 1
                                        InsertCopy(cell, CurSheet, iTab, iCurRowIndex, iRowBase, iRowText, iColBase, iColText, False)
                                        FillCellData(cell, CurSheet, dsSemiProduct.Rows.Item(k), iCurRowIndex, CInt(iColText), strFiledArr, intNumDigital, priceID)
                                        If gljsort <> "16" Then   '如果不是 文本就显示 序号 一般都是名称 或者其他带序号和名称栏位
                                            shensuonum = shensuonum + 1        '加1个序号     收缩序号   
                                            ' iKind 10 leaves column 1 as FillCellData wrote it.
                                            ' 20 writes the bare counter, 30 writes "(1)", and 40
                                            ' writes "1)". 50 takes the custom label at that
                                            ' position; past the end of the list, pInfo keeps its
                                            ' previous value, so the last label repeats.
                                            If iKind = 10 Then
                                                '清单号实现123
                                            ElseIf iKind = 20 Then
                                                '1）、2）、3）、
                                                pInfo = shensuonum.ToString
                                                cell.SetCellString(1, iCurRowIndex, CurSheet, pInfo)
                                            ElseIf iKind = 30 Then
                                                '（1）、（2）、（3）、
                                                pInfo = "(" & shensuonum.ToString & ")"
                                                cell.SetCellString(1, iCurRowIndex, CurSheet, pInfo)
                                            ElseIf iKind = 40 Then
                                                '"1)、2)、3)、）
                                                pInfo = shensuonum.ToString & ")"
                                                cell.SetCellString(1, iCurRowIndex, CurSheet, pInfo)
                                            ElseIf iKind = 50 Then

                                                '"大、二、三、" 
                                                If UBound(strSplit) >= shensuonum - 1 Then
                                                    pInfo = strSplit(shensuonum - 1)
                                                End If
                                                cell.SetCellString(1, iCurRowIndex, CurSheet, pInfo)
                                            End If
                                        End If
                                        iCurRowIndex = iCurRowIndex + 1
                                    Next
                                End If
                            ElseIf Row(2) = "电价差" Or Row(2) = "不计费机械燃油价差" Or Row(2) = "油料价差" Or Row(2) = "其他价差" Then
                                '增加一个回推令到“不计费机械燃油价差、电价差、油料价差、其他价差”
                                cell.SetCellDouble(iColAmount, iCurRowIndex - 1, CurSheet, CType(dtmct, Double))

                            ElseIf gljsort <> "" Then
                                '再按顺序进行添加 
                                '材料   人工 机械 主材 设备
                                '有材料 人工 机械 主材设备  要求：实物流量小计中的材料，人工，机械，有主材设备的主材设备 三项之和
                                '对材料所计入的子目进行顺序的排序 材料
                                dtPriceGlj.DefaultView.RowFilter = "GljSort in (" & gljsort & ")"
                                ' The counter restarts for every group except sort "32", whose
                                ' rows continue the numbering of the group before it.
                                If gljsort <> "32" Then
                                    shensuonum = 0
                                End If
                                For k = 0 To dtPriceGlj.DefaultView.Count - 1
                                    ' With isshowZc, every "%" resource row is zeroed and
                                    ' relabelled 元 before it is written. This changes dtPriceGlj
                                    ' itself, which is fetched fresh for each item.
                                    If isshowZc = True Then
                                        If dtPriceGlj.DefaultView.Item(k).Row.Item("unit") = "%" Then
                                            dtPriceGlj.DefaultView.Item(k).Row.Item("price") = 0
                                            dtPriceGlj.DefaultView.Item(k).Row.Item("amount") = 0
                                            dtPriceGlj.DefaultView.Item(k).Row.Item("unit") = "元"
                                        End If
                                    End If

                                    If gljsort = "16" Then
                                        If k < arrcodestr.Length Then
                                            dtPriceGlj.DefaultView.Item(k).Row.Item("UserCode") = arrcodestr(k)
                                        End If
                                    End If
                                    ' The private InsertCopy below adds a page copied from the
                                    ' current page once rows overflow, so continuation pages keep
                                    ' this item's header.
                                    InsertCopy(cell, CurSheet, iTab, iCurRowIndex, iRowBase, iRowText, iColBase, iColText, False)
                                    FillCellData(cell, CurSheet, dtPriceGlj.DefaultView.Item(k).Row, iCurRowIndex, CInt(iColText), strFiledArr, intNumDigital, priceID)
                                    If gljsort <> "16" Then   '如果不是 文本就显示 序号 一般都是名称 或者其他带序号和名称栏位
                                        shensuonum = shensuonum + 1        '加1个序号     收缩序号   
                                        If iKind = 10 Then
                                            '清单号实现123
                                        ElseIf iKind = 20 Then
                                            '1）、2）、3）、
                                            pInfo = shensuonum.ToString
                                            cell.SetCellString(1, iCurRowIndex, CurSheet, pInfo)
                                        ElseIf iKind = 30 Then
                                            '（1）、（2）、（3）、
                                            pInfo = "(" & shensuonum.ToString & ")"
                                            cell.SetCellString(1, iCurRowIndex, CurSheet, pInfo)
                                        ElseIf iKind = 40 Then
                                            '"1)、2)、3)、）
                                            pInfo = shensuonum.ToString & ")"
                                            cell.SetCellString(1, iCurRowIndex, CurSheet, pInfo)
                                        ElseIf iKind = 50 Then

                                            '"大、二、三、" 
                                            If UBound(strSplit) >= shensuonum - 1 Then
                                                pInfo = strSplit(shensuonum - 1)
                                            End If
                                            cell.SetCellString(1, iCurRowIndex, CurSheet, pInfo)
                                        End If
                                    End If

                                    iCurRowIndex = iCurRowIndex + 1
                                Next
                            End If
                        Next
                        ' Column 2 text is read before merging, then written into the merged
                        ' full-width cell through column 1 so it stays visible.
                        Dim strNum22 As String = cell.GetCellString(2, iCurRowIndex - 1, CurSheet)
                        cell.MergeCells(1, iCurRowIndex - 1, CInt(iColText), iCurRowIndex - 1)
                        cell.SetCellString(1, iCurRowIndex - 1, CurSheet, strNum22)

                        iHeadLine = (iCurRowIndex - 1) '记录汇总行所在行数
                        iTotalPage = iTab '记录汇总行所在页数

                        ' Three summary rows, each holding up to four group label/amount pairs
                        ' taken from strZC01 indices m*4 to m*4+3. Labels go to columns 1, 4, 7
                        ' and 9 and amounts to columns 3, 5, 8 and 11, so at most twelve groups
                        ' appear.
                        For m As Integer = 0 To 2
                            ReportCommon_Temp.InsertCopy(cell, CurSheet, iTab, iCurRowIndex, iRowBase, iRowText, iColBase, iColText, False)
                            cell.UnmergeCells(1, iCurRowIndex, CInt(iColText), iCurRowIndex)
                            cell.MergeCells(1, iCurRowIndex, 2, iCurRowIndex) '编号
                            cell.MergeCells(5, iCurRowIndex, 6, iCurRowIndex) '编号
                            cell.MergeCells(9, iCurRowIndex, 10, iCurRowIndex)
                            ' Example: five UnitList entries give length 6. Row 0 shows indices
                            ' 0–3, and row 1 shows index 4 plus the empty extra slot, whose amount
                            ' of 0 leaves the cell blank.
                            If strZC01.Length >= m * 4 + 1 Then
                                cell.SetCellString(1, iCurRowIndex, CurSheet, strZC01(m * 4))
                                cell.SetCellAlign(1, iCurRowIndex, CurSheet, 33)
                                If strZC01Amount(m * 4) <> 0 Then
                                    cell.SetCellDouble(3, iCurRowIndex, CurSheet, strZC01Amount(m * 4))
                                End If
                                cell.SetCellAlign(3, iCurRowIndex, CurSheet, 34)
                            End If
                            If strZC01.Length >= m * 4 + 2 Then
                                cell.SetCellString(4, iCurRowIndex, CurSheet, strZC01(m * 4 + 1))
                                cell.SetCellAlign(4, iCurRowIndex, CurSheet, 33)
                                If strZC01Amount(m * 4 + 1) <> 0 Then
                                    cell.SetCellDouble(5, iCurRowIndex, CurSheet, strZC01Amount(m * 4 + 1))
                                End If
                                cell.SetCellAlign(5, iCurRowIndex, CurSheet, 34)
                            End If
                            If strZC01.Length >= m * 4 + 3 Then
                                cell.SetCellString(7, iCurRowIndex, CurSheet, strZC01(m * 4 + 2))
                                cell.SetCellAlign(7, iCurRowIndex, CurSheet, 33)
                                If strZC01Amount(m * 4 + 2) <> 0 Then
                                    cell.SetCellDouble(8, iCurRowIndex, CurSheet, strZC01Amount(m * 4 + 2))
                                End If
                                cell.SetCellAlign(8, iCurRowIndex, CurSheet, 34)
                            End If
                            If strZC01.Length >= m * 4 + 4 Then
                                cell.SetCellString(9, iCurRowIndex, CurSheet, strZC01(m * 4 + 3))
                                cell.SetCellAlign(9, iCurRowIndex, CurSheet, 33)
                                If strZC01Amount(m * 4 + 3) <> 0 Then
                                    cell.SetCellDouble(11, iCurRowIndex, CurSheet, strZC01Amount(m * 4 + 3))
                                End If
                                cell.SetCellAlign(11, iCurRowIndex, CurSheet, 34)
                            End If

                            iCurRowIndex = iCurRowIndex + 1
                        Next
                        ' Runs to the page's last data row, giving the remaining rows the same
                        ' merged layout as the summary rows.
                        For i = iCurRowIndex To iTab * iRowBase + iRowText + iColBase - 1
                            cell.UnmergeCells(1, i, CInt(iColText), i)
                            cell.MergeCells(1, i, 2, i) '编号
                            cell.MergeCells(5, i, 6, i) '编号
                            cell.MergeCells(9, i, 10, i)
                        Next
                        iCurRowIndex = iCurRowIndex + 1
                    End If
                Next
' Cancelling from the progress form lands here. Remaining items are skipped, but page numbering
' and template removal still run.
ExitCreate:
            End With
        Catch ex As Exception
            ' r stays Nothing until the first loop pass, so an early failure gets the message
            ' without an item name.
            If r Is Nothing Then
                MessageBox.Show("单价生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show("单价生成错误，错误位置在清单项【" & r("code") & "  " & r("name") & "】！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Finally

        End Try


        '09每页数据生成完毕
        '设置每页的页码,
        '页码设置 iTab取得总页数 
        Dim sp As New SetPage
        ' iTab is the number of pages appended after the template page.
        SetPage.setP(cell, iTab, iRowBase)

        '删除没有用的页面
        If iTab > 0 Then
            ' Removes the template page, which served only as a copy source. When no item was
            ' printed it remains.
            cell.DeleteRow(1, CInt(iRowBase), 0)
        End If

        WriteWorkSheet = True
        objFrm.Close()
        objFrm = Nothing
        Return True
    End Function


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Result is True only when saving succeeds. The first dialog shows and edits the "@" fields;
    ''' the second edits the part after "!". The saved text joins the form's st value and the setup
    ''' string with "!", which is the order WriteWorkSheet splits on.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim LoadPageLib As String
        Dim strArrPage() As String

        Try
            ' When no option exists yet, LoadPageLib stays Nothing and the form keeps its designer
            ' state.
            LoadPageLib = CType(LoadOption(), String)
        Catch ex As Exception
        End Try
        Dim objFrm As New frmReportProjPrice1
        With objFrm
            If Not LoadPageLib Is Nothing Then
                Try
                    '0，不计费机械燃油价差 1，电价差 
                    '2，油料价差 3，其他价差 
                    '4，定额综合调整人工费 
                    '5，定额综合调整机械费 
                    '6，定额设备费 
                    '7，设备费 8，主材 
                    '9，设备费与主材的运杂费和采保费;18，设备费采保费

                    '@按12(人材机)取费基础序号 排序（0、按工料机顺序排序； 1、按工料机名称排序）

                    '不计费机械燃油 不计费  @是否只显示计费主材和设备  @是否显示单位工程价差

                    '价差明细表第一列显示：0、序号；1、工料机代码；10、序号1、2、3；20、序号(1)、(2)、(3)30、序号1）、2）、3）40、自定义
                    '设置是否一个清单一页 和是否显示不计费的主材/设备

                    strArrPage = LoadPageLib.Split("!"c) '获取全部的信息 

                    Dim arrOption() As String
                    arrOption = strArrPage(0).Split("@"c)

                    ' Field positions match the parse in WriteWorkSheet. Apart from CheckBox1, a
                    ' field other than "1" leaves its control untouched rather than unchecking it.
                    If arrOption(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If

                    If (arrOption(1) = "1") Then
                        .CheckBoxGlj.Checked = True    '排序 
                    End If

                    If arrOption(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf arrOption(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf arrOption(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf arrOption(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf arrOption(2) = "50" Then
                        ' The custom numbering labels are shown as saved, space-separated.
                        .btn5.Checked = True
                        .TextBoxSplit.Text = arrOption(3)
                    End If

                    If (arrOption(4) = "1") Then
                        .checkGljDetail.Checked = True
                    End If
                    If (arrOption(5) = "1") Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    ' An exception from a missing field stops preloading at that point; later
                    ' controls keep their designer state.
                    If (arrOption(6) = "1") Then
                        .CheckBoxChange.Checked = True
                    End If
                Catch ex As Exception
                End Try
            End If
            .CkbTotalEnd.Enabled = False
            .CkbPriceEnd.Enabled = False
            .ShowDialog()

            '设置各个工料机的生成顺序
            Dim dlg As New frmSumGljSetup
            Try
                Dim strSpliteStr As String = ""
                With dlg
                    Try
                        ' With no saved option, strArrPage is Nothing; the exception is caught and
                        ' the setup dialog opens with an empty string.
                        If strArrPage.Length > 1 Then
                            strSpliteStr = strArrPage(1)
                        End If
                    Catch ex As Exception
                    End Try

                    .loadSet(_item.Connection, strSpliteStr)
                    .ShowDialog()
                    ' The dialog's result replaces LoadPageLib and becomes the part after "!".
                    LoadPageLib = .strSetup

                End With
            Catch ex As Exception
            End Try


            Try
                SaveOption(.st & "!" & LoadPageLib)
                SetReportFormat = True
            Catch ex As Exception
            End Try

        End With


    End Function
    ''' <summary>
    ''' When curRow is -1 or past the current page's last data row, appends a page: the template
    ''' rows (newPrice) or the current page's rows are copied, RowPageCount rows are inserted, a
    ''' page break is set and the copy pasted. iPageCount and curRow are then advanced and the new
    ''' data area cleared. Example: 40-row pages, data rows 6–35 within a page, iPageCount 1; curRow
    ''' 76 passes 75, so the code copies rows 41–80, sets iPageCount to 2, sets curRow to 86 and
    ''' clears 86–115.
    ''' </summary>
    Private Function InsertCopy(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByRef iPageCount As Integer, ByRef curRow As Integer, ByVal RowPageCount As Integer, ByVal RowTextCount As Integer, ByVal RowBegin As Integer, ByVal ColCount As Integer, ByVal newPrice As Boolean)
        '监测是否要插入新的行数
        Try

            With (cell)


                If ((curRow > (iPageCount * RowPageCount + RowBegin + RowTextCount - 1)) Or (curRow = -1)) Then
                    If newPrice Then
                        .CopyRange(1, 1, ColCount, RowPageCount)

                    Else
                        .CopyRange(1, (iPageCount * RowPageCount + 1), CInt(ColCount), (iPageCount + 1) * RowPageCount)
                    End If


                    .ReDraw()
                    Try
                        ' A failing insert is ignored on its own, so the page break and paste are
                        ' still attempted.
                        .InsertRow(cell.GetRows(curSheet), CInt(RowPageCount), curSheet)
                    Catch ex As Exception

                    End Try

                    .SetRowPageBreak(CInt((.GetRows(curSheet) - RowPageCount)), 1)
                    .Paste(1, CInt((.GetRows(curSheet) - RowPageCount)), 0, CInt(1), 0)

                    iPageCount = iPageCount + 1
                    curRow = iPageCount * RowPageCount + RowBegin
                    .ClearArea(1, curRow, CInt(ColCount), curRow + RowTextCount - 1, curSheet, 1)
                End If
            End With
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Scans the header rows and then jumps to the footer rows. In each cell only the first {…}
    ''' token is replaced, and the cell is written back only when its text changed; any exception
    ''' ends the whole scan without a message. Selector tokens set IM for all later cells, scanning
    ''' left to right and top to bottom, with IM 1 as the default.
    ''' </summary>
    Public Shared Function ReportFillHeadBottonOther(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal dtRow As DataRow, _
   ByVal RowHeadBegin As Integer, ByVal RowHeadEnd As Integer, ByVal RowBottonBegin As Integer, ByVal RowBottonEnd As Integer)
        Dim colNum, i As Integer '定义单元格的开始 起始行号
        Dim strContent, strContent1, strField As String '内容字段
        Dim strcode As String
        Dim isMAME As Integer = 1
        Dim IM As Integer = 1
        Dim dt As DataTable
        Dim strSql As String
        Dim dr As DataRow
        Try


            '下面处理头部 2 为起始栏位 序号
            For i = RowHeadBegin To RowBottonEnd '表头的

                If i = RowHeadEnd + 1 Then
                    ' Changing the loop variable skips the data rows. Example: header rows 81–86
                    ' and footer rows 116–120 are the only rows visited.
                    i = RowBottonBegin
                End If
                For colNum = 1 To cell.GetCols(curSheet) - 1

                    strContent1 = cell.GetCellString(colNum, i, curSheet) & ""
                    strContent = strContent1
                    If InStr(strContent1, "{") > 0 And InStr(strContent1, "}") > 0 And InStr(strContent1, "{") < InStr(strContent1, "}") Then
                        strField = strContent1.Substring(InStr(strContent1, "{") - 1, 1 + InStr(strContent1, "}") - InStr(strContent1, "{"))
                        ' Case-insensitive, and the token's inner text is used as the row's column
                        ' name.
                        If strField.ToUpper = "{deunit}".ToUpper Then
                            strContent1 = Replace(strContent1, strField, dtRow.Item(strField.Substring(1, strField.Length - 2)))
                        ElseIf strField.ToUpper = "{DECODE}" Then
                            strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")
                            dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)

                            Dim str As String = ""
                            For Each dr In dt.Rows

                                strcode = Trim(dr.Item(0))
                                ' Codes longer than two characters lose at most two leading
                                ' non-digit characters. "YA1001" becomes "1001", "A0123" becomes
                                ' "0123", "ABC12" becomes "C12", and codes of two characters or
                                ' fewer stay unchanged.
                                If strcode.Length > 2 Then
                                    If ((Not Left(strcode, 1) = "0") And (Not Left(strcode, 1) = "1") And (Not Left(strcode, 1) = "2") And (Not Left(strcode, 1) = "3") And (Not Left(strcode, 1) = "4") And (Not Left(strcode, 1) = "5") _
                                    And (Not Left(strcode, 1) = "6") And (Not Left(strcode, 1) = "7") And (Not Left(strcode, 1) = "8") And (Not Left(strcode, 1) = "9")) Then

                                        strcode = Right(strcode, strcode.Length - 1)

                                        If ((Not Left(strcode, 1) = "0") And (Not Left(strcode, 1) = "1") And (Not Left(strcode, 1) = "2") And (Not Left(strcode, 1) = "3") And (Not Left(strcode, 1) = "4") And (Not Left(strcode, 1) = "5") _
                                         And (Not Left(strcode, 1) = "6") And (Not Left(strcode, 1) = "7") And (Not Left(strcode, 1) = "8") And (Not Left(strcode, 1) = "9")) Then
                                            strcode = Right(strcode, strcode.Length - 1)
                                        End If
                                    End If
                                End If
                                str = str & "," & strcode
                            Next
                            If str.Length > 0 Then
                                ' The codes are joined with a leading comma, which is dropped
                                ' here; no rows give an empty replacement.
                                str = Right(str, str.Length - 1)
                            End If

                            strContent1 = Replace(strContent1, strField, str)
                        ElseIf strField = "{DECODEANDNUM}" Then
                            strSql = "select A.rationcode , B.amount  from ProjRation A, ProjPriceAndRation B  where   a.rationid=B.rationid and  B.priceid=" & dtRow.Item("priceId")
                            dt = SqlHelper.ExecuteDataset(item.Connection, CommandType.Text, strSql).Tables(0)

                            Dim str As String = ""
                            For Each dr In dt.Rows

                                strcode = Trim(dr.Item(0))
                                If strcode.Length > 2 Then
                                    If ((Not Left(strcode, 1) = "0") And (Not Left(strcode, 1) = "1") And (Not Left(strcode, 1) = "2") And (Not Left(strcode, 1) = "3") And (Not Left(strcode, 1) = "4") And (Not Left(strcode, 1) = "5") _
                                    And (Not Left(strcode, 1) = "6") And (Not Left(strcode, 1) = "7") And (Not Left(strcode, 1) = "8") And (Not Left(strcode, 1) = "9")) Then

                                        strcode = Right(strcode, strcode.Length - 1)

                                        If ((Not Left(strcode, 1) = "0") And (Not Left(strcode, 1) = "1") And (Not Left(strcode, 1) = "2") And (Not Left(strcode, 1) = "3") And (Not Left(strcode, 1) = "4") And (Not Left(strcode, 1) = "5") _
                                         And (Not Left(strcode, 1) = "6") And (Not Left(strcode, 1) = "7") And (Not Left(strcode, 1) = "8") And (Not Left(strcode, 1) = "9")) Then
                                            strcode = Right(strcode, strcode.Length - 1)
                                        End If
                                    End If
                                End If
                                ' Example: rows ("YA1001", 2.5) and ("B2003", 1) give
                                ' "1001*2.5,2003*1".
                                str = str & "," & strcode & "*" & (Val(Trim(dr.Item(1) & "")))
                            Next
                            If str.Length > 0 Then
                                str = Right(str, str.Length - 1)
                            End If

                            strContent1 = Replace(strContent1, strField, str)
                        ElseIf InStr(strField, "{主材}") > 0 Then
                            ' Selector tokens remove themselves and choose which shared array the
                            ' following {MName…} and {MAmount…} tokens read: 1 strZC, 2 strZcUnit,
                            ' 3 strYZGC, 4 strYzgcUnit, 5 strZC01.
                            IM = 1
                            strContent1 = Replace(strContent1, "{主材}", "")
                        ElseIf InStr(strField, "{主材/单位}") > 0 Then
                            IM = 2
                            strContent1 = Replace(strContent1, "{主材/单位}", "")
                        ElseIf InStr(strField, "{业主供材}") > 0 Then
                            IM = 3
                            strContent1 = Replace(strContent1, "{业主供材}", "")
                        ElseIf InStr(strField, "{业主供材/单位}") > 0 Then
                            IM = 4
                            strContent1 = Replace(strContent1, "{业主供材/单位}", "")
                        ElseIf InStr(strField, "{主材/单价单位}") > 0 Then
                            IM = 5
                            strContent1 = Replace(strContent1, "{主材/单价单位}", "")

                        ElseIf InStr(strField, "{MName") > 0 Then
                            ' isMAME is the 1-based position. Past the array's end the token is
                            ' replaced by empty text.
                            If IM = 1 Then
                                If isMAME <= UBound(strZC) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strZC(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            ElseIf IM = 2 Then
                                If isMAME <= UBound(strZcUnit) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strZcUnit(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            ElseIf IM = 3 Then
                                If isMAME <= UBound(strYZGC) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strYZGC(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            ElseIf IM = 4 Then
                                If isMAME <= UBound(strYzgcUnit) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strYzgcUnit(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            ElseIf IM = 5 Then

                                If isMAME <= UBound(strZC01) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strZC01(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            End If

                        ElseIf InStr(strField, "{MAmount") > 0 Then
                            If IM = 1 Then
                                If isMAME <= UBound(strZCAmount) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strZCAmount(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            ElseIf IM = 2 Then
                                If isMAME <= UBound(strZcUnitAmount) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strZcUnitAmount(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            ElseIf IM = 3 Then
                                If isMAME <= UBound(strYZGCAmount) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strYZGCAmount(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            ElseIf IM = 4 Then
                                If isMAME <= UBound(strYzgcUnitAmount) + 1 Then
                                    strContent1 = Replace(strContent1, strField, strYzgcUnitAmount(isMAME - 1))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            ElseIf IM = 5 Then
                                If isMAME <= UBound(strZc01UnitAmount) + 1 Then
                                    strContent1 = Replace(strContent1, strField, CStr(strZc01UnitAmount(isMAME - 1)))
                                Else
                                    strContent1 = Replace(strContent1, strField, "")
                                End If
                            End If
                            ' Only amount tokens advance the position, so a name token and the
                            ' amount token after it share one entry.
                            isMAME = isMAME + 1

                        End If
                    End If
                    '赋值
                    If strContent = strContent1 Then
                    Else
                        cell.SetCellString((colNum), (i), curSheet, strContent1)
                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Writes columns 1 to ColCount from strFiled(I) with the brackets removed. Each column has its
    ''' own Try, so one failing column leaves the others written. Null values are skipped, and
    ''' numeric zero is not written.
    ''' </summary>
    Function FillCellData(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer, ByVal PriceID As Integer)
        Dim I As Integer

        Try

            With (cell)

                For I = 1 To ColCount

                    '错误处理，如果报错不再报
                    Try
                        If strFiled(I).Length > 2 Then
                            Dim FiledName As String
                            Dim colNum As Decimal

                            FiledName = strFiled(I).Substring(1, strFiled(I).Length - 2)
                            If FiledName = "memo" Then

                                ' The union gathers code and name from five price tables. Only
                                ' ration details with a non-blank memo are kept, so items without
                                ' memos never match.
                                If dtMemo Is Nothing Then


                                    Dim strSql As String = "select b.priceID,a.gljcode,c.name,a.memo from ProjRationDetail A  , ProjPriceAndRation B " & _
                                    ", (select manualcode gljcode,name from PriceManual  union select materialcode gljcode,name from priceMaterial  " & _
                                    "union select machinecode gljcode,name from pricemachine  union select assortcode gljcode,name from priceassort" & _
                                    " union select Pricecode gljcode,name from ProjSemiPrice) as C where a.rationid=b.rationid " & _
                                    " and a.memo<>'' and ltrim(rtrim(a.memo))<>'' and a.gljcode=c.gljcode"
                                    dtMemo = WaterCost.Module.SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql).Tables(0)
                                End If
                                ' Matches by price and by the row's name; the first match's memo
                                ' is written.
                                dtMemo.DefaultView.RowFilter = "priceid = (" & PriceID & ") and name='" & DtRow("name") & "'"
                                If dtMemo.DefaultView.Count >= 1 Then
                                    cell.SetCellString(I, curRow, curSheet, dtMemo.DefaultView(0).Row("memo"))
                                End If

                            Else
                                If DtRow.Item(FiledName) Is DBNull.Value Then

                                Else
                                    ' Exact lower-case match, so UserCode values that look numeric
                                    ' are written as text.
                                    If FiledName = "usercode" Then
                                        Dim strValue As String
                                        strValue = DtRow.Item(FiledName)
                                        cell.SetCellString(I, curRow, curSheet, strValue)
                                    ElseIf IsNumeric(DtRow.Item(FiledName)) Then
                                        colNum = DtRow.Item(FiledName)

                                        If colNum <> 0 Then
                                            cell.SetCellDouble(I, curRow, curSheet, colNum)
                                        End If
                                    Else
                                        Dim strValue As String
                                        strValue = DtRow.Item(FiledName)
                                        cell.SetCellString(I, curRow, curSheet, strValue)
                                    End If

                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & "出错了3   " & vbCr & ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Numeric values with a digit count of zero or more are formatted with "#." and that many
    ''' zeros, written as numbers, and zero is hidden. Example: 12.3456 with 2 digits is written as
    ''' 12.35. A negative digit count writes the value as text. A failure in one column's value is
    ''' caught per column.
    ''' </summary>
    Public Shared Function FillCellData_comm(ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, _
    ByVal curRow As Integer, ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Dim I As Integer

        Try

            With (cell)

                For I = 1 To ColCount

                    '错误处理，如果报错不再报
                    Dim strField As String
                    Dim lngColnum As Decimal
                    ' This check runs outside the inner Try, so an exception here reaches the
                    ' outer catch, shows the message and skips the rest of the row.
                    If strFiled(I).Length > 2 Then
                        strField = strFiled(I).Substring(1, strFiled(I).Length - 2)
                        Try

                            If DtRow.Item(strField) Is DBNull.Value Then
                            Else
                                If IsNumeric(DtRow.Item(strField)) And intNumDigital(I) >= 0 Then
                                    lngColnum = DtRow.Item(strField)
                                    Dim strFormat As String = New String("0"c, intNumDigital(I))
                                    lngColnum = Format(lngColnum, "#." & strFormat)
                                    cell.SetCellDouble(I, curRow, curSheet, lngColnum)
                                    cell.SetCellHideZero(I, curRow, curSheet, CInt(1))
                                Else
                                    Dim strValue As String
                                    strValue = DtRow.Item(strField)
                                    cell.SetCellString(I, curRow, curSheet, strValue)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                Next

            End With
        Catch ex As Exception
            MessageBox.Show(" 1111111111111 " & ex.Message)
        Finally

        End Try

    End Function


    Public Overrides Function SetReportInformation(ByVal ctl As System.Windows.Forms.Control) As Boolean
        ' Caption text comes from the txt_ReportProjPrice_JC resource entry.
        ctl.Text = Resource.Items("txt_ReportProjPrice_JC")
        Return True
    End Function


End Class
