' Builds the water-price part of the form. LoadS adds eleven parameter rows to GridS and wraps
' each one in a ComputeItem, indexed by key in m_SHTable. It then binds GridSDetail to the water
' machinery detail and loads stored values over the defaults. ComputeItem keeps a cached decimal
' beside its row's value cell, so SetData pushes values into the grid and SaveData pulls edits
' back; both report whether anything changed. The export button writes seven grids into one Excel
' file as named sheets.
Imports C1.Win.C1FlexGrid
Imports WaterCost.Win
Imports WaterCost.Module

Partial Public Class FormFSD
    Inherits InheritsForms

#Region "总体变量"

#End Region

#Region "水"
    Private Sub LoadS()
        WinUtility.SetGridFace(GridS, True)
        WinUtility.SetGridFace(GridSDetail, True)
        ' m_SDetail holds the detail records of type "S". The caption list begins with an empty
        ' entry because the string starts with the separator.
        m_SDetail = New FSDDetail(m_conn, "S", "")
        m_SHelper = New GridDataHelper("FSD_DETAIL", "|机械代号|机械名称|单位|额定容量|单价|数量|合价".Split(New Char() {"|"c}), "")
        '绑定列
        m_SHelper.BeginBinding(GridSDetail, m_SDetail)
        ' Columns at offsets 0, 1, 4 and 6 from the first non-fixed column become read-only, while
        ' the others in the bound detail stay editable.
        GridSDetail.Cols(GridSDetail.Cols.Fixed + 1).AllowEditing = False
        GridSDetail.Cols(GridSDetail.Cols.Fixed).AllowEditing = False
        GridSDetail.Cols(GridSDetail.Cols.Fixed + 6).AllowEditing = False
        GridSDetail.Cols(GridSDetail.Cols.Fixed + 4).AllowEditing = False

        ' The second ComputeItem argument, kept as AllowEdit, is False only for S_SFEE, S_SJIA,
        ' S_SBTS and S_YZGS.
        m_SHTable = New Hashtable(18)
        Dim sf As Decimal
        ' Both branches add the same keys in the same order. Only the default loss rate (6 or 8)
        ' and the hint texts differ.
        If is2014 Then
            m_SHTable.Add("S_SFEE", New ComputeItem("S_SFEE", False, GridS.AddItem("", "综合水价", "元", 0D, "")))
            m_SHTable.Add("S_SJIA", New ComputeItem("S_SJIA", False, GridS.AddItem("", "1、水价", "元", 0D, "")))
            m_SHTable.Add("S_NLXS", New ComputeItem("S_NLXS", True, GridS.AddItem("", "（1）能量利用系数(K)", "", 0D, "取0.75~0.85")))
            m_SHTable.Add("S_GSSH", New ComputeItem("S_GSSH", True, GridS.AddItem("", "（2）供水损耗率", "%", 6, "一般取6%~10%")))
            m_SHTable.Add("S_GSTX", New ComputeItem("S_GSTX", True, GridS.AddItem("", "（3）供水设施维修摊销费", "元", 0D, "0.04~0.05元")))
            m_SHTable.Add("S_SBTS", New ComputeItem("S_SBTS", False, GridS.AddItem("", "（4）水泵组台时总费用", "元", 0D, "")))
            m_SHTable.Add("S_SBED", New ComputeItem("S_SBED", True, GridS.AddItem("", "（5）水泵额定容量之和", "m3/h", 0D, "")))
            m_SHTable.Add("S_YZGS", New ComputeItem("S_YZGS", False, GridS.AddItem("", "2、业主供水价", "元", 0D, "")))
            m_SHTable.Add("S_YZBL", New ComputeItem("S_YZBL", True, GridS.AddItem("", "（1）业主供水比例", "", 0D, "")))
            m_SHTable.Add("S_JBJG", New ComputeItem("S_JBJG", True, GridS.AddItem("", "（2）基本价格", "元", 0D, "")))
            m_SHTable.Add("S_YZTX", New ComputeItem("S_YZTX", True, GridS.AddItem("", "（3）供水摊销费", "元", 0D, "")))
        Else
            m_SHTable.Add("S_SFEE", New ComputeItem("S_SFEE", False, GridS.AddItem("", "综合水价", "元", 0D, "")))
            m_SHTable.Add("S_SJIA", New ComputeItem("S_SJIA", False, GridS.AddItem("", "1、水价", "元", 0D, "")))
            m_SHTable.Add("S_NLXS", New ComputeItem("S_NLXS", True, GridS.AddItem("", "（1）能量利用系数(K)", "", 0D, "取0.75~0.85")))
            m_SHTable.Add("S_GSSH", New ComputeItem("S_GSSH", True, GridS.AddItem("", "（2）供水损耗率", "%", 8, "一般取8%~12%")))
            m_SHTable.Add("S_GSTX", New ComputeItem("S_GSTX", True, GridS.AddItem("", "（3）供水设施维修摊销费", "元", 0D, "0.02~0.03元")))
            m_SHTable.Add("S_SBTS", New ComputeItem("S_SBTS", False, GridS.AddItem("", "（4）水泵组台时总费用", "元", 0D, "")))
            m_SHTable.Add("S_SBED", New ComputeItem("S_SBED", True, GridS.AddItem("", "（5）水泵额定容量之和", "m3/h", 0D, "")))
            m_SHTable.Add("S_YZGS", New ComputeItem("S_YZGS", False, GridS.AddItem("", "2、业主供水价", "元", 0D, "")))
            m_SHTable.Add("S_YZBL", New ComputeItem("S_YZBL", True, GridS.AddItem("", "（1）业主供水比例", "", 0D, "")))
            m_SHTable.Add("S_JBJG", New ComputeItem("S_JBJG", True, GridS.AddItem("", "（2）基本价格", "元", 0D, "")))
            m_SHTable.Add("S_YZTX", New ComputeItem("S_YZTX", True, GridS.AddItem("", "（3）供水摊销费", "元", 0D, "")))
        End If

        ' Stored values replace the defaults, with column 0 holding the key and column 1 the
        ' value. Each key must be one of the eleven added above, because an unknown key makes the
        ' Hashtable lookup return Nothing.
        Dim tbl As DataTable = FSDPara.GetKeyList(m_conn, "S_")
        If Not tbl Is Nothing Then
            For Each r As DataRow In tbl.Rows
                DirectCast((m_SHTable(r(0))), ComputeItem).SetData(Convert.ToDecimal(r(1)))
                ' The stored composite price is kept for display in case no manual price exists.
                If CStr(r(0)).Equals("S_SFEE") Then
                    sf = Convert.ToDecimal(r(1))
                End If
            Next
        End If

        '取水价
        Dim p As Object = SqlHelper.ExecuteScalar(m_conn, CommandType.Text, "SELECT Numb FROM DBO.PRICEMATERIALFSD WHERE KEY_D='SManualCompute'")
        ' A non-null manual price overrides the computed one and ticks the manual box. A Nothing
        ' or DBNull result leaves the box as it was.
        If Not p Is Nothing AndAlso p IsNot DBNull.Value Then
            TextBoxSFee.Text = p.ToString
            CheckBoxSManual.Checked = True
        End If

        ' The computed price is shown only while the box is unticked, passed through RoundEx with
        ' 3 as the digit count.
        If Not CheckBoxSManual.Checked Then
            TextBoxSFee.Text = WinUtility.RoundEx(sf, 3).ToString '综合水价
        End If

    End Sub

    Private Sub BtnDClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDClip.Click
        Dim g As SaveFileDialog = New SaveFileDialog()
        g.Filter = "xls files (*.xls)|*.xls"
        g.FilterIndex = 1
        g.RestoreDirectory = True

        ' Every grid is saved to the same chosen file. Each call names its own sheet and includes
        ' the fixed header cells.
        If g.ShowDialog() = DialogResult.OK Then
            GridD.SaveExcel(g.FileName, "电参数", C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells)
            GridDDetail.SaveExcel(g.FileName, "电机械", C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells)
            GridF.SaveExcel(g.FileName, "风参数", C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells)
            GridFKY.SaveExcel(g.FileName, "风空压机", C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells)
            GridFSB.SaveExcel(g.FileName, "风水泵", C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells)
            GridS.SaveExcel(g.FileName, "水参数", C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells)
            GridSDetail.SaveExcel(g.FileName, "水机械", C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells)
        End If
    End Sub

