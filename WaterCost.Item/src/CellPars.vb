''' <summary>
''' 参数填充: the parameters of the current report (参数名称, 描述). Double-click or 填充 raises
''' FindNext with the parameter name; the template editor writes it into its current cell. Shown
''' modeless, and specialInitial refills it when another report is chosen.
''' </summary>
Public Class CellPars
    Inherits WaterCost.Win.InheritsForms

    Public Class CellFindEventArgs
        Inherits EventArgs
        Private _findKey As String

        Public Sub New(ByVal findKey As String)
            _findKey = findKey
        End Sub

        Public ReadOnly Property FindKey() As String
            Get
                Return _findKey
            End Get
        End Property
    End Class

    ''' <summary>
    ''' FindKey carries the parameter name that the handler writes into its cell.
    ''' </summary>
    Public Event FindNext(ByVal sender As Object, ByVal e As CellFindEventArgs)

    Public Sub New(ByVal table As DataTable)
        MyBase.New()
        InitializeComponent()
        WaterCost.Win.WinUtility.SetGridFace(m_Grid, False)
        m_Grid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        specialInitial(table)
    End Sub

    Public Sub specialInitial(ByVal table As DataTable)
        ' Binding to DefaultView lets a later call swap in another report's parameters without
        ' rebuilding the form.
        m_Grid.DataSource = table.DefaultView
        ' Column 0 is the fixed row-header column.
        m_Grid.Cols(0).Width = 16
        m_Grid.AutoSizeCols()
    End Sub

    Private Sub Fill()
        ' When there is no current data row, such as a Row of -1 or a fixed row, no event is
        ' raised.
        If m_Grid.Row < m_Grid.Rows.Fixed Then Return
        ' The name is taken from the first non-fixed column of the current row.
        RaiseEvent FindNext(Me, New CellFindEventArgs(CStr(m_Grid(m_Grid.Row, m_Grid.Cols.Fixed))))
    End Sub

    Private Sub m_Grid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Grid.DoubleClick
        Fill()
    End Sub

    Private Sub ButtonFill_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonFill.Click
        Fill()
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonFill As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.ButtonFill = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.m_Grid.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom _
                    Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.m_Grid.Location = New System.Drawing.Point(10, 10)
        Me.m_Grid.Name = "m_Grid"
        Me.m_Grid.Size = New System.Drawing.Size(340, 300)
        Me.m_Grid.TabIndex = 0
        Me.ButtonFill.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ButtonFill.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonFill.Location = New System.Drawing.Point(184, 320)
        Me.ButtonFill.TabIndex = 1
        Me.ButtonFill.Text = "填充(&F)"
        Me.ButtonClose.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(275, 320)
        Me.ButtonClose.TabIndex = 2
        Me.ButtonClose.Text = "关闭(&C)"
        Me.ClientSize = New System.Drawing.Size(360, 354)
        Me.Controls.Add(Me.m_Grid)
        Me.Controls.Add(Me.ButtonFill)
        Me.Controls.Add(Me.ButtonClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "CellPars"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "参数填充"
        Me.TopMost = True
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
