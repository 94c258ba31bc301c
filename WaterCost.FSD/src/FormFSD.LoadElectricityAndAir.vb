' Sets up the electricity-price and air-price panels of the form. Each loader styles its grids and
' binds the editable machine-detail grids through a GridDataHelper. It then adds labelled
' parameter rows to a summary grid and registers each row in a Hashtable as a ComputeItem, keyed
' by parameter code. Saved values, read by key prefix, overwrite the row defaults. A stored manual
' price, when present, replaces the computed price in the text box. is2014 selects different
' defaults and hint texts.
Imports WaterCost.Win.WinUtility

Imports C1.Win.C1FlexGrid
Imports MagicLocalLibrary
Partial Public Class FormFSD
    Inherits WaterCost.Win.InheritsForms

#Region "D"

    ''' <summary>
    ''' Builds the electricity panel. GridDDetail holds machine rows loaded through m_DDetail, and
    ''' GridD holds the parameter rows whose ComputeItems are kept in m_DHTable.
    ''' </summary>
    Private Sub LoadD()
        SetGridFace(GridD, True)
        SetGridFace(GridDDetail, True)
        m_DDetail = New WaterCost.Module.FSDDetail(m_conn, "D", "")
        ' The leading "|" makes Split return an empty first element, so the caption array has
        ' eight entries with an empty one first.
        Me.m_DHelper = New WaterCost.Win.GridDataHelper("FSD_DETAIL", "|机械代号|机械名称|单位|额定容量|单价|数量|合价".Split("|"), "")
        m_DHelper.BeginBinding(GridDDetail, m_DDetail)
        ' Column offsets are counted from Cols.Fixed, so they point at the same data columns
        ' however many fixed columns SetGridFace leaves. Offsets 0, 1, 4 and 6 become read-only.
        GridDDetail.Cols(GridDDetail.Cols.Fixed + 1).AllowEditing = False
        GridDDetail.Cols(GridDDetail.Cols.Fixed + 0).AllowEditing = False
        GridDDetail.Cols(GridDDetail.Cols.Fixed + 6).AllowEditing = False
        GridDDetail.Cols(GridDDetail.Cols.Fixed + 4).AllowEditing = False
        ' 18 is only the starting capacity. This method adds sixteen keys, and a duplicate key
        ' passed to Add would throw.
        m_DHTable = New Hashtable(18)
        ' Each row array holds five values: blank, caption, unit, default value and hint text. The
        ' ComputeItem gets its key, a flag, and the row that GridD.AddItem just created, so every
        ' key stays tied to its own grid row.
        m_DHTable.Add("D_DFEE", New ComputeItem("D_DFEE", False, GridD.AddItem(New Object() {"", "综合电价", "元", 0, ""})))
        m_DHTable.Add("D_DFEE_DW", New ComputeItem("D_DFEE_DW", False, GridD.AddItem(New Object() {"", "1、电网供电价格", "元", 0, ""})))
        m_DHTable.Add("D_DW_PERC", New ComputeItem("D_DW_PERC", True, GridD.AddItem(New Object() {"", "（1）电网供电价格比例", "%", 0, ""})))
        m_DHTable.Add("D_DFEE_BASE", New ComputeItem("D_DFEE_BASE", True, GridD.AddItem(New Object() {"", "（2）基本电价", "元", 0, ""})))
        ' Only the default and the suggested range differ between the branches. For example, the
        ' line-loss rate starts at 3 with hint 3%~5% when is2014 is set, and at 4 with 4%~6%
        ' otherwise.
        If is2014 Then
            m_DHTable.Add("D_GYSL", New ComputeItem("D_GYSL", True, GridD.AddItem(New Object() {"", "（3）高压输电线路损耗率", "%", 3, "取3%~5%"})))
        Else
            m_DHTable.Add("D_GYSL", New ComputeItem("D_GYSL", True, GridD.AddItem(New Object() {"", "（3）高压输电线路损耗率", "%", 4, "取4%~6%"})))
        End If

        m_DHTable.Add("D_35SH", New ComputeItem("D_35SH", True, GridD.AddItem(New Object() {"", "（4）35KV以下变电设备及配电线路损耗率", "%", 1, ""})))
        m_DHTable.Add("D_TXF", New ComputeItem("D_TXF", True, GridD.AddItem(New Object() {"", "（5）供电设施维修摊销费（变电设备除外）", "元", 0, ""})))

        m_DHTable.Add("D_DFEE_CY", New ComputeItem("D_DFEE_CY", False, GridD.AddItem(New Object() {"", "2、柴油发电机供电价格", "元", 0, ""})))
        m_DHTable.Add("D_CY_PERC", New ComputeItem("D_CY_PERC", False, GridD.AddItem(New Object() {"", "（1）柴油发电机供电比例", "%", 100, ""})))

        ' The 2014 branch raises the maintenance and cooling-water defaults (0.04 and 0.05 against
        ' 0.02 and 0.03). Its percentage defaults are one point lower.
        If is2014 Then
            m_DHTable.Add("D_CYDL", New ComputeItem("D_CYDL", True, GridD.AddItem(New Object() {"", "（2）厂用电率", "%", 3, "取3%~5%"})))
            m_DHTable.Add("D_DLSH", New ComputeItem("D_DLSH", True, GridD.AddItem(New Object() {"", "（3）变电设备及配电线路损耗率", "%", 4, "取4%~7%"})))

            m_DHTable.Add("D_WXTX", New ComputeItem("D_WXTX", True, GridD.AddItem(New Object() {"", "（4）供电设施维修摊销费", "元", 0.04, "0.04~0.05元"})))
            m_DHTable.Add("D_FDCL", New ComputeItem("D_FDCL", True, GridD.AddItem(New Object() {"", "（5）发电机出力系数(K)", "", 0.8, "一般取0.8~0.85"})))
            m_DHTable.Add("D_DLXH", New ComputeItem("D_DLXH", True, GridD.AddItem(New Object() {"", "（6）单位循环冷却水费", "元", 0.05, "0.05~0.07元"})))

        Else
            m_DHTable.Add("D_CYDL", New ComputeItem("D_CYDL", True, GridD.AddItem(New Object() {"", "（2）厂用电率", "%", 4, "取4%~6%"})))
            m_DHTable.Add("D_DLSH", New ComputeItem("D_DLSH", True, GridD.AddItem(New Object() {"", "（3）变电设备及配电线路损耗率", "%", 5, "取5%~8%"})))

            m_DHTable.Add("D_WXTX", New ComputeItem("D_WXTX", True, GridD.AddItem(New Object() {"", "（4）供电设施维修摊销费", "元", 0.02, "0.02~0.03元"})))
            m_DHTable.Add("D_FDCL", New ComputeItem("D_FDCL", True, GridD.AddItem(New Object() {"", "（5）发电机出力系数(K)", "", 0.8, "一般取0.8~0.85"})))
            m_DHTable.Add("D_DLXH", New ComputeItem("D_DLXH", True, GridD.AddItem(New Object() {"", "（6）单位循环冷却水费", "元", 0.03, "0.03~0.05元"})))
        End If

        m_DHTable.Add("D_TSFY", New ComputeItem("D_TSFY", False, GridD.AddItem(New Object() {"", "（7）柴油发电机组(台)时总费用", "元", 0, ""})))
        m_DHTable.Add("D_EDZH", New ComputeItem("D_EDZH", True, GridD.AddItem(New Object() {"", "（8）柴油发电机额定容量之和", "KW", 0, ""})))
        ' Stored values override the defaults just added. Every key returned for the "D_" prefix
        ' must already be in m_DHTable, because a missing key yields Nothing and the SetData call
        ' would then fail. Each value in the second column must also convert to Decimal.
        Dim dtD As DataTable = WaterCost.Module.FSDPara.GetKeyList(m_conn, "D_")
        Dim dr As DataRow
        Dim dvalueD As Decimal
        If Not (dtD Is Nothing) Then
            For Each dr In dtD.Rows
                CType(m_DHTable(dr(0)), ComputeItem).SetData(Convert.ToDecimal(dr(1)))
                ' dvalueD keeps the saved combined price. It stays 0 when no D_DFEE row exists or
                ' the query returns Nothing.
                If CStr(dr(0)).Equals("D_DFEE") Then dvalueD = Convert.ToDecimal(dr(1))
            Next
        End If
        ' A non-null Numb under the ManualCompute key is taken as a price entered by hand. It is
        ' shown as-is and the manual checkbox is ticked.
        Dim o As Object = WaterCost.Module.SqlHelper.ExecuteScalar(m_conn, CommandType.Text, "SELECT Numb FROM DBO.PRICEMATERIALFSD WHERE KEY_D='ManualCompute'")
        If Not (o Is Nothing) AndAlso Not (o Is DBNull.Value) Then
            Me.TextBoxDPrice.Text = o.ToString
            Me.CheckBoxManual.Checked = True
        End If
        ' The computed price is shown only when no manual price applies, rounded by RoundEx to
        ' three places (0.8564 shows as 0.856). If CheckBoxManual was already checked and no
        ' stored value was found, the text box keeps its current text.
        If Not CheckBoxManual.Checked Then Me.TextBoxDPrice.Text = RoundEx(dvalueD, 3).ToString
    End Sub
