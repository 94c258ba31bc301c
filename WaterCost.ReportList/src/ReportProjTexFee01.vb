' Builds a fee-rate summary sheet for items of the SORT_KIND_QD type. It has one row per distinct
' percent-unit fee (name and calculation base) and one column per fee category that projprice
' references, and each cell holds the matching fee rate. All three queries run up front. The
' template's layout is then read, the header is filled, columns are added beyond the template's
' four, and rows are written while the progress form allows it. SetReportFormat edits a string
' option through frmReportTexFee and saves it only when it changed.
Option Strict Off
Option Explicit On
Imports WaterCost.Module
Imports System.Data
Imports System.Data.SqlClient
Imports AxCELL50Lib.AxCell
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class ReportProjTexFee01
    Inherits Report.ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)

    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-09、工程单价费(税)率汇总表(格式1)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_工程单价费(税)率汇总表(格式1).cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' Any other item type returns False at once, with nothing written to the sheet.
        If ItemProperty.m_ItemType_ADll = SortKind.SORT_KIND_QD Then
        Else
            Return False
        End If

        Dim pb As New frmReportPB
        Dim bRet As Boolean
        '*****数据取得*****************************************************
        Dim strSql1, strsql2, strsql3 As String
        ' The temp table keeps distinct name/calbase pairs, and the update copies a treecode onto
        ' them by matching Name only. This is so the final ORDER BY treecode lists fees in tree
        ' order.
        strSql1 = "  declare @t table (Name  varchar(200) ,calbase  varchar(200),treecode varchar(100) ) " & _
