' Computes three unit prices for the form, D, F and S, and saves each one to its parameter store
' and to a row of dbo.PriceMaterial. ComputeFSD runs the sections in the order D, F, S. For each
' section it runs a stored procedure where there is one, reloads and rebinds the detail grids,
' locks columns, then calls the matching Compute method. Each Compute method sums grid column
' Fixed+6 and combines that sum with named ComputeItem values from m_DHTable, m_FHTable or
' m_SHTable. When a section's Manual checkbox is checked, its formula is skipped and the typed
' price is stored instead.
Imports WaterCost.Module
Imports WaterCost.Win

Partial Public Class FormFSD
    Inherits WaterCost.Win.InheritsForms
#Region " Windows 窗体设计器生成的代码 "

#End Region


    ''' <summary>
    ''' The D procedure must run before m_DDetail.ReLoad so the grid shows its output, and rebinding
    ''' must come before the column settings because those columns belong to the newly bound grid.
    ''' </summary>
    Public Sub ComputeFSD()
        Me.Cursor = Cursors.WaitCursor
        SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[DBO].[PR_PriceMaterialFSD_ComputeD]")
        Me.m_DDetail.ReLoad()
        Me.m_DHelper.BeginBinding(GridDDetail, m_DDetail)
        ' Columns Fixed+0, +1, +4 and +6 are made read-only so the summed column Fixed+6 can only
        ' change through the database, and column Fixed+3 is hidden.
        Me.GridDDetail.Cols(GridDDetail.Cols.Fixed + 1).AllowEditing = False
        Me.GridDDetail.Cols(GridDDetail.Cols.Fixed + 0).AllowEditing = False
        Me.GridDDetail.Cols(GridDDetail.Cols.Fixed + 6).AllowEditing = False
        Me.GridDDetail.Cols(GridDDetail.Cols.Fixed + 4).AllowEditing = False
        Me.GridDDetail.Cols(GridDDetail.Cols.Fixed + 3).Visible = False
        ComputeD()


        ' This single procedure runs before the FKY, FSB and S grids are reloaded. The S section
        ' has no procedure of its own and reads whatever is in the database at that point.
        SqlHelper.ExecuteNonQuery(m_conn, CommandType.StoredProcedure, "[DBO].[PR_PriceMaterialFSD_ComputeFS]")
        Me.m_FKYDetail.ReLoad()
        Me.m_FKYHelper.BeginBinding(GridFKY, m_FKYDetail)
        Me.m_FSBDetail.ReLoad()
        Me.m_FSBHelper.BeginBinding(GridFSB, m_FSBDetail)
        Me.GridFKY.Cols(GridFKY.Cols.Fixed + 1).AllowEditing = False
        Me.GridFKY.Cols(GridFKY.Cols.Fixed + 0).AllowEditing = False
        Me.GridFKY.Cols(GridFKY.Cols.Fixed + 6).AllowEditing = False
        Me.GridFKY.Cols(GridFKY.Cols.Fixed + 4).AllowEditing = False
        Me.GridFKY.Cols(GridFKY.Cols.Fixed + 3).Visible = False

        Me.GridFSB.Cols(GridFSB.Cols.Fixed + 1).AllowEditing = False
        Me.GridFSB.Cols(GridFSB.Cols.Fixed + 0).AllowEditing = False
        Me.GridFSB.Cols(GridFSB.Cols.Fixed + 6).AllowEditing = False
        Me.GridFSB.Cols(GridFSB.Cols.Fixed + 4).AllowEditing = False
        Me.GridFSB.Cols(GridFSB.Cols.Fixed + 3).Visible = False
        ComputeF()


        Me.m_SDetail.ReLoad()
        Me.m_SHelper.BeginBinding(GridSDetail, m_SDetail)
        Me.GridSDetail.Cols(GridSDetail.Cols.Fixed + 1).AllowEditing = False
        Me.GridSDetail.Cols(GridSDetail.Cols.Fixed + 0).AllowEditing = False
        Me.GridSDetail.Cols(GridSDetail.Cols.Fixed + 6).AllowEditing = False
        Me.GridSDetail.Cols(GridSDetail.Cols.Fixed + 4).AllowEditing = False
        ' Unlike the other grids, column Fixed+3 here stays visible but is locked.
        Me.GridSDetail.Cols(GridSDetail.Cols.Fixed + 3).AllowEditing = False

        ComputeS()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The manual price is saved under "FManualCompute" and written to C110020, the same row that
    ''' the computed F_FFEE updates.
    ''' </summary>
    Private Sub ComputeF()
        Dim total, oilman As Decimal
        ' In manual mode, text that fails to parse is reported and nothing is saved or written as
        ' the price. The early return leaves every computed item unchanged.
        If CheckBoxFManual.Checked Then
            oilman = 0
            Try
                oilman = Decimal.Parse(TextBoxFFee.Text)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Return
            End Try
            FSDPara.SaveToDB(m_conn, "FManualCompute", oilman)
            SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, _
                String.Format("Update dbo.PriceMaterial Set Price={0} Where MaterialCode='C110020'", oilman))

            Return
        End If

        total = 0
        Dim row As Integer
        ' The loop starts at Rows.Fixed to skip header rows, so a grid with no data rows gives a
        ' total of 0.
        For row = Me.GridFKY.Rows.Fixed To Me.GridFKY.Rows.Count - 1
            total += Convert.ToDecimal(Me.GridFKY(row, GridFKY.Cols.Fixed + 6))
        Next row
        ' The intermediate value is saved only when SetData returns True. The final F_FFEE is
        ' saved on every pass.
        If CType(m_FHTable("F_KYTS"), ComputeItem).SetData(total) Then
            FSDPara.SaveToDB(m_conn, "F_KYTS", total)
        End If


        total = 0
        For row = Me.GridFSB.Rows.Fixed To Me.GridFSB.Rows.Count - 1
            total += Convert.ToDecimal(Me.GridFSB(row, GridFSB.Cols.Fixed + 6))
        Next row
        If CType(m_FHTable("F_SBZF"), ComputeItem).SetData(total) Then
            FSDPara.SaveToDB(m_conn, "F_SBZF", total)
        End If

        ' The branch depends on whether GridFSB has data rows. With rows, F_SBZF is added to the
        ' numerator; without rows, F_SBZF is left out and F_DWXH is added at the end.
        If Me.GridFSB.Rows.Count > Me.GridFSB.Rows.Fixed Then
            ' A zero F_KYED, a zero F_NLXS or an F_GFSH of 100 would make a divisor zero, so the
            ' price falls back to 0.
            If CType(m_FHTable("F_KYED"), ComputeItem).Numb = 0 OrElse _
               CType(m_FHTable("F_NLXS"), ComputeItem).Numb = 0 OrElse _
               CType(m_FHTable("F_GFSH"), ComputeItem).Numb = 100 Then
                total = 0
            Else
                ' For example, F_KYTS=600, F_SBZF=600, F_KYED=10, F_NLXS=2, F_GFSH=20 and
                ' F_GFTX=0.5 give 1200/(10*60*2)=1, then 1/0.8=1.25, then 1.25+0.5=1.75.
                total = (CType(m_FHTable("F_KYTS"), ComputeItem).Numb + CType(m_FHTable("F_SBZF"), ComputeItem).Numb) _
                      / (CType(m_FHTable("F_KYED"), ComputeItem).Numb * 60 * CType(m_FHTable("F_NLXS"), ComputeItem).Numb) _
                      / (1 - CType(m_FHTable("F_GFSH"), ComputeItem).Numb / 100) _
                      + CType(m_FHTable("F_GFTX"), ComputeItem).Numb
            End If
        Else
            If CType(m_FHTable("F_KYED"), ComputeItem).Numb = 0 OrElse _
               CType(m_FHTable("F_NLXS"), ComputeItem).Numb = 0 OrElse _
               CType(m_FHTable("F_GFSH"), ComputeItem).Numb = 100 Then
                total = 0
            Else
                total = CType(m_FHTable("F_KYTS"), ComputeItem).Numb _
                        / (CType(m_FHTable("F_KYED"), ComputeItem).Numb * 60 * CType(m_FHTable("F_NLXS"), ComputeItem).Numb) _
                        / (1 - CType(m_FHTable("F_GFSH"), ComputeItem).Numb / 100) _
                        + CType(m_FHTable("F_GFTX"), ComputeItem).Numb _
                        + CType(m_FHTable("F_DWXH"), ComputeItem).Numb
            End If
        End If

        CType(m_FHTable("F_FFEE"), ComputeItem).SetData(total)
        FSDPara.SaveToDB(m_conn, "F_FFEE", total)
        SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, _
            String.Format("Update dbo.PriceMaterial Set Price={0} Where MaterialCode='C110020'", total))

        ' The textbox shows the value rounded to 3 places, while the database receives the
        ' unrounded total.
        TextBoxFFee.Text = WinUtility.RoundEx(total, 3).ToString
    End Sub
    ''' <summary>
    ''' Manual mode saves under "SManualCompute" and writes the price to C110030.
    ''' </summary>
    Private Sub ComputeS()
        Dim total, soong, soongman As Decimal
        If CheckBoxSManual.Checked Then
            soongman = 0
            Try
                soongman = Decimal.Parse(TextBoxSFee.Text)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Return
            End Try
            FSDPara.SaveToDB(m_conn, "SManualCompute", soongman)
            SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, _
                String.Format("Update dbo.PriceMaterial Set Price={0} Where MaterialCode='C110030'", soongman))

            Return
        End If

        total = 0
        Dim row As Integer
        For row = Me.GridSDetail.Rows.Fixed To Me.GridSDetail.Rows.Count - 1
            total += Convert.ToDecimal(Me.GridSDetail(row, GridSDetail.Cols.Fixed + 6))
        Next row
        If CType(m_SHTable("S_SBTS"), ComputeItem).SetData(total) Then
            FSDPara.SaveToDB(m_conn, "S_SBTS", total)
        End If

        ' The same divide-by-zero guard applies here. Unlike the F formula, this denominator has
        ' no factor of 60.
        If CType(m_SHTable("S_SBED"), ComputeItem).Numb = 0 OrElse _
           CType(m_SHTable("S_NLXS"), ComputeItem).Numb = 0 OrElse _
           CType(m_SHTable("S_GSSH"), ComputeItem).Numb = 100 Then
            total = 0
        Else
            total = CType(m_SHTable("S_SBTS"), ComputeItem).Numb _
                    / (CType(m_SHTable("S_SBED"), ComputeItem).Numb * CType(m_SHTable("S_NLXS"), ComputeItem).Numb) _
                    / (1 - CType(m_SHTable("S_GSSH"), ComputeItem).Numb / 100) _
                    + CType(m_SHTable("S_GSTX"), ComputeItem).Numb
        End If
        ' S_SJIA holds the price from the grid sum before it is blended in the next steps.
        If CType(m_SHTable("S_SJIA"), ComputeItem).SetData(total) Then
            FSDPara.SaveToDB(m_conn, "S_SJIA", total)
        End If

        ' soong is the S_JBJG plus S_YZTX price, stored as S_YZGS.
        soong = CType(m_SHTable("S_JBJG"), ComputeItem).Numb + CType(m_SHTable("S_YZTX"), ComputeItem).Numb
        If CType(m_SHTable("S_YZGS"), ComputeItem).SetData(soong) Then
            FSDPara.SaveToDB(m_conn, "S_YZGS", soong)
        End If
        ' S_YZBL is the percent weight given to soong. For example, total=2, soong=4 and S_YZBL=25
        ' give 2*75/100 + 4*25/100 = 1.5 + 1 = 2.5.
        total = total * (100 - CType(m_SHTable("S_YZBL"), ComputeItem).Numb) / 100 _
                + soong * CType(m_SHTable("S_YZBL"), ComputeItem).Numb / 100

        CType(m_SHTable("S_SFEE"), ComputeItem).SetData(total)
        FSDPara.SaveToDB(m_conn, "S_SFEE", total)
        SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, _
            String.Format("Update dbo.PriceMaterial Set Price={0} Where MaterialCode='C110030'", total))

        TextBoxSFee.Text = WinUtility.RoundEx(total, 3).ToString
    End Sub

    ''' <summary>
    ''' Manual mode saves under "ManualCompute" and writes to C110010. Only this section uses a key
    ''' without a section prefix.
    ''' </summary>
    Private Sub ComputeD()
        Dim total, layout, layoutman As Decimal
        If CheckBoxManual.Checked Then
            layoutman = 0
            Try
                layoutman = Decimal.Parse(TextBoxDPrice.Text)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Return
            End Try
            FSDPara.SaveToDB(m_conn, "ManualCompute", layoutman)
            SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, _
                String.Format("Update dbo.PriceMaterial Set Price={0} Where MaterialCode='C110010'", layoutman))

            Return
        End If


        total = 0
        Dim row As Integer
        For row = Me.GridDDetail.Rows.Fixed To Me.GridDDetail.Rows.Count - 1
            total += Convert.ToDecimal(Me.GridDDetail(row, GridDDetail.Cols.Fixed + 6))
        Next row

        If CType(m_DHTable("D_TSFY"), ComputeItem).SetData(total) Then
            FSDPara.SaveToDB(m_conn, "D_TSFY", total)
        End If

        ' A zero in either denominator factor, or a D_CYDL or D_DLSH of 100, sets the D_DFEE_CY
        ' price to 0.
        If CType(m_DHTable("D_EDZH"), ComputeItem).Numb = 0 OrElse _
           CType(m_DHTable("D_FDCL"), ComputeItem).Numb = 0 OrElse _
           CType(m_DHTable("D_CYDL"), ComputeItem).Numb = 100 OrElse _
           CType(m_DHTable("D_DLSH"), ComputeItem).Numb = 100 Then
            total = 0
        Else
            ' For example, D_TSFY=800, D_EDZH=100, D_FDCL=10, D_CYDL=20, D_DLSH=0, D_DLXH=0.1 and
            ' D_WXTX=0 give 800/1000=0.8, then 0.8/0.8=1, then 1/1=1, then 1+0.1=1.1.
            total = (CType(m_DHTable("D_TSFY"), ComputeItem).Numb / (CType(m_DHTable("D_EDZH"), ComputeItem).Numb * CType(m_DHTable("D_FDCL"), ComputeItem).Numb)) _
                    / (1 - CType(m_DHTable("D_CYDL"), ComputeItem).Numb / 100) _
                    / (1 - CType(m_DHTable("D_DLSH"), ComputeItem).Numb / 100) _
                    + CType(m_DHTable("D_DLXH"), ComputeItem).Numb _
                    + CType(m_DHTable("D_WXTX"), ComputeItem).Numb
        End If

        If CType(m_DHTable("D_DFEE_CY"), ComputeItem).SetData(total) Then
            FSDPara.SaveToDB(m_conn, "D_DFEE_CY", total)
        End If

        ' Only the two percentages are guarded here. D_DFEE_BASE comes from the stored item and
        ' not from the grid.
        If CType(m_DHTable("D_GYSL"), ComputeItem).Numb = 100 OrElse _
           CType(m_DHTable("D_35SH"), ComputeItem).Numb = 100 Then
            layout = 0
        Else
            layout = CType(m_DHTable("D_DFEE_BASE"), ComputeItem).Numb _
                    / (1 - CType(m_DHTable("D_GYSL"), ComputeItem).Numb / 100) _
                    / (1 - CType(m_DHTable("D_35SH"), ComputeItem).Numb / 100) _
                    + CType(m_DHTable("D_TXF"), ComputeItem).Numb
        End If

        If CType(m_DHTable("D_DFEE_DW"), ComputeItem).SetData(layout) Then
            FSDPara.SaveToDB(m_conn, "D_DFEE_DW", layout)
        End If

        ' D_CY_PERC and D_DW_PERC are applied separately and are not forced to add up to 100. For
        ' example, CY=1.1, DW=0.6, 70 and 30 give 0.77+0.18=0.95, while weights of 70 and 20 would
        ' give 0.89.
        total = total * CType(m_DHTable("D_CY_PERC"), ComputeItem).Numb / 100 _
                + layout * CType(m_DHTable("D_DW_PERC"), ComputeItem).Numb / 100

        ' The final value is saved whether or not SetData reports a change, so the database always
        ' matches the price written below.
        CType(m_DHTable("D_DFEE"), ComputeItem).SetData(total)
        FSDPara.SaveToDB(m_conn, "D_DFEE", total)

        SqlHelper.ExecuteNonQuery(m_conn, CommandType.Text, _
            String.Format("Update dbo.PriceMaterial Set Price={0} Where MaterialCode='C110010'", total))


        ' The price is shown rounded to three places, matching the F and S textboxes.
        TextBoxDPrice.Text = WinUtility.RoundEx(total, 3).ToString
    End Sub
End Class
