' Fills the general-notes worksheet by replacing every {ColumnName} placeholder in sheet 0 of the
' template with the matching value from the first Itemsetup row. No user option is involved, so
' NeedSetFormat is False and SetReportFormat only returns False.
Imports WaterCost.Report
Imports WaterCost.Module

Public Class ReportItemSummary
    Inherits ReportBase


    Public Sub New(ByVal item As WaterCost.Module.ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "5.2.1-02、总说明"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "清单计价报表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "清单计价_总说明.cll"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean


        ' Item types other than 2 skip the report and return False.
        Select Case (WaterCost.Module.ItemProperty.m_ItemType_ADll)
            Case 2
            Case Else
                Return False
        End Select

        Dim strSQL As String
        strSQL = "select *  from Itemsetup"
        ' The query sits outside the Try, so a database failure is not caught here.
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_item.Connection, CommandType.Text, strSQL).Tables(0)

        Try
            With cell
                Dim i, j As Integer
                Dim val As String
                For j = 1 To .GetRows(0)
                    For i = 1 To .GetCols(0)
                        val = .GetCellString(i, j, 0)
                        ' Every column name is tried against every cell, and each cell is written
                        ' back even if unchanged. Convert.ToString turns a DBNull field into an
                        ' empty string, so a null value blanks its placeholder. With no Itemsetup
                        ' row, Rows(0) throws and the Catch shows the message box.
                        For k As Integer = 0 To dt.Columns.Count - 1

                            Dim key As Object = dt.Columns(k).ColumnName
                            val = val.Replace("{" + key + "}", Convert.ToString(dt.Rows(0).Item(key)))

                        Next
                        .SetCellString(i, j, 0, val)

                    Next
                Next
            End With

            ' Errors surface through the message box and return False.
            Return True
        Catch ex As Exception
            MsgBox("报表生成错误，请检查后重新生成！", MsgBoxStyle.Information, "提示信息")
            Return False
        Finally

        End Try

    End Function 'WriteWorkSheet

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function SetReportFormat() As Boolean
        Return False
    End Function

End Class
