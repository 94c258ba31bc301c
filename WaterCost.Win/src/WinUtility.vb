Imports System.IO
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Namespace WaterCost.Win
    ''' <summary>
    ''' Shared helpers of the forms: grid looks, rows added and deleted through a data helper,
    ''' expressions, rounding and the operation log.
    ''' </summary>
    Public NotInheritable Class WinUtility
        ' Setting (001's C#, WaterCost.Win.CS) is built on this library, so it is reached by name.
        Private Shared ReadOnly m_Setting As Type = Type.GetType("WaterCost.Win.Setting, WaterCost.Win.CS")

        Private Sub New()
        End Sub

        Friend Shared Property SettingValue(ByVal name As String) As Object
            Get
                Return m_Setting.GetProperty(name).GetValue(Nothing, Nothing)
            End Get
            Set(ByVal value As Object)
                m_Setting.GetProperty(name).SetValue(Nothing, value, Nothing)
            End Set
        End Property

        ''' <summary>
        ''' The form's look for the XP-like themes: every container and grid below it.
        ''' </summary>
        Public Shared Sub ChangeUI(ByVal form As Form)
            ChangeCtr(form)
        End Sub

        Public Shared Sub ChangeCtr(ByVal ctl As Control)
            If TypeOf ctl Is C1FlexGrid Then
                SetGridColor(CType(ctl, C1FlexGrid))
            ElseIf TypeOf ctl Is ScrollableControl OrElse TypeOf ctl Is GroupBox Then
                ctl.BackColor = Color.WhiteSmoke
            End If
            For Each child As Control In ctl.Controls
                ChangeCtr(child)
            Next
        End Sub

        ''' <summary>
        ''' The suite's grid colours, unless the options keep the grid's own (GridColor.UseDefault).
        ''' </summary>
        Public Shared Sub SetGridColor(ByVal grid As C1FlexGrid)
            If CBool(SettingValue("GridColorUseDefault")) Then Return
            grid.Styles(CellStyleEnum.Fixed).BackColor = Color.Lavender
            grid.Styles(CellStyleEnum.Highlight).BackColor = Color.LightSteelBlue
            grid.Styles(CellStyleEnum.Highlight).ForeColor = Color.Black
        End Sub

        Public Shared Sub SetGridFace(ByVal grid As C1FlexGrid, ByVal allowEditing As Boolean)
            SetGridColor(grid)
            grid.AllowEditing = allowEditing
        End Sub

        ''' <summary>
        ''' A tree grid is never sorted: its rows keep the outline order.
        ''' </summary>
        Public Shared Sub SetTreeFace(ByVal grid As C1FlexGrid)
            SetGridColor(grid)
            grid.AllowSorting = AllowSortingEnum.None
        End Sub

        ''' <summary>
        ''' "Row r of n" of the grid that has the focus in the active window, "" when none has.
        ''' </summary>
        Public Shared Function GetGridDescription() As String
            Dim f As Form = Form.ActiveForm
            If f Is Nothing Then Return ""
            If f.ActiveMdiChild IsNot Nothing Then f = f.ActiveMdiChild
            Dim ctl As Control = f.ActiveControl
            While TypeOf ctl Is ContainerControl AndAlso CType(ctl, ContainerControl).ActiveControl IsNot Nothing
                ctl = CType(ctl, ContainerControl).ActiveControl
            End While
            While ctl IsNot Nothing AndAlso Not TypeOf ctl Is C1FlexGrid
                ctl = ctl.Parent
            End While
            If ctl Is Nothing Then Return ""
            Dim grid As C1FlexGrid = CType(ctl, C1FlexGrid)
            Return Resource.Items.Item("GRID_DESCRIPTION", Math.Max(grid.Row - grid.Rows.Fixed + 1, 0), grid.Rows.Count - grid.Rows.Fixed)
        End Function

        ''' <summary>
        ''' Evaluates an arithmetic expression ("2*1.5+1") into result; False when it is none
        ''' (shown when showError).
        ''' </summary>
        Public Shared Function GetResult(ByVal expression As String, ByRef result As Object, ByVal showError As Boolean) As Boolean
            Try
                result = Convert.ToDecimal(New DataTable().Compute(expression, ""))
                Return True
            Catch ex As Exception
                If showError Then Resource.ShowError("ERR_EXPRESSION")
                Return False
            End Try
        End Function

        Public Shared Function RoundEx(ByVal value As Decimal, ByVal digits As Integer) As Decimal
            Return ModuleUtility.RoundEx(value, digits)
        End Function

        ''' <summary>
        ''' Adds an empty row to the helper's table; Nothing when it could not be written.
        ''' </summary>
        Public Shared Function InsertEmptyData(ByVal helper As DataHelper) As DataRow
            Dim data As TableBase = helper.Data
            Dim row As DataRow = data.GetNextEmptyRow()
            data.MouduleTable.Rows.Add(row)
            If row.HasErrors Then
                ErrorUtility.ParseError(row, data, DataRowAction.Add, True)
                Return Nothing
            End If
            Return row
        End Function

        ''' <summary>
        ''' Deletes the rows selected in the helper's grid after asking, bottom row first.
        ''' </summary>
        Public Shared Sub DeleteSelectedData(ByVal helper As DataHelper)
            Dim grid As C1FlexGrid = helper.Grid
            Dim data As TableBase = helper.Data
            If grid.Row < grid.Rows.Fixed OrElse Not TypeOf grid.Rows(grid.Row).DataSource Is DataRowView Then Return
            Dim top As Integer = Math.Max(grid.Selection.TopRow, grid.Rows.Fixed)
            Dim first As DataRow = CType(grid.Rows(grid.Row).DataSource, DataRowView).Row
            If Not Resource.ShowYesNo(data.GetPrimaryKey(first), CStr(grid.Selection.BottomRow - top + 1)) Then Return
            For r As Integer = grid.Selection.BottomRow To top Step -1
                Dim view As DataRowView = TryCast(grid.Rows(r).DataSource, DataRowView)
                If view IsNot Nothing Then
                    Dim row As DataRow = view.Row
                    row.Delete()
                    If row.HasErrors Then ErrorUtility.ParseError(row, data, DataRowAction.Delete, False)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Operation log (backup, save as, import). No log table exists in the database, so the
        ''' entries go to WaterCost.log beside the program; connStr is not used.
        ''' </summary>
        Public Shared Sub SetLogSQL(ByVal connStr As String, ByVal userName As String, ByVal itemName As String, ByVal dbName As String, ByVal action As String, ByVal rationSort As Integer, ByVal newItemName As String, ByVal newDbName As String, ByVal fileName As String)
            WriteLog(userName, action, itemName, dbName, rationSort, newItemName, newDbName, fileName)
        End Sub

        Public Shared Sub SetLogXML(ByVal dbName As String, ByVal itemName As String, ByVal fileName As String, ByVal action As String)
            WriteLog(FoundationConnstr.UserName, action, itemName, dbName, fileName)
        End Sub

        ' A log that cannot be written does not stop the operation it records.
        Private Shared Sub WriteLog(ByVal ParamArray values() As Object)
            Try
                File.AppendAllText(Path.Combine(Application.StartupPath, "WaterCost.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & String.Join(vbTab, values) & vbCrLf)
            Catch ex As Exception
            End Try
        End Sub
    End Class
End Namespace