#End Region
End Class
''' <summary>
''' Links one parameter key to its GridS row and caches the decimal in column ColNumb, so that a
''' change in either direction can be detected.
''' </summary>
Public Class ComputeItem
    ''' <summary>
    ''' Index of the value cell, matching the fourth argument passed to GridS.AddItem in LoadS.
    ''' </summary>
    Public Const ColNumb As Integer = 3
    Private _Key As String
    Private _Numb As Decimal
    Private _r As Row
    Private _AllowEdit As Boolean
    Public Sub New(ByVal key As String, ByVal allowEdit As Boolean, ByVal r As Row)
        _Key = key
        _AllowEdit = allowEdit
        _r = r
        ' The cell value must convert to Decimal. Setting UserData lets code that holds only the
        ' Row reach this item.
        _Numb = Convert.ToDecimal(r(ColNumb))
        r.UserData = Me
    End Sub
    Public ReadOnly Property FSD_Key() As String
        Get
            Return _Key
        End Get
    End Property
    Public ReadOnly Property Numb() As Decimal
        Get
            Return _Numb
        End Get
    End Property
    Public ReadOnly Property AllowEdit() As Boolean
        Get
            Return _AllowEdit
        End Get
    End Property
    ''' <summary>
    ''' Copies an edited cell value into the cache and returns True. Decimal.Equals(Object) matches
    ''' only a boxed Decimal of equal value, so a cell holding another type counts as changed even
    ''' when it is numerically equal.
    ''' </summary>
    Public Function SaveData() As Boolean
        If _Numb.Equals(_r(ColNumb)) Then
            Return False
        End If
        _Numb = Convert.ToDecimal(_r(ColNumb))
        Return True
    End Function
    ''' <summary>
    ''' Writes a value to both the cache and the grid cell. For example, an item holding 6 that is
    ''' given 8 writes 8 to column 3 and returns True, and a repeat call with 8 returns False.
    ''' </summary>
    Public Function SetData(ByVal d As Decimal) As Boolean
        If _Numb = d Then
            Return False
        End If
        _Numb = d
        _r(ColNumb) = d

        Return True
    End Function
End Class
