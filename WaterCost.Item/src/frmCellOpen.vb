Imports System.Data.SqlClient
Imports WaterCost.Module

''' <summary>
''' 载入备份: lists the backups of one template kept in PROJREPORTBAK (foundation database), newest
''' first; after OK, OpenId is the ReportId of the chosen one.
''' </summary>
Public Class frmCellOpen
    Inherits WaterCost.Win.InheritsForms

    Public OpenId As Integer

    Public Sub New(ByVal templetFile As String)
        MyBase.New()
        InitializeComponent()
        WaterCost.Win.WinUtility.SetGridFace(m_Grid, False)
        m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        ' Binds the backups of templetFile, newest first; the first data column holds the ReportId
        ' that ButtonOk_Click reads back.
        m_Grid.DataSource = SqlHelper.ExecuteDataset(FoundationConnstr.ConnStr, CommandType.Text, _
            "SELECT ReportId AS 编号, Memo AS 备份说明 FROM dbo.PROJREPORTBAK WHERE ReportFileName = @ReportFileName ORDER BY ReportId DESC", _
            New SqlParameter("@ReportFileName", templetFile)).Tables(0).DefaultView
        m_Grid.Cols(0).Width = 16
        m_Grid.AutoSizeCols()
    End Sub

    Private Sub m_Grid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Grid.DoubleClick
        ' A double-click goes through the same row check as the OK button.
        ButtonOk.PerformClick()
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' With no data row selected, e.g. an empty list, the dialog stays open and OpenId keeps
        ' its old value.
        If m_Grid.Row < m_Grid.Rows.Fixed Then Return
        ' Cols.Fixed is the first data column, the 编号 (ReportId) column of the query.
        OpenId = CInt(m_Grid(m_Grid.Row, m_Grid.Cols.Fixed))
        ' ButtonOk has no DialogResult of its own, so OK is set here only after OpenId has been
        ' read.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.m_Grid.Location = New System.Drawing.Point(10, 10)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Size = New System.Drawing.Size(360, 220)
        Me.m_Grid.TabIndex = 0
        Me.ButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonOk.Location = New System.Drawing.Point(204, 240)
        Me.ButtonOk.TabIndex = 1
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancel.Location = New System.Drawing.Point(295, 240)
        Me.ButtonCancel.TabIndex = 2
        Me.ButtonCancel.Text = "取消(&C)"
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(380, 274)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.ButtonOk)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCellOpen"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "载入报表模板备份"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
