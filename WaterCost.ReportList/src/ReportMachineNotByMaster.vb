' Builds the summary of bidder-owned construction machine hourly (shift) costs by writing cells
' directly rather than through FillDataListCopy. WriteWorkSheet reads an integer detail level
' saved by SetReportFormat, prompting for it if absent. It queries the machines to list and the
' cost-detail columns for that level, then widens the template to one column per detail. It then
' fills one row per machine from a per-machine detail query. A progress form runs alongside and
' can stop the loop early; any exception shows a message and returns False.
Imports WaterCost.Module
Imports WaterCost.Report
Public Class ReportMachineNotByMaster
    Inherits ReportBase

    Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub


#Region "BaseClass"
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-15、投标人自备施工机械台时(班)费汇总表"
        End Get
    End Property


    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_投标人自备施工机械台时(班)费汇总表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim m_DetailLevel As Integer = ItemProperty.m_ItemType_ADll
        Select Case m_DetailLevel
            Case 2
            Case Else
                Return False
        End Select
        Dim OL As Object = LoadOption()
        If (OL Is Nothing) Then
            Me.SetReportFormat()
            OL = LoadOption()
        End If
        ' Level is the integer saved by SetReportFormat: levels 1 and 2 query itemised details per
        ' machine, and level 3 queries only the A, B and C totals.
        Dim Level As Integer = CInt(OL)
        ' Machines are those used by ration details that either have an empty team or have
        ' calstate=1, with symbol other than 4, or by any semi-ration detail. Money and percentage
        ' units are left out, as are machines whose memo carries the tenderer-provided marker.
        Dim sql As String = "select * from dbo.PriceMachine " & _
 "	where  (machinecode in(select distinct gljcode from dbo.ProjRationDetail  where  (   team=''  or  ( team<>''    and calstate=1 ) ) and symbol<>4   ) " & _
    "or 	machinecode in(select distinct gljcode from dbo.ProjSemiRationDetail)   )  and unit not in('%','元') and memo not like '%{招标人提供机械}%'"
        Dim d As DataTable = SqlHelper.ExecuteDataset(_Item.Connection, CommandType.Text, sql).Tables(0)


        ' The stored procedure returns the detail columns for this level; their code, name and
        ' sort fields drive the column headings and the per-machine lookup below.
        sql = "exec PR_Report_PriceMachineSelectDistinctDetail " & CStr(Level)
        Dim dDetail As DataTable = SqlHelper.ExecuteDataset(_Item.Connection, CommandType.Text, sql).Tables(0)
        Dim bHaveDeprice As Boolean = False
        Dim i As Integer
        ' Stops at the first machine with a nonzero PthirdFee; only then is the extra
        ' third-category fee column added.
        For i = 0 To d.Rows.Count - 1
            If d.Rows(i)("PthirdFee") <> 0 Then
                bHaveDeprice = True
                Exit For
            End If
        Next
        If Level < 3 Then
            If bHaveDeprice Then
                ' The added J3fee column gets sort 40 so the sort search below can find it; its
                ' values come from ThreeTotol rather than from the detail query.
                Dim row As DataRow = dDetail.NewRow
                row("code") = "J3fee"
                row("Name") = "三类费用"
                row("price") = 1
                row("unit") = "元"
                row("sort") = 40
                dDetail.Rows.Add(row)
            End If

        End If
        Dim f As New frmReportPB
        f.Show()
        Try
            With cell
                Dim j As Integer
                Dim l_hight, m_high As Integer
                .PrintGetBottomTitle(l_hight, m_high)
                .SetCurSheet(0)
                Dim iPageRow, iDataRow, iPageCols, iHeadRow As Integer
                Dim i_pagecount, m_icount, m_iHeadRow As Integer
                Dim iFontInfo() As Integer
                Dim strFontName() As String
                ReportCommon.ReportGetTableProperty(cell, beginSheetIndex, iPageRow, iDataRow, iPageCols, iHeadRow, strFontName, iFontInfo, True)
                ' With i_pagecount still 0, the row bounds passed are 1, iHeadRow, iHeadRow +
                ' iDataRow and iPageRow, which covers the first page.
                ReportCommon.ReportFillHeadBotton(_Item, cell, beginSheetIndex, Nothing, i_pagecount * iPageRow + 1, i_pagecount * iPageRow + iHeadRow, i_pagecount * iPageRow + iHeadRow + iDataRow, (i_pagecount + 1) * iPageRow)
                Dim iSort As Integer = 0
                ' iSort becomes the index of the first detail with sort 40 or more; if there is
                ' none, it stays 0.
                For j = 0 To dDetail.Rows.Count - 1
                    Dim iDsort As Integer = CInt(dDetail.Rows(j)("sort"))
                    If iDsort >= 40 Then
                        iSort = j
                        Exit For
                    End If
                Next
                ' The template holds three detail columns. With 5 details, 2 columns are inserted
                ' at column 7 and iPageCols becomes 7 + 5 + 1 = 13, so the budget price lands in
                ' column 12. With 3 or fewer details nothing is inserted and iPageCols is 11.
                .InsertCol(7, Math.Max(dDetail.Rows.Count - 3, 0), 0)
                iPageCols = 7 + Math.Max(dDetail.Rows.Count, 3) + 1
                For j = 0 To dDetail.Rows.Count - 1
                    ' Detail names go into the row just above the data area, starting at column 6
                    ' in detail order.
                    .SetCellString(j + 6, iHeadRow - 1, 0, dDetail.Rows(j)("name"))
                Next
                .ClearArea(1, iHeadRow, 1, iHeadRow + iDataRow, 0, 1)
                m_icount = 1
                Dim iIndex As Integer = 1
                ReportCommon.ReportCopySameSheet(cell, beginSheetIndex, d, iPageRow, iDataRow, iPageCols, iIndex)
                Const strMakeSheetName = "台时（班）费汇总表"
                ReportCommon.ReportSetSheetName(cell, beginSheetIndex, strMakeSheetName)
                f.setPB(d.Rows.Count, 0, ReportName)
                Dim iRow As Integer
                iRow = iHeadRow
                Dim icount As Integer = 0
                Dim pn As Integer = -1
                Dim pList As New ArrayList
                ' Collects the codes of machines whose memo carries the tenderer-collected
                ' depreciation marker; a detail code found in this list is tracked separately in
                ' the loop.
                Dim dPName As DataTable = SqlHelper.ExecuteDataset(_Item.Connection, CommandType.Text, "SELECT machinecode from PriceMachine where memo like '%{招标人收取的折旧费}%'").Tables(0)
                For j = 0 To dPName.Rows.Count - 1
                    pList.Add(dPName.Rows(j)("machinecode"))
                Next
                For Each row As DataRow In d.Rows
                    ' When PBAdd returns True, Exit Try ends the loop. The Finally block still
                    ' closes the progress form, but the head and footer fill and the completion
                    ' message are skipped, and the method returns True.
                    If f.PBAdd(1) Then
                        Exit Try
                    End If
                    icount = icount + 1
                    Dim MachineCode As String = CStr(row("MachineCode"))
                    ' Single quotes are doubled so the code can sit inside the SQL string literals
                    ' below.
                    Dim sqlMachineCode As String = MachineCode.Replace("'", "''")
                    Dim bHavePric As Boolean = False
                    If row("PthirdFee") <> 0 Then
                        bHavePric = True
                    End If
                    If Level = 1 Then
                        sql = "exec PR_Report_PriceMachineDetail_SelectAll '" & sqlMachineCode & "'"
                    ElseIf Level = 2 Then
                        sql = "exec PR_Report_PriceMachineDetail_SelectAllSumManualMaterial '" & sqlMachineCode & "'"
                    ElseIf Level = 3 Then
                        sql = " select 'A' as  detailCode ,   onetotol as total from PriceMachine where MachineCode=  '" & sqlMachineCode & _
                        "' union select 'B' as  detailCode ,   twototol as total from PriceMachine where MachineCode=  '" & sqlMachineCode & _
                        "' union select 'C' as  detailCode , threetotol as total from PriceMachine where MachineCode=  '" & sqlMachineCode & "'"
                    End If
                    Dim dprice As DataTable = SqlHelper.ExecuteDataset(_Item.Connection, CommandType.Text, sql).Tables(0)
                    ' The second font name works as a switch for column 1: it shows a running
                    ' count when the name is [1], and otherwise the machine code without its first
                    ' character, so X123 becomes 123.
                    If strFontName(1) & "" = "[1]" Then
                        .SetCellString(1, iRow, 0, icount.ToString)
                    Else
                        .SetCellString(1, iRow, 0, Right(CStr(row("machinecode")), Len(row("machinecode")) - 1))
                    End If
                    .SetCellString(2, iRow, 0, row("GGName"))
                    .SetCellString(3, iRow, 0, row("GGNumberName"))
                    .SetCellString(4, iRow, 0, row("unit"))
                    .SetCellDouble(iPageCols - 1, iRow, 0, Format(row("price"), ".00")) '预算价
                    Dim iSum As Double = 0
                    Dim iOtherSum As Double = 0
                    For j = 0 To dDetail.Rows.Count - 1
                        Dim strDetailCode As String = dDetail.Rows(j)("code")
                        ' For a machine with a nonzero PthirdFee below level 3, the J3fee column
                        ' is filled from ThreeTotol.
                        If bHavePric And Level < 3 Then
                            If strDetailCode = "J3fee" Then
                                .SetCellDouble(j + 6, iRow, 0, Format(row("ThreeTotol"), "0.00"))
                                iOtherSum = iOtherSum + row("ThreeTotol")
                            End If
                        End If
                        ' A value is written only when exactly one detail row matches this code;
                        ' no match or a duplicate match leaves the cell blank.
                        dprice.DefaultView.RowFilter = "detailCode = '" & strDetailCode & "'"
                        If dprice.DefaultView.Count = 1 Then
                            ' For a detail code listed in pList, the total is kept in iSum and the
                            ' column index in pn; the amount is still written like any other.
                            If pList.Contains(strDetailCode) Then
                                pn = j
                                iSum = dprice.DefaultView(0)("total")

                            End If
                            Dim imoney As Double = CDbl(dprice.DefaultView(0)("total"))
                            ' For such machines, every detail at or after iSort is set to 0 and so
                            ' is not written, leaving the J3fee figure as the only value from that
                            ' sort onward.
                            If bHavePric And Level < 3 Then
                                If j >= iSort Then
                                    imoney = 0
                                End If
                            End If
                            ' Only positive amounts are written; zero or negative totals leave the
                            ' cell empty.
                            If (imoney > 0) Then
                                .SetCellDouble(j + 6, iRow, 0, Format(imoney, "0.00"))
                                iOtherSum = iOtherSum + imoney
                            End If
                        End If
                    Next
                    iOtherSum = iOtherSum - iSum
                    ' Hands the row and page counters to ReportCommon.ReportGetCurRow before the
                    ' next machine is written.
                    ReportCommon.ReportGetCurRow(m_icount, iRow, m_iHeadRow, iPageRow, iDataRow, iHeadRow)
                Next
                ReportCommon.ReportFillHeadAndBootom(_Item, cell, beginSheetIndex, d, iPageRow, iDataRow, iPageCols, iIndex, m_high, l_hight, iHeadRow, False)
                .SetTopRow(1)
            End With
            MsgBoxEx("操作完成！", MessageBoxIcon.Information)
        Catch ex As Exception
            ' Any failure shows only a generic message, and the method returns False.
            MsgBox("报表生成错误，请检查后重新生成！", vbInformation, "提示信息")
            Return False
        Finally
            f.Close()
            f = Nothing
        End Try
        Return True
    End Function
#End Region


    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Opens frmMachineList at the saved level, or at 1 when the saved option cannot be cast, and
    ''' reads the choice back from ilx. The level is saved and True returned only when nothing was
    ''' stored or the choice differs; otherwise the function falls through and returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim OL As Object = LoadOption()
        Dim Level As Integer
        Try
            Level = DirectCast(OL, Integer)
        Catch ex As Exception
            Level = 1 '缺省值 
        End Try
        Dim f As New frmMachineList
        With f
            .ilx = Level
            .loadfrm()
            .ShowDialog()
            Level = .ilx
        End With

        If (OL Is Nothing) OrElse Not (OL.Equals(Level)) Then
            SaveOption(Level)
            Return True
        End If
    End Function


End Class
