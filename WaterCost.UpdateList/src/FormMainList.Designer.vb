Partial Class FormMainList
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtonBegin As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents LabelOldVersion As System.Windows.Forms.Label
    Friend WithEvents LabelNewVersion As System.Windows.Forms.Label
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSoftDir As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormMainList))
        Me.ButtonBegin = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.LabelOldVersion = New System.Windows.Forms.Label
        Me.LabelNewVersion = New System.Windows.Forms.Label
        Me.ProgBar = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblSoftDir = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ButtonBegin
        '
        Me.ButtonBegin.Location = New System.Drawing.Point(194, 164)
        Me.ButtonBegin.Name = "ButtonBegin"
        Me.ButtonBegin.Size = New System.Drawing.Size(89, 23)
        Me.ButtonBegin.TabIndex = 0
        Me.ButtonBegin.Text = "升级"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(302, 164)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(89, 23)
        Me.ButtonCancel.TabIndex = 1
        Me.ButtonCancel.Text = "关闭"
        '
        'LabelOldVersion
        '
        Me.LabelOldVersion.Location = New System.Drawing.Point(26, 20)
        Me.LabelOldVersion.Name = "LabelOldVersion"
        Me.LabelOldVersion.Size = New System.Drawing.Size(197, 18)
        Me.LabelOldVersion.TabIndex = 4
        '
        'LabelNewVersion
        '
        Me.LabelNewVersion.Location = New System.Drawing.Point(26, 48)
        Me.LabelNewVersion.Name = "LabelNewVersion"
        Me.LabelNewVersion.Size = New System.Drawing.Size(197, 18)
        Me.LabelNewVersion.TabIndex = 5
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(21, 125)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(371, 23)
        Me.ProgBar.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(21, 154)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(371, 3)
        Me.Label1.TabIndex = 7
        '
        'lblSoftDir
        '
        Me.lblSoftDir.Location = New System.Drawing.Point(24, 79)
        Me.lblSoftDir.Name = "lblSoftDir"
        Me.lblSoftDir.Size = New System.Drawing.Size(365, 36)
        Me.lblSoftDir.TabIndex = 9
        '
        'FormMainList
        '
        Me.AcceptButton = Me.ButtonBegin
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(413, 203)
        Me.Controls.Add(Me.lblSoftDir)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.LabelNewVersion)
        Me.Controls.Add(Me.LabelOldVersion)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonBegin)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMainList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "清单计价升级程序"
        Me.ResumeLayout(False)

    End Sub
End Class
