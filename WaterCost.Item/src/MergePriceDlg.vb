Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' Merges other unit prices into the given one: the list rows applying a ticked price apply the
''' given price instead (its price per list unit, as when applying a price) and the ticked prices
''' are deleted, all in one transaction.
''' </summary>
Public Class MergePriceDlg
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' m_Row is the price kept; m_Table holds every other price of the project with a Sel tick
    ''' column.
    ''' </summary>
    Private m_Row As DataRow
    Private m_Conn As SqlConnection
    Private m_Table As DataTable

    Public Sub New(ByVal row As DataRow, ByVal conn As SqlConnection)
        MyBase.New()
        InitializeComponent()
        m_Row = row
        m_Conn = conn
        LabelTarget.Text = "合并到单价：" & row(ProjPrice.ColPriceCode).ToString & "  " & row(ProjPrice.ColName).ToString & "  " & row(ProjPrice.ColUnit).ToString
        ' The kept price is left out of the query, so it cannot be merged into itself. Sel starts
        ' as 0 in every row and is column 0, PriceID is column 1, matching the captions below.
        m_Table = SqlHelper.ExecuteDataset(conn, CommandType.Text, "SELECT CAST(0 AS bit) AS Sel, PriceID, PriceCode, Name, Unit, Price FROM dbo.ProjPrice " & _
            "WHERE PriceID <> @PriceID ORDER BY SmallOrder", New SqlParameter("@PriceID", row(ProjPrice.ColPriceID))).Tables(0)
        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.DataSource = m_Table
        Dim captions() As String = {"选择", "PriceID", "编号", "名称", "单位", "预算单价"}
        For i As Integer = 0 To captions.Length - 1
            m_Grid.Cols(m_Grid.Cols.Fixed + i).Caption = captions(i)
            ' Only the Sel column is editable, and the PriceID column is hidden.
            m_Grid.Cols(m_Grid.Cols.Fixed + i).AllowEditing = (i = 0)
        Next
        m_Grid.Cols(m_Grid.Cols.Fixed + 1).Visible = False
        m_Grid.AutoSizeCols()
        m_Grid.Cols(0).Width = 16
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' The open tick edit is finished first so the last click reaches m_Table before the ticked
        ' rows are collected; with nothing ticked the dialog stays open.
        m_Grid.FinishEditing()
        Dim ids As New ArrayList
        For Each r As DataRow In m_Table.Rows
            If CBool(r(0)) Then ids.Add(r(1))
        Next
        If ids.Count = 0 Then Return
        If MessageBox.Show("选中的" & ids.Count & "个单价将被删除，套用它们的清单改为套用当前单价。确定合并？", "提示", _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.OK Then Return

        ' The list price is the kept price divided by the unit's number, with 1 when that number
        ' is not positive. Example: price 2500 with a number of 100 gives 25, and a list row with
        ' Amount 3 gets Total 75.00.
        Dim number As Decimal = ModuleUtility.GetPreNumber(m_Row(ProjPrice.ColUnit).ToString)
        If number <= 0 Then number = 1
        Dim listPrice As Decimal = Convert.ToDecimal(m_Row(ProjPrice.ColPrice)) / number
        ' For each ticked price, its list rows are moved to the kept price and then the price is
        ' deleted. Any failure rolls back every step, shows the message and leaves the dialog
        ' open.
        Dim tr As SqlTransaction = m_Conn.BeginTransaction
        Try
            For Each id As Object In ids
                SqlHelper.ExecuteNonQuery(tr, CommandType.Text, "UPDATE dbo.ProjTable SET PriceID = @NewID, Price = @Price, " & _
                    "Total = ROUND(ISNULL(Amount, 0) * @Price, 2) WHERE PriceID = @OldID", New SqlParameter("@NewID", m_Row(ProjPrice.ColPriceID)), _
                    New SqlParameter("@Price", listPrice), New SqlParameter("@OldID", id))
                SqlHelper.ExecuteNonQuery(tr, CommandType.StoredProcedure, "[dbo].[PR_ProjPrice_Delete]", New SqlParameter("@PriceID", id), _
                    New SqlParameter("@UserName", FoundationConnstr.UserName))
            Next
            tr.Commit()
        Catch ex As Exception
            tr.Rollback()
            MessageBox.Show(ex.Message, Resource.Items("KEY_CAPTION_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        ' The caller sees OK only after a committed merge.
        DialogResult = DialogResult.OK
    End Sub

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents LabelTarget As System.Windows.Forms.Label
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.LabelTarget = New System.Windows.Forms.Label
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.LabelTarget.SetBounds(10, 10, 540, 18)
        Me.m_Grid.SetBounds(10, 34, 540, 300)
        Me.m_Grid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.m_Grid.TabIndex = 0
        Me.ButtonOk.SetBounds(394, 344, 75, 25)
        Me.ButtonOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "合并(&O)"
        Me.ButtonCancel.SetBounds(475, 344, 75, 25)
        Me.ButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "取消(&C)"
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(560, 378)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LabelTarget, Me.m_Grid, Me.ButtonOk, Me.ButtonCancel})
        Me.Name = "MergePriceDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "合并单价"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