" insert into @t (Name,calbase,treecode)" & _
" select distinct name, calbase,'' from dbo.ItemFetchFee " & _
" where unit='%' " & _
" update A" & _
" set A.treecode=B.treecode" & _
"   from @t A, (select distinct name,calbase, treecode" & _
" from dbo.ItemFetchFee " & _
" where unit='%')B" & _
" where A.name=B.Name " & _
" select Name,calbase" & _
" from @t" & _
" order by treecode "

        ' Only categories used in projprice become columns, ordered by feesortid; dt2 row m maps
        ' to sheet column iCol + m.
        strsql2 = " select feesortid,  feesort" & _
                 " from dbo.ItemFetchFeeSort" & _
                 " where   feesortid in(select distinct feesortid" & _
                                      " from projprice ) " & _
                 " order by feesortid"

        ' These are all percent fee rows across every category; the row loop narrows them per
        ' category through a view filter.
        strSql3 = "  select feesortid, name,fee,calbase" & _
                                " from dbo.ItemFetchFee" & _
                                " where unit='%'" & _
                                " ORDER BY feesortid"

        ' These queries run before the Try block, so an exception raised here is not handled by
        ' the Catch below.
        Dim ds1 As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql1)
        Dim dt1 As DataTable = ds1.Tables(0)
        Dim ds2 As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strsql2)
        Dim dt2 As DataTable = ds2.Tables(0)
        Dim ds3 As DataSet = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSql3)
        Dim dt3 As DataTable = ds3.Tables(0)
        pb.Show()

        Try
            With cell
                Dim sBottom, nBttonRow As Integer
                ' The bottom-title settings are read now and passed to ReportFillHeadAndBootom
                ' once the rows are written.
                .PrintGetBottomTitle(sBottom, nBttonRow)

                Dim iReportIndex As Integer
                iReportIndex = beginSheetIndex

                Dim iCol, iLastCol, iRowItem As Integer
                Dim iItemxl As Integer
                Dim ferow As String()
                Dim colWidths As Integer()
                Dim iwFLen, iHFLen As Integer
                Dim ix As Integer
                Dim iix As Integer   '主表信息起始行
                iItemxl = 1
                iCol = 4
                ' Reads the template's layout by reference: block length, header length, last
                ' column and iix, the first data row. With ix left at 0, the header call below
                ' covers rows 1 to iix.
                ReportCommon.ReportGetTableProperty(cell, iReportIndex, iwFLen, _
                                                    iHFLen, iLastCol, iix, ferow, colWidths, True)
                '***输出标题等
                ReportCommon.ReportFillHeadBotton(_item, cell, iReportIndex, Nothing, _
                                                  ix * iwFLen + 1, ix * iwFLen + iix, _
                                                  ix * iwFLen + iix + iHFLen, (ix + 1) * iwFLen)
                '*****输入数据*********************************************
                '增加列
                If dt2.Rows.Count > 4 Then
                    ' The template holds four category columns starting at column 4 (columns 4 to
                    ' 7). With 6 categories, 2 columns are inserted at column 5, so category
                    ' columns run 4 to 9.
                    .InsertCol(5, dt2.Rows.Count - 4, 0)
                End If
                ' The column count is read again after the insertion so the sheet's used width
                ' includes the added columns.
                iLastCol = .GetCols(iReportIndex)
                .SetCols(iLastCol, iReportIndex)
                For n As Integer = 0 To dt2.Rows.Count - 1
                    ' Category names go into the row just above the first data row, in the same
                    ' order as the fee columns filled below.
                    .SetCellString(iCol + n, iix - 1, 0, dt2.Rows(n).Item("feesort"))
                Next
                .ClearArea(1, iix, 1, iix + iHFLen, 0, 1)

                Dim iRecord, iNum As Integer
                iRecord = 1
                iNum = 1
                ' The progress range equals the number of fee rows. When PBAdd returns True the
                ' loop ends early, and the footer is still filled and the call still returns True.
                pb.setPB(dt1.Rows.Count, 0, ReportName)
                iRowItem = iix
                For u As Integer = 0 To dt1.Rows.Count - 1
                    Dim row1 As DataRow = dt1.Rows(u)
                    If pb.PBAdd(1) Then
                        Exit For
                    End If
                    ' Column 1 gets a 1-based serial number, column 2 the fee name and column 3
                    ' its calculation base.
                    .SetCellString(1, iRowItem, 0, u + 1)
                    .SetCellString(2, iRowItem, 0, row1.Item("Name"))
                    .SetCellString(3, iRowItem, 0, row1.Item("calbase"))
                    For m As Integer = 0 To dt2.Rows.Count - 1
                        Dim row2 As DataRow = dt2.Rows(m)
                        Dim ifeesortid As Integer = row2.Item("feesortid")
                        ' The filter is reset for each category on every row, so the view holds
                        ' only that category's percent fees.
                        dt3.DefaultView.RowFilter = "FeeSortID=" & ifeesortid
                        For v As Integer = 0 To dt3.DefaultView.Count - 1
                            ' A cell is filled only when both name and calbase match. If none
                            ' match, the cell stays blank; if several match, the last one written
                            ' remains.
                            If row1.Item("Name").Equals(dt3.DefaultView(v).Item("name")) And _
                               row1.Item("calbase").Equals(dt3.DefaultView(v).Item("calbase")) Then
                               
                                .SetCellDouble(iCol + m, iRowItem, 0, dt3.DefaultView(v).Item("fee"))
                            End If
                        Next
                    Next
                    ' Each fee row takes the next sheet row, whether or not any category cell was
                    ' filled.
                    iRowItem = iRowItem + 1
                Next
               
                '增加标题
                ReportCommon.ReportFillHeadAndBootom(_item, cell, iReportIndex, Nothing, _
                                                 iwFLen, iHFLen, iLastCol, iNum, nBttonRow, sBottom, iix, False)

                ' Scrolls the sheet back to the first row after the footer has been added.
                Call .SetTopRow(1)

            End With
            bRet = True
        Catch ex As Exception
            ' Any failure while writing shows a message and returns False; the progress form is
            ' still closed afterwards.
            MessageBox.Show("生成错误！", "报表信息", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            bRet = False
        Finally
        End Try
        Call pb.Close()
        pb = Nothing
        Return bRet
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The option is a single string. loadData runs before the dialog so the form shows current
    ''' data, and the result is saved only when no option existed before or the edited string
    ''' differs, which is also the only case that returns True.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean

        Dim frm As New frmReportTexFee
        Dim objSetup As Object = LoadOption()
        With frm
            .strSetup = objSetup
            .intLx = 1
            .sql = _item.Connection
            .loadData()
            Call .ShowDialog()
        End With
        Dim str As String = frm.strSetup
        If objSetup Is Nothing OrElse objSetup.Equals(str) = False Then
            SaveOption(str)
            Return True

        End If

        Return False
    End Function

End Class
