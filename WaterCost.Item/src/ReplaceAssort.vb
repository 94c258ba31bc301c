Imports WaterCost.[Module]

''' <summary>
''' A dialog lists the mix codes tied to one ration and lets the user choose a replacement for each
''' selected row, then saves the replacements in a single transaction. The constructor stores the
''' connection and identifiers, then SpecialInitial binds the rows to the grid, builds the drop-down
''' of replacement names and lays out the columns. The Hashtable hs and the string Sname are filled
''' together, so the "{i}" suffix of each drop-down entry keys its gljcode in hs. BeforeEdit allows
''' edits only to the select and replacement-name columns, AfterEdit turns a chosen name into its
''' code, and ButtonOk writes every selected row or none.
''' </summary>
Public Class ReplaceAssort
    Inherits WaterCost.Win.InheritsForms

#Region "定义的变量和常量"

    ''' <summary>
    ''' These constructor values are formatted into every SQL statement the dialog runs.
    ''' </summary>
    Private _PriceId As Object
    Private _RationId As Object
    Private _RationCode As Object
    Private _Conn As SqlClient.SqlConnection
    Private _RationSort As Object

    ''' <summary>
    ''' Column offsets count from the first non-fixed grid column and must follow the column order
    ''' of the table bound in LoadData.
    ''' </summary>
    Public Const ColIsSelect As Integer = 0
    Public Const ColAssortCodeNow As Integer = 1
    Public Const ColAssortNameNow As Integer = 2
    Public Const ColAssortCodeChange As Integer = 3
    Public Const ColAssortNameChange As Integer = 4
    Public Const ColRationID As Integer = 5
    Public Const ColID As Integer = 6

    ''' <summary>
    ''' The leading "|" makes Split return an empty first element, so each caption is read at index
    ''' Col + 1.
    ''' </summary>
    Public Const Captions As String = "|选择|当前代号|当前配合比名称|替换代号|替换配合比名称|RationID|ID"

    ''' <summary>
    ''' Maps a zero-based row position in the GljAssort result to that row's gljcode, matching the
    ''' "{i}" suffix in Sname.
    ''' </summary>
    Private hs As New Hashtable
    Private Sname As String

#End Region

    Sub New(ByVal conn As SqlClient.SqlConnection, _
        ByVal priceId As Object, _
        ByVal rationId As Object, _
        ByVal RationSort As Object, _
        ByVal RationCode As Object)

        MyBase.New()

        '该调用是Windows窗体设计器所必需的。
        InitializeComponent()

        '在 InitializeComponent() 调用之后添加任何初始化
        _PriceId = priceId
        _RationId = rationId
        _Conn = conn
        _RationSort = RationSort
        _RationCode = RationCode

        ' Runs after the fields are assigned because its queries are built from them.
        SpecialInitial()


    End Sub

#Region "窗体初始化"

    Private Sub SpecialInitial()
        If WaterCost.Win.Setting.UITheme = WaterCost.Win.UIConfig.UIThemeEnum.Whidbey Then
            Me.BackColor = System.Drawing.Color.WhiteSmoke
        End If

        '表格设置
        WaterCost.Win.WinUtility.SetGridFace(m_Grid, True)
        m_Grid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

        '加载数据
        LoadData()
        ' Must run before the ComboList assignment at the end, which reads the Sname it builds.
        GetAllAssortNames()

        '设置固定列头
        Dim columns() As String = Captions.Split("|"c)

        '表格列宽设置
        m_Grid.Cols(m_Grid.Cols.Fixed).Width = 16
        m_Grid.Cols(m_Grid.Cols.Fixed + ColIsSelect).Width = 40
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortCodeNow).Width = 56
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortNameNow).Width = 128
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortCodeChange).Width = 56
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortNameChange).Width = 128
        ' A zero width hides the ID columns, but ButtonOk still reads them.
        m_Grid.Cols(m_Grid.Cols.Fixed + ColRationID).Width = 0
        m_Grid.Cols(m_Grid.Cols.Fixed + ColID).Width = 0

        '设置表格标题
        m_Grid.Cols(m_Grid.Cols.Fixed + ColIsSelect).Caption = columns(ColIsSelect + 1)
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortCodeNow).Caption = columns(ColAssortCodeNow + 1)
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortNameNow).Caption = columns(ColAssortNameNow + 1)
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortCodeChange).Caption = columns(ColAssortCodeChange + 1)
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortNameChange).Caption = columns(ColAssortNameChange + 1)
        m_Grid.Cols(m_Grid.Cols.Fixed + ColRationID).Caption = columns(ColRationID + 1)
        m_Grid.Cols(m_Grid.Cols.Fixed + ColID).Caption = columns(ColID + 1)


        '设置表格属性
        m_Grid.Cols(m_Grid.Cols.Fixed + ColAssortNameChange).ComboList = Sname
    End Sub
    Private Sub LoadData()
        Dim strSql As String = String.Format(Resource.Items("SELECT_ASSORT_NEED_CHANGE_ROAD"), _
           _RationId, _RationSort, _RationCode)
        ' The grid columns come from the first table of the result, in its column order.
        m_Grid.DataSource = SqlHelper.ExecuteDataset(_Conn, CommandType.Text, _
                                                           String.Format(strSql, _RationSort, _RationId)).Tables(0)
    End Sub
    Private Sub GetAllAssortNames()
        ' Because rows are ordered by gljcode, index i follows that order.
        Dim strSql As String = "select gljcode,name from   watercostfoundation..GljAssort   where  Rationsort={0} Order BY gljcode"
        Dim dt As DataTable = SqlHelper.ExecuteDataset(_Conn, CommandType.Text, _
                                                  String.Format(strSql, _RationSort)).Tables(0)
        Dim i As Integer
        For i = 0 To dt.Rows.Count - 1
            ' For example, a third row named X appends "|X{2}", and hs(2) holds its gljcode.
            Sname &= "|" & CStr(dt.Rows(i)("name")) & "{" & i.ToString & "}"
            hs.Add(i, dt.Rows(i)("gljcode"))

        Next

    End Sub
