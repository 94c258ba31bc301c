' Writes page numbers into a cell-control report built from repeated blocks of pageRows rows. setP
' finds a template cell in the first block whose text holds &P or &S. It then copies that text,
' with the markers filled in, to the same column in each later block.
Option Strict Off
Option Explicit On
Imports WaterCost.Module.modGloble
Imports AxCELL50Lib
Public Class SetPage

    Private Curcell As AxCELL50Lib.AxCell
    Private CurpageAll As Integer
    Private onepageRows As Integer

    Public Shared Sub setP(ByVal cell As AxCELL50Lib.AxCell, ByVal pageAll As Integer, ByVal pageRows As Integer)
        With cell
            Dim mStr As String
            Dim curRow As Integer = -1
            Dim curcolumn As Integer = -1
            Dim curstr As String
            Try
                ' Scans columns 1 through GetCols(0) - 1 only.
                Dim cols As Object = .GetCols(0) - 1
                Dim c As Integer
                Dim r As Integer
                For r = 1 To pageRows
                    For c = 1 To cols
                        mStr = (.GetCellString(c, r, 0) & "").Trim
                        ' The Replace comparison is a contains test; a later match overwrites an
                        ' earlier one, so the last marker cell in row-then-column order is used.
                        If mStr.Replace("&P", "") <> mStr Or mStr.Replace("&S", "") <> mStr Then
                            curRow = r
                            curcolumn = c
                            curstr = mStr
                        End If
                    Next
                Next
                ' curRow stays -1 when no marker was found, and then nothing is written.
                If curRow > 0 Then
                    Dim i As Integer
                    Dim curR As Integer
                    Dim curc As Integer
                    Dim pageStr As String
                    For i = 1 To pageAll
                        ' Page i goes into block i, counting the first block as 0. For example,
                        ' with pageRows 40, the marker at row 38 and pageAll 3, rows 78, 118 and
                        ' 158 get pages 1, 2 and 3.
                        curR = (i * pageRows) + curRow
                        curc = curcolumn
                        pageStr = curstr.Replace("&P", i.ToString).Replace("&S", pageAll.ToString)
                        .SetCellString(curcolumn, curR, 0, pageStr)
                    Next

                End If

            Catch ex As Exception
                MessageBox.Show("zzzzzzzzzzzzzzzzzzz                " & ex.Message)

            End Try
        End With
    End Sub


End Class
