Imports System.Data.SqlClient
Imports WaterCost.Module
Imports WaterCost.Win

''' <summary>
''' Page for the project's properties: one box per field of the ItemSetup row. Save writes the
''' edits back; it runs when the page is left, when the window closes and before Compute All.
''' </summary>
Public Class PPropertyCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls

    ''' <summary>
    ''' Column and caption. The first, the project name, only shows (Save As renames); bit columns
    ''' get a check box and the date a date box.
    ''' </summary>
    Private Shared ReadOnly Fields As String(,) = { _
        {"ItemName", "项目名称"}, {"ContractCode", "合同编号"}, {"ConstructUnit", "建设单位"}, {"EditUnit", "编制单位"}, _
        {"EditerName", "编制人"}, {"CheckerName", "审核人"}, {"EditTime", "编制日期"}, _
        {"TableDig", "清单合价小数位数"}, {"PRICEDIG", "单价小数位数"}, {"GljAmountDig", "工料机数量小数位数"}, _
        {"GljPriceDig", "工料机单价小数位数"}, {"IsSemi", "单价中单独计列中间单价"}, {"LimitMaterialPrice", "计算材料限价"}}

    ''' <summary>
    ''' Project whose connection the page reads and writes; TheProperty is reloaded from it after
    ''' each save.
    ''' </summary>
    Private m_Item As ItemModule
    ''' <summary>
    ''' Holds the ItemSetup columns in Fields order, so Columns(i) and row(i) match Fields(i, ...).
    ''' It stays Nothing until the first XRefresh, and Save returns early until then.
    ''' </summary>
    Private m_Table As DataTable
    ''' <summary>
    ''' Starts False, so boxes built before XAllowEdit is set are disabled, except the name box.
    ''' </summary>
    Private m_AllowEdit As Boolean
    Friend WithEvents PanelFields As System.Windows.Forms.TableLayoutPanel

    Public Sub New(ByVal item As ItemModule)
        MyBase.New()
        InitializeComponent()
        m_Item = item
    End Sub

    Private Sub InitializeComponent()
        Me.PanelFields = New System.Windows.Forms.TableLayoutPanel
        Me.PanelFields.AutoSize = True
        Me.PanelFields.ColumnCount = 2
        Me.PanelFields.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelFields.Padding = New System.Windows.Forms.Padding(12)
        Me.Controls.Add(Me.PanelFields)
        Me.AutoScroll = True
        Me.Name = "PPropertyCtr"
        Me.Size = New System.Drawing.Size(600, 480)
    End Sub

    ''' <summary>
    ''' Reads the row again and binds a new box for each field to it.
    ''' </summary>
    Public Sub XRefresh() Implements IPageControls.XRefresh
        ' One bracketed name per Fields row, which gives 13 columns in Fields order.
        Dim cols(Fields.GetLength(0) - 1) As String
        For i As Integer = 0 To cols.Length - 1
            cols(i) = "[" & Fields(i, 0) & "]"
        Next
        ' The SELECT has no filter. Save reads only the first row of this result.
        m_Table = SqlHelper.ExecuteDataset(m_Item.Connection, CommandType.Text, "SELECT " & String.Join(", ", cols) & " FROM dbo.ItemSetup").Tables(0)

        PanelFields.SuspendLayout()
        ' Each refresh rebuilds every box against the new table. Controls then alternate label,
        ' box, label, box, and the two-column panel puts each pair on one row.
        PanelFields.Controls.Clear()
        For i As Integer = 0 To cols.Length - 1
            Dim col As DataColumn = m_Table.Columns(i)
            Dim box As Control
            If col.DataType Is GetType(Boolean) Then
                box = New CheckBox With {.AutoSize = True}
                ' With OnPropertyChanged, each change goes into the row at once. A null bit shows
                ' as unchecked, and a null date shows as today.
                box.DataBindings.Add("Checked", m_Table, col.ColumnName, True, DataSourceUpdateMode.OnPropertyChanged, False)
            ElseIf col.DataType Is GetType(DateTime) Then
                box = New DateTimePicker With {.Width = 160}
                box.DataBindings.Add("Value", m_Table, col.ColumnName, True, DataSourceUpdateMode.OnPropertyChanged, DateTime.Today)
            Else
                ' Only index 0, the project name, is read-only.
                box = New TextBox With {.Width = 360, .ReadOnly = (i = 0)}
                box.DataBindings.Add("Text", m_Table, col.ColumnName, True, DataSourceUpdateMode.OnPropertyChanged)
            End If
            ' The name box stays enabled so its text can be selected and copied, even when editing
            ' is off.
            box.Enabled = m_AllowEdit OrElse i = 0
            PanelFields.Controls.Add(New Label With {.Text = Fields(i, 1), .AutoSize = True, .Anchor = AnchorStyles.Left})
            PanelFields.Controls.Add(box)
        Next
        PanelFields.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Writes the changed fields (all but the name) and reloads the project's properties.
    ''' </summary>
    Public Sub Save()
        If m_Table Is Nothing OrElse Not m_AllowEdit Then Return
        ' Pushes any value still pending in a bound box into the row. Without this, the last edit
        ' could leave RowState Unchanged and be skipped.
        Me.BindingContext(m_Table).EndCurrentEdit()
        Dim row As DataRow = m_Table.Rows(0)
        If row.RowState = DataRowState.Unchanged Then Return

        ' Has one entry fewer than Fields, because the name at index 0 is never written. For
        ' example, i = 1 gives "[ContractCode] = @ContractCode" with the value of row(1).
        Dim sets(Fields.GetLength(0) - 2) As String
        Dim paras(sets.Length - 1) As SqlParameter
        For i As Integer = 1 To Fields.GetLength(0) - 1
            sets(i - 1) = String.Format("[{0}] = @{0}", Fields(i, 0))
            paras(i - 1) = New SqlParameter("@" & Fields(i, 0), row(i))
        Next
        ' Like the SELECT, the UPDATE has no WHERE, so it applies to all ItemSetup rows.
        SqlHelper.ExecuteNonQuery(m_Item.Connection, CommandType.Text, "UPDATE dbo.ItemSetup SET " & String.Join(", ", sets), paras)
        ' Marks the row Unchanged, so a later Save with no new edits returns at the RowState
        ' check.
        m_Table.AcceptChanges()
        m_Item.TheProperty.ReloadAll()
    End Sub

    Public Property XAllowEdit() As Boolean Implements IPageControls.XAllowEdit
        Get
            Return m_AllowEdit
        End Get
        Set(ByVal value As Boolean)
            m_AllowEdit = value
            ' The boxes sit at odd indices, and index 1 is the name box, so starting at 3 with
            ' step 2 reaches every other box. With 13 fields there are 26 controls, and i runs 3,
            ' 5, …, 25.
            For i As Integer = 3 To PanelFields.Controls.Count - 1 Step 2
                PanelFields.Controls(i).Enabled = value
            Next
        End Set
    End Property

    Public ReadOnly Property XPageType() As CanDoEnum Implements IPageControls.XPageType
        Get
            Return CanDoEnum.PropertyEnum
        End Get
    End Property

    ''' <summary>
    ''' The page has no grid or tree, so all three helper properties return Nothing.
    ''' </summary>
    Public ReadOnly Property XHelper() As GridDataHelper Implements IPageControls.XHelper
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property XTreeHelper() As TreeDataHelper Implements IPageControls.XTreeHelper
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property XDetailHelper() As GridDataHelper Implements IPageControls.XDetailHelper
        Get
            Return Nothing
        End Get
    End Property

    Public Sub XFinishEditing() Implements IPageControls.XFinishEditing
        ' Finishing edits here means saving, so pending box values reach the database.
        Save()
    End Sub

    ''' <summary>
    ''' The page has no rows, so the row commands FormItem leaves on for an editable page go off.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements IPageControls.XAfterAction
        Select Case type
            Case XActionTypeEnum.DisActive
                ' Leaving the page saves the edits.
                Save()
            Case XActionTypeEnum.UpdateState
                ' When the page is not hosted in a FormItem, no commands are changed.
                Dim f As FormItem = TryCast(FindForm(), FormItem)
                If f Is Nothing Then Return
                f.COMM_ADD.Enabled = False
                f.COMM_IMPORT.Enabled = False
                f.COMM_IMPORTOTHER.Enabled = False
                f.COMM_IMPORTFILE.Enabled = False
                f.COMM_EXPORTFILE.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' These members do nothing, because the page has no rows to add, copy, paste or replace.
    ''' </summary>
    Public Sub XAdd() Implements IPageControls.XAdd
    End Sub

    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements IPageControls.XBeforeAction
    End Sub

    Public Sub XCopy(ByVal isMaster As Boolean) Implements IPageControls.XCopy
    End Sub

    Public Sub XPaste(ByVal isMaster As Boolean) Implements IPageControls.XPaste
    End Sub

    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements IPageControls.XReplace
    End Sub

    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements IPageControls.XSetTitleVisual
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements IPageControls.XSetEditableColumnCorlor
    End Sub
End Class
