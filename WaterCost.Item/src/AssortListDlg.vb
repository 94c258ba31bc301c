Imports System.Collections.Specialized
Imports C1.Win.C1FlexGrid
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' Picks mix ratios of the project's ration library in the foundation (GljAssort); after OK
''' SelectedCodes holds the codes of the ticked rows.
''' </summary>
Public Class AssortListDlg
    Inherits WaterCost.Win.InheritsForms

    Private m_Table As DataTable
    Private m_Codes As New StringCollection

    Public ReadOnly Property SelectedCodes() As StringCollection
        Get
            Return m_Codes
        End Get
    End Property

    Public Sub New(ByVal rationSort As Integer)
        MyBase.New()
        InitializeComponent()
        ' The table is a copy, so the added selection column and the ticks never reach GljAssort's
        ' own table.
        m_Table = New GljAssort(rationSort, Nothing).MouduleTable.Copy
        ' Moving Sel to ordinal 0 shifts every original column one to the right, which is why
        ' ButtonOk_Click reads ColGljCode + 1.
        m_Table.Columns.Add("Sel", GetType(Boolean)).SetOrdinal(0)
        For Each row As DataRow In m_Table.Rows
            ' The new column is DBNull in existing rows, and CBool in ButtonOk_Click needs a
            ' Boolean there.
            row(0) = False
        Next
        WinUtility.SetGridFace(m_Grid, True)
        m_Grid.DataSource = m_Table
        Dim captions() As String = {"选择", "代号", "TreeId", "名称", "Spell", "单位", "部位", "混凝土标号", "水泥标号", "级配", "水灰比", "坍落度", "单价", "备注"}
        For i As Integer = 0 To captions.Length - 1
            Dim col As Column = m_Grid.Cols(m_Grid.Cols.Fixed + i)
            col.Caption = captions(i)
            ' Only the tick column can be edited, and caption indexes 2 and 4 stay hidden.
            col.AllowEditing = (i = 0)
            col.Visible = (i <> 2 AndAlso i <> 4)
        Next
        m_Grid.AutoSizeCols()
        m_Grid.Cols(0).Width = 16
    End Sub

    Private Sub TextBoxFind_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFind.TextChanged
        ' Quotes are doubled and [, ] and * are bracketed so typed text matches literally; "a*b"
        ' becomes "a[*]b".
        Dim text As String = System.Text.RegularExpressions.Regex.Replace(TextBoxFind.Text.Replace("'", "''"), "[\[\]*]", "[$0]")
        ' The filter narrows only the view, and ButtonOk_Click walks all rows, so a ticked row
        ' that the filter hides is still returned.
        m_Table.DefaultView.RowFilter = If(text.Length = 0, "", "GljCode LIKE '" & text & "%' OR Name LIKE '%" & text & "%'")
    End Sub

    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOk.Click
        ' Commits a tick still being edited so it reaches the table before the rows are read.
        m_Grid.FinishEditing()
        m_Codes.Clear()
        For Each row As DataRow In m_Table.Rows
            If CBool(row(0)) Then m_Codes.Add(row(GljAssort.ColGljCode + 1).ToString)
        Next
        ' With nothing ticked the dialog stays open.
        If m_Codes.Count = 0 Then Return
        DialogResult = DialogResult.OK
    End Sub

    Friend WithEvents m_Grid As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents TextBoxFind As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOk As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim label As New System.Windows.Forms.Label
        Me.m_Grid = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.TextBoxFind = New System.Windows.Forms.TextBox
        Me.ButtonOk = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        label.SetBounds(10, 13, 60, 16)
        label.Text = "查找"
        Me.TextBoxFind.SetBounds(72, 10, 200, 21)
        Me.TextBoxFind.TabIndex = 0
        Me.m_Grid.SetBounds(10, 40, 620, 340)
        Me.m_Grid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.m_Grid.TabIndex = 1
        Me.ButtonOk.SetBounds(474, 390, 75, 25)
        Me.ButtonOk.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.ButtonOk.TabIndex = 2
        Me.ButtonOk.Text = "确定(&O)"
        Me.ButtonCancel.SetBounds(555, 390, 75, 25)
        Me.ButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.TabIndex = 3
        Me.ButtonCancel.Text = "取消(&C)"
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(640, 424)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {label, Me.TextBoxFind, Me.m_Grid, Me.ButtonOk, Me.ButtonCancel})
        Me.Name = "AssortListDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "从定额库选择配合比"
        CType(Me.m_Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