#End Region

#Region "F"

    ''' <summary>
    ''' Builds the air panel the same way as LoadD. It differs in having two detail grids, one bound
    ''' to the "KY" detail set and one to the "SB" set, each with its own helper.
    ''' </summary>
    Private Sub LoadF()
        SetGridFace(GridF, True)
        SetGridFace(GridFKY, True)
        SetGridFace(GridFSB, True)
        m_FKYDetail = New WaterCost.Module.FSDDetail(m_conn, "F", "KY")
        m_FSBDetail = New WaterCost.Module.FSDDetail(m_conn, "F", "SB")
        Me.m_FKYHelper = New WaterCost.Win.GridDataHelper("FSD_DETAIL", "|机械代号|机械名称|单位|额定容量|单价|数量|合价".Split("|"), "")
        Me.m_FSBHelper = New WaterCost.Win.GridDataHelper("FSD_DETAIL", "|机械代号|机械名称|单位|额定容量|单价|数量|合价".Split("|"), "")

        m_FKYHelper.BeginBinding(GridFKY, m_FKYDetail)
        m_FSBHelper.BeginBinding(GridFSB, m_FSBDetail)

        GridFKY.Cols(GridFKY.Cols.Fixed + 1).AllowEditing = False
        GridFKY.Cols(GridFKY.Cols.Fixed + 0).AllowEditing = False
        GridFKY.Cols(GridFKY.Cols.Fixed + 6).AllowEditing = False
        GridFKY.Cols(GridFKY.Cols.Fixed + 4).AllowEditing = False
        GridFSB.Cols(GridFSB.Cols.Fixed + 1).AllowEditing = False
        GridFSB.Cols(GridFSB.Cols.Fixed + 0).AllowEditing = False
        GridFSB.Cols(GridFSB.Cols.Fixed + 6).AllowEditing = False
        GridFSB.Cols(GridFSB.Cols.Fixed + 4).AllowEditing = False
        ' The column at offset 3 is hidden only in GridFSB. GridFKY keeps it visible.
        GridFSB.Cols(GridFSB.Cols.Fixed + 3).Visible = False
        m_FHTable = New Hashtable(18)
        ' Both branches register the same eight keys with the same default values. Only the hint
        ' texts differ, for example 6%~10% against 8%~12% for the supply-loss rate.
        If is2014 Then
            m_FHTable.Add("F_FFEE", New ComputeItem("F_FFEE", False, GridF.AddItem(New Object() {"", "1、风价", "元", 0, ""})))
            m_FHTable.Add("F_GFSH", New ComputeItem("F_GFSH", True, GridF.AddItem(New Object() {"", "（1）供风损耗率", "%", 0, "一般取6%~10%"})))
            m_FHTable.Add("F_NLXS", New ComputeItem("F_NLXS", True, GridF.AddItem(New Object() {"", "（2）能量利用系数(K)", "", 0.8, "取0.70~0.85"})))
            m_FHTable.Add("F_GFTX", New ComputeItem("F_GFTX", True, GridF.AddItem(New Object() {"", "（3）供风设施维修摊销费", "", 0, "0.004~0.005元"})))

            m_FHTable.Add("F_KYTS", New ComputeItem("F_KYTS", False, GridF.AddItem(New Object() {"", "（4）空气压缩机组(台)时总费用", "元", 0, ""})))
            m_FHTable.Add("F_SBZF", New ComputeItem("F_SBZF", False, GridF.AddItem(New Object() {"", "（5）水泵组电机组(台)时总费用", "元", 0, ""})))

            m_FHTable.Add("F_KYED", New ComputeItem("F_KYED", True, GridF.AddItem(New Object() {"", "（6）空压机额定容量之和", "m3/min", 0, ""})))
            m_FHTable.Add("F_DWXH", New ComputeItem("F_DWXH", True, GridF.AddItem(New Object() {"", "（7）单位循环冷却水费", "元", 0, "0.007元"})))

        Else
            m_FHTable.Add("F_FFEE", New ComputeItem("F_FFEE", False, GridF.AddItem(New Object() {"", "1、风价", "元", 0, ""})))
            m_FHTable.Add("F_GFSH", New ComputeItem("F_GFSH", True, GridF.AddItem(New Object() {"", "（1）供风损耗率", "%", 0, "一般取8%~12%"})))
            m_FHTable.Add("F_NLXS", New ComputeItem("F_NLXS", True, GridF.AddItem(New Object() {"", "（2）能量利用系数(K)", "", 0.8, "取0.70~0.85"})))
            m_FHTable.Add("F_GFTX", New ComputeItem("F_GFTX", True, GridF.AddItem(New Object() {"", "（3）供风设施维修摊销费", "", 0, "0.002~0.003元"})))

            m_FHTable.Add("F_KYTS", New ComputeItem("F_KYTS", False, GridF.AddItem(New Object() {"", "（4）空气压缩机组(台)时总费用", "元", 0, ""})))
            m_FHTable.Add("F_SBZF", New ComputeItem("F_SBZF", False, GridF.AddItem(New Object() {"", "（5）水泵组电机组(台)时总费用", "元", 0, ""})))

            m_FHTable.Add("F_KYED", New ComputeItem("F_KYED", True, GridF.AddItem(New Object() {"", "（6）空压机额定容量之和", "m3/min", 0, ""})))
            m_FHTable.Add("F_DWXH", New ComputeItem("F_DWXH", True, GridF.AddItem(New Object() {"", "（7）单位循环冷却水费", "元", 0, "0.005元"})))
        End If

        ' The same precondition as in LoadD applies here: every stored "F_" key must be one of the
        ' eight registered above. dvalueF stays 0 when F_FFEE is not stored.
        Dim dtF As DataTable = WaterCost.Module.FSDPara.GetKeyList(m_conn, "F_")
        Dim dr As DataRow
        Dim dvalueF As Decimal
        If Not (dtF Is Nothing) Then
            For Each dr In dtF.Rows
                CType(m_FHTable(dr(0)), ComputeItem).SetData(Convert.ToDecimal(dr(1)))
                If CStr(dr(0)).Equals("F_FFEE") Then dvalueF = Convert.ToDecimal(dr(1))
            Next
        End If
        ' FManualCompute is the air-price counterpart of the ManualCompute key. When found, it
        ' fills TextBoxFFee and ticks CheckBoxFManual, and the rounded computed price is not
        ' shown.
        Dim o As Object = WaterCost.Module.SqlHelper.ExecuteScalar(m_conn, CommandType.Text, "SELECT Numb FROM DBO.PRICEMATERIALFSD WHERE KEY_D='FManualCompute'")
        If Not (o Is Nothing) AndAlso Not (o Is DBNull.Value) Then
            Me.TextBoxFFee.Text = o.ToString
            Me.CheckBoxFManual.Checked = True
        End If
        If Not CheckBoxFManual.Checked Then Me.TextBoxFFee.Text = RoundEx(dvalueF, 3).ToString
    End Sub
#End Region

End Class
