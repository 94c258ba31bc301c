' Fills in page-number text across a cell-control report and holds shared report settings.
' SetPage.setP finds a template cell containing "&P" or "&S" within the first page's rows and
' writes a filled-in copy into the matching cell of each later page block. priceSetup only exposes
' shared fields.
Imports System.Windows.Forms
Imports AxCELL50Lib
Public Class SetPage

    Private Curcell As AxCell
    Private CurpageAll As Integer
    Private onepageRows As Integer



    Public Sub New()

    End Sub
    ''' <summary>
    ''' 给每页添加自动打印页次语句
    ''' </summary>
    ''' <param name="cell"></param>
    ''' <remarks></remarks>
    Public Shared Sub setP(ByVal cell As AxCell, ByVal pageAll As Integer, ByVal pageRows As Integer)
        Dim strtemp As String
        Dim row As Integer = -1
        Dim col As Integer = -1
        Dim strCont As String
        Try
            ' Columns are scanned from 1 up to GetCols(0)-1.
            Dim totalcol As Object = cell.GetCols(0) - 1
            Dim i As Integer
            '查找含有"&P"或"&S"的单元格
            For i = 1 To pageRows
                Dim j As Integer
                For j = 1 To totalcol
                    strtemp = cell.GetCellString(j, i, 0) & ""
                    strtemp = strtemp.Trim
                    ' A later matching cell overwrites row, col and strCont, so the last match in
                    ' row-then-column scan order becomes the template.
                    If strtemp.Replace("&P", "") <> strtemp Or strtemp.Replace("&S", "") <> strtemp Then
                        row = i
                        col = j
                        strCont = strtemp
                    End If
                Next
            Next
            ' With no match, row stays -1 and nothing is written.
            If row > 0 Then
                For i = 1 To pageAll
                    ' Page i's copy lands pageRows*i rows below the template. For example, with
                    ' pageRows 40 and the template in row 38, i = 2 gives row 118, and with
                    ' pageAll 3 a template "第&P页 共&S页" becomes "第2页 共3页".
                    Dim p As Integer = i * pageRows + row
                    Dim q As Integer = col
                    Dim strnew As String
                    strnew = strCont.Replace("&P", i.ToString()).Replace("&S", pageAll.ToString)
                    cell.SetCellString(col, p, 0, strnew)
                Next
            End If
        Catch expt As Exception
            MessageBox.Show("zzzzzzzzzzzzzzzzzzz                " & expt.Message)
        End Try
    End Sub

End Class
Public Class priceSetup
    Public Shared blnReportRepeated As Boolean
    Public Shared intDjFw As Integer
    Public Shared CodeandName As String
    Public Shared intGljCode As Integer
    Public Shared strGljcode As String
    Public Shared blnReportContinuous As Boolean
    Dim i As Integer
End Class