#End Region

#Region "窗体数据处理函数"

#End Region

#Region "窗体事件处理函数"

    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        '进行数据库的插入和修改
        Dim i As Integer
        Dim isSelect As Boolean
        Dim codenow, codechange, gljid As Object
        Dim strSql As String
        ' The connection is opened here only if it was closed, and it is closed in Finally only in
        ' that case, so a connection the caller opened stays open.
        Dim opened As Boolean = (_Conn.State <> ConnectionState.Open)
        If opened Then _Conn.Open()
        Dim tran As SqlClient.SqlTransaction = _Conn.BeginTransaction()
        Dim cmd As SqlClient.SqlCommand = _Conn.CreateCommand()
        cmd.Transaction = tran
        cmd.CommandType = CommandType.Text
        Try
            For i = m_Grid.Rows.Fixed To m_Grid.Rows.Count - 1
                isSelect = m_Grid(i, m_Grid.Cols.Fixed + ColIsSelect)
                If isSelect = True Then
                    codechange = m_Grid(i, m_Grid.Cols.Fixed + ColAssortCodeChange)
                    ' A selected row with no replacement throws, and the Catch rolls back the rows
                    ' already written.
                    If codechange Is Nothing OrElse IsDBNull(codechange) OrElse CStr(codechange).Trim() = "" Then
                        Throw New ApplicationException("请为选中的行选择替换配合比")
                    End If
                    codenow = m_Grid(i, m_Grid.Cols.Fixed + ColAssortCodeNow)
                    gljid = m_Grid(i, m_Grid.Cols.Fixed + ColID)
                    ' Each selected row runs three resource-defined statements, in this order,
                    ' inside the same transaction.
                    strSql = String.Format(Resource.Items("UPDATE_ASSORT_EXISTS_ROAD"), _RationSort, codenow, codechange, _RationId, _RationCode)
                    cmd.CommandText = strSql
                    cmd.ExecuteNonQuery()

                    strSql = String.Format(Resource.Items("INSERT_ASSORT_NOEXISTS_ROAD"), _RationId, _RationSort, codechange, _RationCode)
                    cmd.CommandText = strSql
                    cmd.ExecuteNonQuery()

                    strSql = String.Format(Resource.Items("UPDATE_ITEM_ASSORT_CHANGED"), codechange, gljid)
                    cmd.CommandText = strSql
                    cmd.ExecuteNonQuery()

                End If
            Next
            tran.Commit()
        Catch ex As Exception
            tran.Rollback()
            MessageBox.Show(ex.Message)
            ' Returning here skips Me.Close, so the dialog stays open for correction, while
            ' Finally still runs.
            Return
        Finally
            If opened Then _Conn.Close()
        End Try

        Me.Close()
    End Sub

    Private Sub m_Grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.AfterEdit
        Select Case e.Col - m_Grid.Cols.Fixed
            Case ColAssortNameChange

                Dim str As String = m_Grid(e.Row, e.Col)
                Dim index As Integer = -1
                ' Parses only when both braces are present and "{" comes before "}".
                If str.IndexOf("{") >= 0 And str.IndexOf("}") >= 0 And str.IndexOf("{") < str.IndexOf("}") Then
                    Try
                        ' The substring is converted to Integer implicitly, so non-numeric text
                        ' throws, is ignored, and index stays -1.
                        index = str.Substring(str.IndexOf("{") + 1, str.IndexOf("}") - str.IndexOf("{") - 1)
                    Catch ex As Exception

                    End Try

                End If

                ' For example, "X{2}" sets the code to hs(2), while index -1 finds no key, so the
                ' Hashtable returns Nothing and the cell is cleared.
                m_Grid(e.Row, ColAssortCodeChange + m_Grid.Cols.Fixed) = hs(index)

        End Select

    End Sub

    Private Sub m_Grid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_Grid.BeforeEdit
        Select Case e.Col - m_Grid.Cols.Fixed
            ' The replacement code column is left read-only because AfterEdit fills it from the
            ' chosen name.
            Case ColIsSelect, ColAssortNameChange
                e.Cancel = False
            Case Else
                e.Cancel = True
        End Select
    End Sub

#End Region

#Region "菜单事件处理"

#End Region

End Class
