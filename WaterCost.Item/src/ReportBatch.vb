' Builds a form that lists report templates as a two-level tree in a grid, with one top node per
' report category and each report under its category. The constructor stores the item module and
' then fills the grid. The category pass must run before the report pass, because GetSortIndex
' finds a report's parent by searching for category rows, which carry no UserData. For each
' report, a query on ItemReports copies its print flag and page fields into grid columns 2 to 5.
Imports WaterCost.Win
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports WaterCost.Module
Imports WaterCost.Report

Public Class ReportBatch
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal _item As WaterCost.Module.ItemModule)
        MyBase.New()

        '该调用是 Windows 窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        m_itemModule = _item
        ' SpecialInitial uses m_itemModule.Connection, so the field must be assigned before this
        ' call.
        SpecialInitial()

    End Sub

    Private m_itemModule As ItemModule    '对象数据模型

#Region "Private Function"
    ''' <summary>
    ''' 特殊初始化
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SpecialInitial()
        WinUtility.SetGridFace(m_Flex, True)
        m_Flex.Cols.Count = 8
        m_Flex.Rows.Count = 1
        m_Flex.ShowCursor = False
        m_Flex.AllowSorting = AllowSortingEnum.None
        m_Flex.Item(0, 1) = "报表类型"
        m_Flex.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        m_Flex.AllowEditing = False
        m_Flex.FocusRect = FocusRectEnum.None
        m_Flex.Cols(0).Width = 20

        Dim _reports As ReportCollection = ReportUtility.GetReportList(Application.StartupPath & "\Reports", m_itemModule, True)
        Dim _list As New System.Collections.Specialized.StringCollection
        Dim _vec As Integer
        '创建报表分类
        m_Flex.Tree.Column = 1
        For _vec = 0 To _reports.Count - 1 Step 1
            ' The string collection keeps category names unique, so node order follows each
            ' category's first appearance.
            If Not _list.Contains(_reports.Item(_vec).ReportSortName) Then
                _list.Add(_reports.Item(_vec).ReportSortName)
                Dim _rowsort As Row = m_Flex.Rows.Add()
                _rowsort.Item(m_Flex.Cols.Fixed) = _reports.Item(_vec).ReportSortName
                _rowsort.IsNode = True
                _rowsort.Node.Level = 0
            End If
        Next

        '增加下层节点
        Dim _i As Integer = 0
        For _i = 0 To _reports.Count - 1 Step 1
            Dim _sortIndex As Integer = GetSortIndex(_reports.Item(_i).ReportSortName)
            ' Each report is appended as the last child of its category node.
            Dim _row As Row = m_Flex.Rows(_sortIndex).Node.AddNode(NodeTypeEnum.LastChild, Nothing).Row
            _row.UserData = _reports.Item(_i)
            _row.Item(m_Flex.Cols.Fixed) = _reports.Item(_i).ToString
            '包含该字段。主要是为了支持照片模板(IsPrint字段)
            Dim m_Query As String = _
                String.Format("select   Name, SmallOrder, IsPrint," + " PageSum, PageBeginID " + " from dbo.ItemReports " + " where Name='{0}'", Replace(_reports.Item(_i).ToString, "'", "''"))
            Dim _table As DataTable = SqlHelper.ExecuteDataset( _
                                                               Me.m_itemModule.Connection, _
                                                                           CommandType.Text, m_Query).Tables(0)
            ' Only the first returned row is read; an empty result raises an exception here.
            _row.Item(2) = _table.Rows(0)("IsPrint")
            _row.Item(3) = _table.Rows(0)("PageSum")
            _row.Item(4) = _table.Rows(0)("PageBeginID")
            _row.Item(5) = _table.Rows(0)("SmallOrder")
        Next
        ' Row -1 leaves nothing selected after loading.
        m_Flex.Row = -1
    End Sub
    ''' <summary>
    ''' 获取分类对应的节点
    ''' </summary>
    ''' <param name="sort">分类</param>
    ''' <returns>节点</returns>
    ''' <remarks></remarks>
    Private Function GetSortIndex(ByVal sort As String) As Integer
        Dim _vec As Integer = 0
        ' Starting at 0 forces the first search. Each later FindRow resumes below the previous
        ' hit, skipping report rows whose text equals the category name.
        Do While _vec <= 0 OrElse m_Flex.Rows(_vec).UserData IsNot Nothing
            _vec = m_Flex.FindRow(sort, _vec + 1, 1, True, True, False)
        Loop
        Return _vec
    End Function

#End Region

    Private Sub m_Flex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_Flex.Click

    End Sub
End Class
