' Fills the bid-summary worksheet by replacing brace placeholders in the loaded template with
' values from the first Itemsetup row. It can also add the summed TimePrice * Amount of PriceTime
' to the total fee. Whether to add it is a Boolean option kept through the base class's LoadOption
' and SaveOption. When no option is stored yet, WriteWorkSheet first calls SetReportFormat, which
' asks the user and saves the answer, and then reads it back. All writes go to sheet 0 of the Cell
' control passed in.
Imports WaterCost.Report
Imports WaterCost.Module

Public Class ReportAssortList
    Inherits ReportBase


    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-01、工程量清单报价总表"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_工程量清单报价总表.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        ' Only item type 2 produces this report; every other type returns False before any query
        ' runs.
        Select Case (WaterCost.Module.ItemProperty.m_ItemType_ADll)
            Case 2
            Case Else
                Return False
        End Select

        ' A Nothing result means the option was never saved, so the prompt runs once and the saved
        ' answer is reloaded; a stored value is used as is.
        Dim recalSmall As Object = LoadOption()
        If recalSmall Is Nothing Then
            SetReportFormat()
            recalSmall = LoadOption()
        End If
        Dim recSmall As Boolean
        recSmall = recalSmall


        Dim strSQL As String
        ' The extra edittimeNew column renders edittime as year-month-day without zero padding.
        strSQL = "select *,cast (year(edittime)as varchar(4))+'-' +cast (month(edittime)as varchar(4)) +'-' +cast (day(edittime)as varchar(4)) as edittimeNew from Itemsetup"
        ' This query runs outside the Try, so a failure here reaches the caller instead of the
        ' message box.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL).Tables(0)

        Dim GetTimPriceFee As Integer = 0
        If recSmall = True Then
            ' isnull gives 0 when PriceTime has no rows, and the sum lands in an Integer, so any
            ' fraction is rounded away.
            GetTimPriceFee = SqlHelper.ExecuteScalar(_item.Connection, CommandType.Text, "select  isnull (sum(TimePrice *Amount ),0) from dbo.PriceTime")
        End If

        Try
            With cell
                Dim i, j As Integer
                Dim val As String
                ' Every cell of sheet 0 is read, and in the last branch written back even when it
                ' holds no placeholder.
                For j = 1 To .GetRows(0)
                    For i = 1 To .GetCols(0)
                        val = .GetCellString(i, j, 0)
                        If val = "{TotalFee}" Then
                            ' A cell holding exactly {TotalFee} gets a number rather than text: a
                            ' TotalFee of 1234.6 rounds to 1235 and, with a PriceTime sum of 500,
                            ' shows 1735.
                            .SetCellDouble(i, j, 0, CInt(dt.Rows(0).Item("TotalFee")) + GetTimPriceFee)
                        ElseIf val = "{EditTime}" Then
                            .SetCellString(i, j, 0, dt.Rows(0).Item("edittimeNew"))
                        Else
                            For k As Integer = 0 To dt.Columns.Count - 1

                                Dim key As String = dt.Columns(k).ColumnName
                                ' Mixed text is filled column by column. The totalfee match
                                ' ignores case, so it gets the same addition. Reading Rows(0)
                                ' throws when Itemsetup is empty, and the Catch turns that into
                                ' the message box and False.
                                If Not val.Contains("{" & key & "}") Then Continue For

                                If key.ToLower = "totalfee" Then
                                    val = val.Replace("{" & key & "}", CInt(dt.Rows(0).Item(key)) + GetTimPriceFee)
                                Else
                                    val = val.Replace("{" & key & "}", dt.Rows(0).Item(key))
                                End If
                            Next
                            .SetCellString(i, j, 0, val)
                        End If
                    Next
                Next
            End With

            Return True
        Catch ex As Exception
            MsgBox("报表生成错误，请检查后重新生成！错误信息：" & ex.Message, MsgBoxStyle.Information, "提示信息")
            ' The result is False after an error.
            Return False
        Finally

        End Try

    End Function 'WriteWorkSheet

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Dim optionValues As Object
        optionValues = LoadOption()
        Dim recalSmall As Boolean
        ' Returns True only when the answer is saved, because nothing was stored or it differs
        ' from the stored value. Otherwise the function ends without a Return and yields False.
        If MessageBox.Show("是否包括 零星工作项目 ？", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            recalSmall = True
        Else : recalSmall = False
        End If

        If optionValues Is Nothing OrElse Not optionValues.Equals(recalSmall) Then
            SaveOption(recalSmall)
            Return True
        End If
    End Function

End Class
