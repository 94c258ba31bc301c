' Produces the single-sort variant of the sub-item bill pricing report: the user picks one sort in
' a dialog, and ReportCommon.FillData2 fills the sheet from one row query for that sort. Layout
' options share the stored option object of the grouped report, and SetReportFormat runs first
' when none exist. Only the depth limit shapes the query.
Imports System.Data.SqlClient
Imports WaterCost.Module.ReportCommon
Imports WaterCost.Module
Imports WaterCost.Report

''' 分类分项工程项目清单计价表格式1
Public Class ReportProjTableClassList011
    Inherits WaterCost.Report.ReportBase

    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-04、分类分项工程量清单计价表(格式1)"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_分类分项工程量清单计价表(格式1).cll"
        End Get
    End Property

    ''' <summary>
    ''' Returns False for item types other than 2; otherwise it returns True once FillData2 has run,
    ''' whatever that call did.
    ''' </summary>
    Public Overloads Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim bTotal As Boolean
        Select Case ItemProperty.m_ItemType_ADll
            Case 2
                bTotal = True
            Case Else
                Return False
        End Select
        Dim bSmallNum As Boolean
        Dim I As Object
        Dim s As String
        Dim lvl As Integer
        Dim bG As Boolean
        I = LoadOption()

        If I Is Nothing Then
            SetReportFormat()
            I = LoadOption()
        End If
        Dim rotp As WaterCost.ReportOption.ClassList = I

        lvl = rotp.Option3
        bG = rotp.Option1
        bSmallNum = rotp.Option4
        Dim sortID As Integer = 0
        ' The chosen sort's id is read from iD after the modal dialog closes and filters both
        ' queries.
        Dim frm As New frmSelSort
        With frm
            .SQLCON = _item.Connection
            .isFix = 0
            .ShowDialog()
            sortID = .iD
        End With
        frm.Close()
        Dim ss As String
        ss = "  SELECT sortID, sortcode,sortname , " & _
                 "  cast( sortTotalProce as numeric(20,0)) as sortTotalProce , " & _
                 " cast(sortTotalProce as  numeric(20,0)  ) sortTotal, " & _
                 " sortfixturetotal,sortfixturetotal+sortTotalProce total,  " & _
                 " sortdrivetotal, sortothertotal   FROM ProjTableSort " & _
                 "where sortID in(select distinct sortID from projtable where IsFixture=0) and sorttype={0}  and sortID={1}    " & _
                 "order by SmallOrder "
        ss = String.Format(ss, 0, sortID)
        ' Selects the same bill rows as the grouped report, further limited to the chosen sort and
        ' to TypeName values without the {不打印} marker. With depth limit 3, tree codes of up to 15
        ' characters pass, since len/4 is integer division.
        s = "select X.*,isnull(Y.FeeSort,'')  as FeeSort  ,isnull(Y.pricecode,'')  as pricecode " & _
            "from ( select A.*,B.Smallorder from dbo.ProjTable A,ProjTableSort B " & _
                   "where B.IsFixture=0 AND  A.sortid=B.sortid   " & _
                   "And B.sortID in(select sortid from ProjTableSort where sorttype={0}) and B.sortID ={2} and A.TypeName not like '%XXXXXXXXXXXX%'   and len(A.treecode)/4<={1} " & _
                 ") X left join (select H.FeeSortID,H.priceid,H.pricecode,B.FeeSort " & _
                               "from dbo.ProjPrice H,dbo.ItemFetchFeeSort B Where H.FeeSortID=B.FeeSortID) Y  " & _
                 "on Y.priceid=X.PriceID order by X.Smallorder,X.treecode "

        s = String.Format(s, 0, lvl, sortID)
        ' The marker goes in after String.Format, because literal braces in the format string
        ' would be read as a format item and make Format throw.
        s = s.Replace("XXXXXXXXXXXX", "{不打印}")
        Dim row As DataRow

        ' Rows(0) throws on an empty ItemSetup table, so this report also needs one setup row.
        row = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, " select * from ItemSetup ").Tables(0).Rows(0)
        ReportCommon.FillData2(_item, s, cell, 0, 0)
        Return True

    End Function

#Region "填充表格数据"
    ''' <summary>
    ''' Uses the same per-cell rules as the grouped report: bracketed names map to row columns,
    ''' nulls and zeros stay blank, numbers are rounded to the column's digits, and a failing column
    ''' is skipped.
    ''' </summary>
    Public Shared Function FillCellData(ByVal item As ItemModule, ByVal cell As AxCELL50Lib.AxCell, ByVal curSheet As Integer, ByVal DtRow As DataRow, ByVal curRow As Integer, _
           ByVal ColCount As Integer, ByVal strFiled() As String, ByVal intNumDigital() As Integer)
        Dim sRowValue As String
        Dim val As Decimal
        Dim sTemp As String

        Try
            With cell
                For nCount As Integer = 1 To ColCount
                    Try
                        If strFiled(nCount).Length > 2 Then

                            If (strFiled(nCount) = "[DECODEANDNUM]") Or (strFiled(nCount) = "[DECODE]") Then
                                '根据费用项目pricecode对照项目表中的费用综合项目
                                sTemp = getDeCodeNum(item, DtRow, strFiled(nCount))
                                .SetCellString(nCount, curRow, curSheet, sTemp)
                            Else
                                sRowValue = strFiled(nCount).Substring(1, strFiled(nCount).Length - 2)
                                If DtRow(sRowValue) IsNot DBNull.Value Then
                                    If IsNumeric(DtRow(sRowValue)) And intNumDigital(nCount) >= 0 Then
                                        If Not DtRow(sRowValue) = 0 Then
                                            val = DtRow.Item(sRowValue)
                                            Dim s3 As String
                                            s3 = New String("0"c, intNumDigital(nCount))
                                            val = CDec(Format(val, "#." & s3))
                                            .SetCellDouble(nCount, curRow, curSheet, val)
                                        End If
                                    Else
                                        sTemp = DtRow.Item(sRowValue)
                                        .SetCellString(nCount, curRow, curSheet, sTemp)
                                    End If

                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End With
        Catch ex As Exception
        End Try

    End Function


#End Region

    ''' <summary>
    ''' Marks the report as having no options to set, though WriteWorkSheet still calls
    ''' SetReportFormat when none are saved.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Runs the same dialog round trip as the grouped report, with defaults of depth 10 and flags
    ''' off. It saves and returns True only for new or changed options, and returns False otherwise
    ''' or on error.
    ''' </summary>
    Public Overloads Overrides Function SetReportFormat() As Boolean
        Dim frm As frmClassList
        Dim rotp As WaterCost.ReportOption.ClassList
        Dim roto As WaterCost.ReportOption.ClassList
        Dim o2 As Object
        Dim o1 As Object
        Try
            o1 = LoadOption()
            frm = New frmClassList
            With frm
                If o1 Is Nothing Then
                    .level = 10
                    .b = False
                    .b1 = False
                Else
                    rotp = o1
                    .level = rotp.Option3
                    .b = rotp.Option1
                    .b1 = rotp.Option4
                End If
                .ShowDialog()
                roto = New WaterCost.ReportOption.ClassList
                roto.Option3 = frm.level
                roto.Option1 = frm.b
                roto.Option4 = frm.b1
                o2 = roto
            End With
            frm.Dispose()
            If o1 Is Nothing OrElse Not o1.Equals(o2) Then
                SaveOption(o2)
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function


End Class
