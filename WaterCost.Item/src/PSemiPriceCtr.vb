' Shows a three-level master–detail editor: a grid of intermediate prices, the rations of the
' selected price, and the labour/material/machine rows of the selected ration. Moving the row or
' sorting in the price grid runs LoadRation and then LoadDetail, and a change in the ration grid
' runs LoadDetail, so each lower grid is rebound to match the row above it. The m_NowRefresh flag
' is shared by every event handler: while it is True, selection, text and combo events do nothing,
' which lets refreshes and programmatic edits run without setting off reloads or write-backs. The
' owning form supplies the database connection, the command holder, the shared commands and the
' images. It drives this page through the IPageControls members, with XRefresh loading everything
' and XAfterAction enabling commands from the current selections.
Imports WaterCost.Win
Imports WaterCost.Module
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports System.Convert
Public Class PSemiPriceCtr
    Inherits System.Windows.Forms.UserControl
    Implements IPageControls
#Region "variables"
    ''' <summary>
    ''' Owning form; every database call goes through m_Parent.TheItem.Connection, and all toolbars,
    ''' context menus and shared commands are registered on its C1HolderItemChild.
    ''' </summary>
    Private m_Parent As FormItem
    ''' <summary>
    ''' Maps a fee type Id to its CFeeType so UpdatePriceEdit can turn a price row's stored Id back
    ''' into the combo item; LoadFeeType rebuilds it on every refresh.
    ''' </summary>
    Private m_FeeTypes As Hashtable
    ''' <summary>
    ''' Image list taken from the parent; image 3 is the marker drawn on team rows in the detail
    ''' grid.
    ''' </summary>
    Private m_Images As ImageList.ImageCollection

    ''' <summary>
    ''' Data objects for the three grids; each is created on its first load and then reloaded with a
    ''' new key rather than replaced.
    ''' </summary>
    Private m_DataPrice As ProjSemiPrice
    Private m_DataRation As ProjSemiRation
    Private m_DataDetail As ProjSemiRationDetail
    ''' <summary>
    ''' One helper per grid binds its data object to the grid and raises AfterBinding, where the
    ''' column settings are applied again.
    ''' </summary>
    Private m_HelperPrice As GridDataHelper
    Private m_HelperRation As GridDataHelper
    Private m_HelperDetail As GridDataHelper
    ''' <summary>
    ''' Set only through XAllowEdit; decides whether the grids allow editing and which branch of
    ''' XAfterAction enables commands.
    ''' </summary>
    Private m_AllowEdit As Boolean

    ' When no need for control to do action, usually when loading or unloading page
    Private m_NowRefresh As Boolean
    'When editing
    Private _rationDialog As RationDlg
    ''' <summary>
    ''' Dirty flag for the construction plan textbox: TextChanged sets it and Leave clears it, so
    ''' the price row is written once per edit session and not on every keystroke.
    ''' </summary>
    Private _PlaneChange As Boolean
#End Region
#Region "Constructor"
    ''' <summary>
    ''' InitializeComponent must run first because SpecialInitial configures the designer-created
    ''' grids, and m_Parent must be set before SpecialInitial because that method asks it for images
    ''' and toolbars.
    ''' </summary>
    Public Sub New(ByVal p As FormItem)
        InitializeComponent()
        Me.m_Parent = p
        SpecialInitial()
    End Sub
#End Region
    '
#Region "Private Sub"
    ''' <summary>
    ''' One-time setup of grids, editors, toolbars and binding helpers, run with m_NowRefresh True
    ''' so no handler loads data before XRefresh.
    ''' </summary>
    Private Sub SpecialInitial()
        m_NowRefresh = True
        WinUtility.SetGridFace(m_GridPrice, True)
        WinUtility.SetGridFace(m_GridRation, True)
        WinUtility.SetGridFace(m_GridDetail, True)
        m_GridPrice.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        ' Owner drawing is required for m_GridDetail_OwnerDrawCell to run; it handles the team
        ' prompts, hidden values and red warnings.
        m_GridDetail.DrawMode = DrawModeEnum.OwnerDraw
        ' Detail rows keep their bound order, which COMM_UP and COMM_DOWN change by swapping the
        ' first data field.
        m_GridDetail.AllowSorting = AllowSortingEnum.None
        ' Editor for the price code column, attached in AfterBindingPrice; its XPrifix is set to
        ' the character R.
        VEditBoxCode = New WaterCost.Win.VEditBox
        VEditBoxCode.XPrifix = "R"c
        m_FeeTypes = New Hashtable

        ' Images must be fetched before the detail grid paints, since OwnerDrawCell indexes
        ' m_Images.
        m_Images = m_Parent.GetPriceImages()

        ' Each Initial*Bar creates its commands; assigning the WithEvents command fields is what
        ' connects the Handles-based click handlers below.
        Me.PanelToolPrice.Controls.Add(InitialPriceBar())
        PanelToolRation.Controls.Add(Me.InitialRationBar())
        PanelToolDetail.Controls.Add(Me.InitialDetailBar())

        ' The column list starts with "|", so it splits into an empty first entry. The indexes
        ' used in this control match entry n to grid column Cols.Fixed + n - 1 and to data field n
        ' - 1. For example, the fee type is entry 7, grid column Fixed+6 and row(6).
        m_HelperPrice = New WaterCost.Win.GridDataHelper( _
            "ITEM_PROJSEMIPRICE", _
            "|代号|名称|Spell|单位|预算单价|限价|取费类别|ConstructPlan|ColManulaNum|ColMaterialNum|ColMachineNum|备注|使用量".Split("|"), "中间单价")
        m_HelperRation = New WaterCost.Win.GridDataHelper( _
            "ITEM_PROJSEMIRATION", _
            "|RationID|PriceCode|编号|名称|单位|系数(计算式)|Amount|人工系数|材料系数|机械系数|备注".Split("|"), "定额")
        m_HelperDetail = New WaterCost.Win.GridDataHelper( _
            "ITEM_PROJSEMIRATIONDETAIL", _
            "|SmallOrder|GljId|代号|名称|单位|预算单价|LimitPrice|定额数量|调整公式|计算数量|CalSate|备注|人材机类型|Team".Split("|"), "工料机组成")
        ' Column editors, formats and maps are applied in these handlers so they are set again
        ' after every rebinding.
        AddHandler m_HelperPrice.AfterBinding, AddressOf AfterBindingPrice
        AddHandler m_HelperRation.AfterBinding, AddressOf AfterBindingRation
        AddHandler m_HelperDetail.AfterBinding, AddressOf AfterBindingDetail
        m_NowRefresh = False
    End Sub

    ''' <summary>
    ''' Rebinds the ration grid to the price code in the first data column of the current price row.
    ''' If the price grid has no data row, the key stays "". The reload happens only when must is
    ''' True or the code differs from the loaded one. XRefresh calls this with must True first, so
    ''' m_DataRation exists before later calls compare against it.
    ''' </summary>
    Private Sub LoadRation(ByVal must As Boolean)
        Dim priceCodeSelected As Object = ""
        If m_GridPrice.Row >= m_GridPrice.Rows.Fixed AndAlso m_GridPrice.Row < m_GridPrice.Rows.Count Then
            priceCodeSelected = m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 0)
            ' A row without a code has nothing to load, and the fee type and plan editors are left
            ' as they are.
            If priceCodeSelected Is Nothing Then Exit Sub
        End If
        ' Example: clicking another column in the same price row gives an equal code, so the
        ' ration grid is not rebound.
        If must OrElse Not priceCodeSelected.Equals(m_DataRation.PriceCode) Then
            If m_DataRation Is Nothing Then
                m_DataRation = New ProjSemiRation(m_Parent.TheItem.Connection, priceCodeSelected)
            Else
                m_DataRation.PriceCode = priceCodeSelected
                m_DataRation.ReLoad()
            End If
            m_HelperRation.BeginBinding(m_GridRation, m_DataRation)

        End If
        ' Runs even when nothing was reloaded, so the fee type combo and plan textbox always show
        ' the current price row.
        UpdatePriceEdit()
    End Sub


    ''' <summary>
    ''' Same pattern as LoadRation for the detail grid, keyed by the RationID in the first data
    ''' column of the current ration row.
    ''' </summary>
    Private Sub LoadDetail(ByVal must As Boolean)
        ' -1 is the key used when the ration grid has no data row, so the detail grid is bound to
        ' RationId -1.
        Dim rationIdSelected As Object = -1
        If m_GridRation.Row >= m_GridRation.Rows.Fixed _
            AndAlso m_GridRation.Row < m_GridRation.Rows.Count Then

            rationIdSelected = m_GridRation(m_GridRation.Row, m_GridRation.Cols.Fixed + 0)
            If rationIdSelected Is Nothing Then Exit Sub
        End If
        If must OrElse Not rationIdSelected.Equals(m_DataDetail.RationId) Then
            If m_DataDetail Is Nothing Then
                m_DataDetail = New ProjSemiRationDetail(m_Parent.TheItem.Connection, rationIdSelected)
            Else
                m_DataDetail.RationId = rationIdSelected
                m_DataDetail.ReLoad()
            End If
            m_HelperDetail.BeginBinding(m_GridDetail, m_DataDetail)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the combo and the Id lookup from the fee sort reader, using field 0 as the Id and
    ''' field 1 as the name. A duplicate Id makes Hashtable.Add throw; the Finally block still
    ''' closes the reader.
    ''' </summary>
    Private Sub LoadFeeType()
        Me.ComboBoxFeeType.Items.Clear()
        m_FeeTypes.Clear()
        Dim reader As SqlClient.SqlDataReader
        Dim feeType As CFeeType
        reader = ItemFetchFeeSort.GetReader(m_Parent.TheItem.Connection)
        Try
            While reader.Read
                feeType = New CFeeType(reader.GetValue(0), reader.GetString(1))
                Me.ComboBoxFeeType.Items.Add(feeType)
                m_FeeTypes.Add(feeType.Id, feeType)
            End While
        Finally
            reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Copies the fee type Id (field 6) and construction plan (field 7) of the current price row
    ''' into the editors, or clears them when no data row is current. m_NowRefresh is saved and
    ''' restored, not forced back to False, so the change handlers do not write the values back and
    ''' a call made during a refresh keeps the suppression in place.
    ''' </summary>
    Private Sub UpdatePriceEdit()
        If (m_GridPrice.Row >= m_GridPrice.Rows.Fixed) AndAlso (m_GridPrice.Row < m_GridPrice.Rows.Count) Then
            Dim row As DataRow = CType(m_GridPrice.Rows(m_GridPrice.Row).DataSource, DataRowView).Row
            Dim myNowRefresh As Boolean = m_NowRefresh
            m_NowRefresh = True
            ' An Id missing from m_FeeTypes returns Nothing from the Hashtable, which leaves the
            ' combo with no selection.
            Me.ComboBoxFeeType.SelectedItem = m_FeeTypes(row(6))
            Me.TextBoxConsPlane.Text = row(7).ToString
            m_NowRefresh = myNowRefresh
        Else
            Dim myNowRefresh As Boolean = m_NowRefresh
            m_NowRefresh = True
            Me.ComboBoxFeeType.SelectedIndex = -1
            Me.TextBoxConsPlane.Text = ""
            m_NowRefresh = myNowRefresh
        End If
    End Sub

    ''' <summary>
    ''' The detail context menu reuses the toolbar's own commands, so the enabled state set in
    ''' XAfterAction applies to both. The order is link 3, link 4, then link 2 after a separator,
    ''' then link 1.
    ''' </summary>
    Private Sub SetDetailContextMenu(ByVal toolBar As C1ToolBar)
        Dim popup As New C1ContextMenu
        Dim link As C1CommandLink
        link = New C1CommandLink(toolBar.CommandLinks(3).Command)
        popup.CommandLinks.Add(link)
        link = New C1CommandLink(toolBar.CommandLinks(4).Command)
        popup.CommandLinks.Add(link)
        link = New C1CommandLink(toolBar.CommandLinks(2).Command)
        link.Delimiter = True
        popup.CommandLinks.Add(link)
        link = New C1CommandLink(toolBar.CommandLinks(1).Command)
        popup.CommandLinks.Add(link)
        m_Parent.C1HolderItemChild.SetC1ContextMenu(m_GridDetail, popup)
    End Sub
    ''' <summary>
    ''' COMM_FINDINPROJ is created here rather than in InitialPriceBar; assigning the WithEvents
    ''' field connects COMM_FINDINPROJ_Click. Unlike the other commands, it is not added to the
    ''' holder's Commands.
    ''' </summary>
    Private Sub SetSemiPriceContextMenu(ByVal toolBar As C1ToolBar)
        Dim popup As New C1ContextMenu
        Dim link As C1CommandLink
        COMM_FINDINPROJ = New C1Command
        COMM_FINDINPROJ.Text = "在清单或单价中查找"
        link = New C1CommandLink(COMM_FINDINPROJ)
        popup.CommandLinks.Add(link)
        link = New C1CommandLink(toolBar.CommandLinks(1).Command)
        link.Delimiter = True
        popup.CommandLinks.Add(link)
        m_Parent.C1HolderItemChild.SetC1ContextMenu(m_GridPrice, popup)
    End Sub
    ''' <summary>
    ''' In the toolbar from InitialRationBar, link 2 is the delete command, so the ration grid's
    ''' menu has only delete.
    ''' </summary>
    Private Sub SetSemiRationContextMenu(ByVal toolBar As C1ToolBar)
        Dim popup As New C1ContextMenu
        Dim link As C1CommandLink
        link = New C1CommandLink(toolBar.CommandLinks(2).Command)
        popup.CommandLinks.Add(link)
        m_Parent.C1HolderItemChild.SetC1ContextMenu(m_GridRation, popup)
    End Sub

    ''' <summary>
    ''' Fills an empty unit on the current price row from the unit of the first ration row. Example:
    ''' if the price unit is blank and the first ration has unit m3, the price row gets m3. A
    ''' non-empty unit is never overwritten.
    ''' </summary>
    Private Sub SetPriceUnit()
        If m_GridRation.Rows.Count > m_GridRation.Rows.Fixed AndAlso m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 3).ToString.Length = 0 Then
            m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 3) = m_GridRation(m_GridRation.Rows.Fixed, m_GridRation.Cols.Fixed + 4)
        End If
    End Sub

    ''' <summary>
    ''' The price code column gets the custom editor. Budget price (Fixed+4) and limit price
    ''' (Fixed+5) are read-only because they come from the fee analysis. The fee type column shows
    ''' names through a data map taken from the fee sort table.
    ''' </summary>
    Private Sub AfterBindingPrice(ByVal sender As Object, ByVal e As EventArgs)
        m_GridPrice.Cols(m_GridPrice.Cols.Fixed + 0).Editor = VEditBoxCode
        m_GridPrice.Cols(m_GridPrice.Cols.Fixed + 4).Format = "0.00"
        m_GridPrice.Cols(m_GridPrice.Cols.Fixed + 4).AllowEditing = False
        m_GridPrice.Cols(m_GridPrice.Cols.Fixed + 5).AllowEditing = False
        m_GridPrice.Cols(m_GridPrice.Cols.Fixed + 6).DataMap = ItemFetchFeeSort.GetSortMap(m_Parent.TheItem.Connection)
        m_GridPrice.Cols(m_GridPrice.Cols.Fixed + 6).TextAlign = TextAlignEnum.LeftCenter
    End Sub


    ''' <summary>
    ''' Selection changes cascade down both levels unless a refresh is running.
    ''' </summary>
    Private Sub m_GridPrice_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridPrice.AfterRowColChange
        If m_NowRefresh Then Exit Sub
        LoadRation(False)
        LoadDetail(False)
    End Sub

    ''' <summary>
    ''' After a sort a different record can sit under the cursor, so the same cascade runs;
    ''' LoadRation reloads only if the code actually changed.
    ''' </summary>
    Private Sub m_GridPrice_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles m_GridPrice.AfterSort
        If m_NowRefresh Then Exit Sub
        LoadRation(False)
        LoadDetail(False)
    End Sub

    
#Region "Look For In Project"

    ''' <summary>
    ''' Looks up where the current price code is used in the project list and in the price data, and
    ''' shows the results in a modeless dialog.
    ''' </summary>
    Private Sub COMM_FINDINPROJ_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_FINDINPROJ.Click
        Dim priceCode As Object
        priceCode = m_GridPrice(m_GridPrice.Row, m_GridPrice.Cols.Fixed + 0)
        Dim dlg As New FindMateInProj( _
            ProjTable.FindGLJInList(m_Parent.TheItem.Connection, priceCode), _
            ProjPrice.FindMaterInPrice(m_Parent.TheItem.Connection, priceCode), m_Parent)
        dlg.Show()
    End Sub
#End Region

#Region "Ration Grid"

    Private Sub AfterBindingRation(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' The coefficient expression column (Fixed+5) is evaluated by WinUtility.GetResult into the
    ''' Amount column (Fixed+6); the edit is cancelled when GetResult returns False.
    ''' </summary>
    Private Sub m_GridRation_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridRation.ValidateEdit
        If e.Col = m_GridRation.Cols.Fixed + 5 Then
            e.Cancel = Not WinUtility.GetResult(m_GridRation.Editor.Text, m_GridRation(e.Row, m_GridRation.Cols.Fixed + 6), True)
        End If
    End Sub

    ''' <summary>
    ''' A new ration row rebinds the detail grid when its RationID differs from the loaded one.
    ''' </summary>
    Private Sub m_GridRation_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles m_GridRation.AfterRowColChange
        If m_NowRefresh Then Exit Sub
        LoadDetail(False)

    End Sub

    Private Sub m_GridRation_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles m_GridRation.AfterSort
        If m_NowRefresh Then Exit Sub
        LoadDetail(False)
    End Sub

    ''' <summary>
    ''' Only marks the text as changed; the write to the data row waits for Leave.
    ''' </summary>
    Private Sub TextBoxConsPlane_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxConsPlane.TextChanged
        If m_NowRefresh Then Exit Sub
        Me._PlaneChange = True
    End Sub
    ''' <summary>
    ''' Writes the plan text into field 7 of the current price row, once per change; the
    ''' BeginEdit/EndEdit pair commits it as one change.
    ''' </summary>
    Private Sub TextBoxConsPlane_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxConsPlane.Leave
        If m_NowRefresh Then Exit Sub
        If Not Me._PlaneChange Then Exit Sub
        Me._PlaneChange = False
        Dim row As DataRow = CType(m_GridPrice.Rows(m_GridPrice.Row).DataSource, DataRowView).Row
        row.BeginEdit()
        row(7) = Me.TextBoxConsPlane.Text
        row.EndEdit()
    End Sub
    ''' <summary>
    ''' Stores the chosen fee type Id in field 6 of the current price row, or 0 when the combo has
    ''' no selection.
    ''' </summary>
    Private Sub ComboBoxFeeType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxFeeType.SelectedIndexChanged
        If m_NowRefresh Then Exit Sub
        Dim row As DataRow = CType(m_GridPrice.Rows(m_GridPrice.Row).DataSource, DataRowView).Row
        row.BeginEdit()
        If ComboBoxFeeType.SelectedItem Is Nothing Then
            row(6) = 0
        Else
            row(6) = CType(ComboBoxFeeType.SelectedItem, CFeeType).Id
        End If
        row.EndEdit()
    End Sub

#End Region

    ''' <summary>
    ''' Editing the price code (Fixed+0) commits the row and forces a ration reload, because rations
    ''' are keyed by that code. Editing the remark (Fixed+11) is handled below.
    ''' </summary>
    Private Sub m_GridPrice_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridPrice.AfterEdit
        If e.Col = m_GridPrice.Cols.Fixed + 0 Then
            Dim row As DataRow = CType(m_GridPrice.Rows(e.Row).DataSource, DataRowView).Row
            row.EndEdit()
            LoadRation(True)
        End If
        ' If the remark has a "{" before its first "}", all braces are removed and the rest is
        ' used as a material code. Example: "{M01}" becomes M01, and that material's price is set
        ' from this row's budget price and unit. A remark of "}x{" fails the order check and is
        ' ignored.
        If e.Col = m_GridPrice.Cols.Fixed + 11 Then
            Dim row As DataRow = CType(m_GridPrice.Rows(e.Row).DataSource, DataRowView).Row
            row.EndEdit()
            Dim SemiCode As String = m_GridPrice.Rows(e.Row).Item(m_GridPrice.Cols.Fixed + 11) & ""
            If SemiCode.IndexOf("{") >= 0 AndAlso SemiCode.IndexOf("}") >= 0 AndAlso SemiCode.IndexOf("{") < SemiCode.IndexOf("}") Then
                Dim price As Double = m_GridPrice.Rows(e.Row).Item(m_GridPrice.Cols.Fixed + 4)
                SetSslPrice(SemiCode.Replace("{", "").Replace("}", ""), m_GridPrice.Rows(e.Row).Item(m_GridPrice.Cols.Fixed + 3) & "", price)
            End If
        End If

    End Sub

#Region "Detail Grid"
    ''' <summary>
    ''' The first four columns stay visible while scrolling, and the type column shows names through
    ''' MaterialMap. The code (Fixed+2), name (Fixed+3), budget price (Fixed+5) and ration quantity
    ''' (Fixed+7) are read-only. The image on the name cell is aligned right to leave room for its
    ''' text.
    ''' </summary>
    Private Sub AfterBindingDetail(ByVal sender As Object, ByVal e As EventArgs)
        m_GridDetail.Cols.Frozen = 4
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 12).DataMap = ModuleUtility.MaterialMap
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 12).TextAlign = TextAlignEnum.LeftCenter
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 2).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 3).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 7).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 5).AllowEditing = False
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 5).Format = "0.00"
        m_GridDetail.Cols(m_GridDetail.Cols.Fixed + 3).ImageAlign = ImageAlignEnum.RightCenter
    End Sub

    ''' <summary>
    ''' Keeps the adjustment formula (Fixed+8) and the computed quantity (Fixed+9) consistent,
    ''' whichever one is edited.
    ''' </summary>
    Private Sub m_GridDetail_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles m_GridDetail.ValidateEdit
        If e.Col = m_GridDetail.Cols.Fixed + 8 Then
            Dim spj As String = m_GridDetail.Editor.Text.Trim
            ' Text equal to the stored formula is accepted without recalculation.
            If spj.Equals(m_GridDetail(e.Row, e.Col)) Then Exit Sub
            ' An empty formula becomes "*1", and the computed quantity is reset to the ration
            ' quantity.
            If spj.Length = 0 Then
                m_GridDetail.Editor.Text = "*1"
                m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 9) = m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 7)
                e.Cancel = False
            Else
                ' A formula without a leading operator is treated as a multiplier. Example: ration
                ' quantity 2.5 and input 1.2 become "*1.2", and "2.5*1.2" evaluates to 3 in column
                ' Fixed+9. If evaluation fails, the edit is cancelled.
                If Not (spj.StartsWith("*") OrElse spj.StartsWith("-") _
                    OrElse spj.StartsWith("+") OrElse spj.StartsWith("/")) Then
                    spj = "*" & spj
                End If
                Dim t As String = m_GridDetail.GetDataDisplay(e.Row, m_GridDetail.Cols.Fixed + 7) & spj
                If WinUtility.GetResult(t, m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 9), False) Then
                    e.Cancel = False
                    m_GridDetail.Editor.Text = spj
                Else
                    e.Cancel = True
                End If
            End If
        ElseIf e.Col = m_GridDetail.Cols.Fixed + 9 Then
            Try
                Dim num As Decimal
                Dim old As Decimal
                Dim adjust As Decimal
                num = Decimal.Parse(m_GridDetail.Editor.Text)
                old = m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 7)
                If Not num.Equals(m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 9)) Then
                    If old = 0 Then
                        num = WinUtility.RoundEx(num, 4)
                        m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 8) = "+" & num.ToString
                    Else
                        adjust = num / old
                        adjust = WinUtility.RoundEx(adjust, 4)
                        m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 8) = "*" & adjust.ToString
                    End If
                End If
            Catch ex As Exception
                e.Cancel = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' A team row whose choice flag (field 10) is False has no member chosen yet, so every cell in
    ''' it is locked until the team is picked through the name cell. The type column (Fixed+12) can
    ''' be edited only for material or machine rows.
    ''' </summary>
    Private Sub m_GridDetail_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridDetail.BeforeEdit
        If m_NowRefresh Then Exit Sub
        Dim row As DataRow = CType(m_GridDetail.Rows(e.Row).DataSource, DataRowView).Row
        If row(13).ToString.Length > 0 AndAlso Not ToBoolean(row(10)) Then
            e.Cancel = True
            Exit Sub
        End If
        Dim col As Integer = e.Col - m_GridDetail.Cols.Fixed
        If col = 12 Then
            Dim type As Integer = Convert.ToInt32(m_GridDetail(e.Row, e.Col))
            If type = Convert.ToInt32(TypeKind.Materials) OrElse _
                  type = Convert.ToInt32(TypeKind.Machine) Then
                e.Cancel = False
            Else
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing the unit (Fixed+4) looks the budget price and limit price up again for the row's
    ''' code (Fixed+2) under the new unit.
    ''' </summary>
    Private Sub m_GridDetail_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles m_GridDetail.AfterEdit
        Dim col As Integer = e.Col - m_GridDetail.Cols.Fixed
        If col = 4 Then

            m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 5) = m_Parent.TheItem.GetPrice(m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 2), m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 4)) ''Price
            m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 6) = m_Parent.TheItem.GetLimitPrice(m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 2), m_GridDetail(e.Row, m_GridDetail.Cols.Fixed + 4))
        End If
    End Sub
    ''' <summary>
    ''' Display-only rules for the detail grid. An unchosen team row shows a prompt and the marker
    ''' in its name cell and blanks all other cells. A chosen team row keeps the marker. Numeric
    ''' type codes are shown through GljMap. A "*1" formula is hidden, and the price is hidden when
    ''' the unit is "%".
    ''' </summary>
    Private Sub m_GridDetail_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles m_GridDetail.OwnerDrawCell
        If e.Row < m_GridDetail.Rows.Fixed Then Exit Sub
        If e.Col >= m_GridDetail.Cols.Fixed Then
            If m_GridDetail.DataSource Is Nothing Then Exit Sub
            Dim row As DataRow = CType(m_GridDetail.Rows(e.Row).DataSource, DataRowView).Row
            Dim selected As Boolean = False
            Dim isDetailTeam As Boolean

            isDetailTeam = row(13).ToString.Length > 0
            selected = isDetailTeam AndAlso Not ToBoolean(row(10))

            If selected Then
                If e.Col = m_GridDetail.Cols.Fixed + 3 Then
                    e.Text = Resource.Items("PLEASE_SELECT_TEAM", row(13))
                    e.Image = m_Images.Item(3)
                Else
                    e.Text = ""
                End If
            ElseIf e.Col = m_GridDetail.Cols.Fixed + 3 AndAlso isDetailTeam Then
                e.Image = m_Images.Item(3)
            ElseIf e.Col = m_GridDetail.Cols.Fixed + 12 AndAlso Not String.IsNullOrEmpty(e.Text) AndAlso Char.IsDigit(e.Text.Chars(0)) Then
                e.Text = ModuleUtility.GljMap(ToInt32(e.Text)).ToString
            ElseIf e.Col = m_GridDetail.Cols.Fixed + 8 AndAlso row(8).Equals("*1") Then
                e.Text = ""
            ElseIf e.Col = m_GridDetail.Cols.Fixed + 5 AndAlso row(4).Equals("%") Then
                e.Text = ""
                '!!!!!!!!!提醒单价为0
            End If
            ' Paints the warning colours. A price of 0 or less on a row whose unit is not "%"
            ' turns red and shows a note under the mouse. A computed quantity of 0 or less on a
            ' "%" row turns red in the same way. Otherwise any leftover cell style is removed, so
            ' an earlier red does not stay after the value is corrected. Conversion errors are
            ' ignored so painting continues.
            Try
                If e.Col = m_GridDetail.Cols.Fixed + 5 Then
                    If Not CStr(row(4)).Trim.Equals("%") And CDbl(row(5)) <= 0 Then
                        Dim cr1r As CellRange = Me.m_GridDetail.GetCellRange(e.Row, e.Col)
                        cr1r.StyleNew.BackColor = Color.Red '设置单价为0的背景色为红色
                        If Me.m_GridDetail.MouseRow = e.Row AndAlso Me.m_GridDetail.MouseCol = e.Col Then
                            e.Text = "单价=0"
                        End If
                        Exit Sub
                    ElseIf Not Me.m_GridDetail.GetCellStyle(e.Row, e.Col) Is Nothing Then
                        Me.m_GridDetail.SetCellStyle(e.Row, e.Col, CType(Nothing, CellStyle))
                    End If
                ElseIf e.Col = m_GridDetail.Cols.Fixed + 9 Then
                    If CStr(row(4)).Trim.Equals("%") And CDbl(row(9)) <= 0 Then
                        Dim cr1r As CellRange = Me.m_GridDetail.GetCellRange(e.Row, e.Col)
                        cr1r.StyleNew.BackColor = Color.Red '设置计算数量为0的背景色为红色
                        If Me.m_GridDetail.MouseRow = e.Row AndAlso Me.m_GridDetail.MouseCol = e.Col Then
                            e.Text = "数量为0"
                        End If
                    ElseIf Not Me.m_GridDetail.GetCellStyle(e.Row, e.Col) Is Nothing Then
                        Me.m_GridDetail.SetCellStyle(e.Row, e.Col, CType(Nothing, CellStyle))
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' A click on the name cell of a team row opens a drop-down list of that team's rows at the
    ''' cell. Header rows, unbound rows, other columns and non-team rows are ignored. The choice
    ''' comes back through AfterSelectedTeam.
    ''' </summary>
    Private Sub m_GridDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_GridDetail.Click
        Dim lRow As Integer = m_GridDetail.MouseRow
        Dim lCol As Integer = m_GridDetail.MouseCol
        If lRow < 1 OrElse lCol < 1 OrElse m_GridDetail.Rows(lRow).DataSource Is Nothing Then Exit Sub
        If lCol <> m_GridDetail.Cols.Fixed + 3 Then Exit Sub
        Dim row As DataRow = CType(m_GridDetail.Rows(lRow).DataSource, DataRowView).Row
        If row(13).ToString.Length = 0 Then Exit Sub
        Dim dlg As DropGridDlg
        dlg = New DropGridDlg(New AfterSelectedHandler(AddressOf AfterSelectedTeam), m_GridDetail, _
            m_GridDetail.GetCellRect(lRow, lCol), m_DataDetail.GetTeamTable(row), 5, m_GridDetail(lRow, m_GridDetail.Cols.Fixed + 1))
        dlg.Show()
    End Sub

    ''' <summary>
    ''' Returns focus to the owning form after the drop-down closes. A Nothing row leaves the data
    ''' unchanged; otherwise the chosen team row is applied and the detail grid is forced to rebind
    ''' so its drawing and locks update.
    ''' </summary>
    Private Sub AfterSelectedTeam(ByVal row As DataRow)
        Me.m_Parent.BringToFront()
        Me.m_Parent.Activate()
        Me.m_Parent.Focus()
        If row Is Nothing Then Exit Sub
        m_DataDetail.SeleteTeamRow(row)
        LoadDetail(True)
    End Sub

#End Region


    ''' <summary>
    ''' Command fields are created in the Initial*Bar functions, and assigning them connects their
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents COMM_ADDRATION As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_NEWRATION As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_DELETERATION As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_FINDINPROJ As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_VIEWPRICEFEE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_VIEWRATIONFEE As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_UP As C1.Win.C1Command.C1Command
    Friend WithEvents COMM_DOWN As C1.Win.C1Command.C1Command
    ''' <summary>
    ''' 设置定额工具的使用状态
    ''' </summary>
    ''' <param name="b"></param>
    ''' <remarks></remarks>
    Private Sub SetRationToolbar(ByVal b As Boolean)
        Me.COMM_ADDRATION.Enabled = b
        Me.COMM_DELETERATION.Enabled = b
    End Sub
    ''' <summary>
    ''' Adapts the parent's standard toolbar: it renames the first link and removes the original
    ''' fourth- and third-from-last links. Example: links a,b,c,d,e become a,d,e after RemoveAt(2)
    ''' and then RemoveAt(1). The price analysis link is then appended, and the context menu is
    ''' built from the result.
    ''' </summary>
    Private Function InitialPriceBar() As C1ToolBar
        COMM_VIEWPRICEFEE = New C1.Win.C1Command.C1Command()
        m_Parent.C1HolderItemChild.Commands.Add(COMM_VIEWPRICEFEE)
        COMM_VIEWPRICEFEE.Text = "单价分析"
        COMM_VIEWPRICEFEE.ToolTipText = "分析单价费用"
        COMM_VIEWPRICEFEE.ImageIndex = 24
        Dim link_viewfee As New C1CommandLink(COMM_VIEWPRICEFEE)
        link_viewfee.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        Dim toolbar As C1ToolBar = m_Parent.CreateToolbar()
        toolbar.CommandLinks(0).ToolTipText = "添加中间单价"
        toolbar.CommandLinks(0).Text = "添加中间单价"
        toolbar.CommandLinks.RemoveAt(toolbar.CommandLinks.Count - 3)
        toolbar.CommandLinks.RemoveAt(toolbar.CommandLinks.Count - 3)
        toolbar.CommandLinks.Add(link_viewfee)

        SetSemiPriceContextMenu(toolbar)
        Return toolbar
    End Function
    ''' <summary>
    ''' The four ration commands are registered on the parent's holder and added in the order add,
    ''' new, delete, analysis; SetSemiRationContextMenu relies on delete being at index 2.
    ''' </summary>
    Private Function InitialRationBar() As C1ToolBar
        COMM_ADDRATION = New C1.Win.C1Command.C1Command
        COMM_NEWRATION = New C1.Win.C1Command.C1Command
        COMM_DELETERATION = New C1.Win.C1Command.C1Command
        COMM_VIEWRATIONFEE = New C1.Win.C1Command.C1Command
        m_Parent.C1HolderItemChild.Commands.Add(COMM_ADDRATION)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_NEWRATION)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_DELETERATION)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_VIEWRATIONFEE)

        COMM_ADDRATION.ImageIndex = 1
        COMM_ADDRATION.Text = "添加定额"
        COMM_NEWRATION.ImageIndex = 30
        COMM_NEWRATION.Text = "新建定额"
        COMM_DELETERATION.ImageIndex = 0
        COMM_DELETERATION.Text = "删除"

        COMM_VIEWRATIONFEE.Text = "子单价分析"
        COMM_VIEWRATIONFEE.ToolTipText = "分析子单价费用"
        COMM_VIEWRATIONFEE.ImageIndex = 24

        Dim link_add As New C1CommandLink(COMM_ADDRATION)
        link_add.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        Dim link_new As New C1CommandLink(COMM_NEWRATION)
        link_new.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        Dim link_delete As New C1CommandLink(COMM_DELETERATION)
        link_delete.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        Dim link_viewfee As New C1CommandLink(COMM_VIEWRATIONFEE)
        link_viewfee.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage

        Dim toolbar As C1ToolBar
        link_add.ToolTipText = "添加定额"
        toolbar = New C1ToolBar
        ' Setting the holder lets the toolbar's links use the parent's registered commands.
        toolbar.CommandHolder = m_Parent.C1HolderItemChild
        toolbar.CommandLinks.Add(link_add)
        toolbar.CommandLinks.Add(link_new)
        toolbar.CommandLinks.Add(link_delete)
        toolbar.CommandLinks.Add(link_viewfee)
        toolbar.AutoSize = True
        toolbar.Movable = False
        toolbar.Size = New System.Drawing.Size(174, 24)
        toolbar.Text = "通用"

        SetSemiRationContextMenu(toolbar)
        Return toolbar

    End Function

    ''' <summary>
    ''' Up and down are appended after the parent's detail toolbar links, with a separator before
    ''' up; the context menu is built only after they are added.
    ''' </summary>
    Private Function InitialDetailBar() As C1ToolBar

        COMM_UP = New C1.Win.C1Command.C1Command()
        COMM_DOWN = New C1.Win.C1Command.C1Command()
        m_Parent.C1HolderItemChild.Commands.Add(COMM_UP)
        m_Parent.C1HolderItemChild.Commands.Add(COMM_DOWN)

        COMM_UP.Text = "上移"
        COMM_UP.ImageIndex = 19
        COMM_DOWN.Text = "下移"
        COMM_DOWN.ImageIndex = 20


        Dim linkup As New C1CommandLink(COMM_UP)
        Dim linkdown As New C1CommandLink(COMM_DOWN)
        linkup.Delimiter = True
        linkup.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        linkdown.ButtonLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        Dim toolbar As C1ToolBar
        toolbar = m_Parent.CreateDetailToolBar()
        toolbar.CommandLinks(0).Text = "添加人材机"
        toolbar.CommandLinks.Add(linkup)
        toolbar.CommandLinks.Add(linkdown)
        SetDetailContextMenu(toolbar)

        Return toolbar
    End Function

    ''' <summary>
    ''' The ration dialog is created once and reused, and its DoType is seeded from the plan
    ''' textbox. On OK, the order numbers and prices are recomputed, rations and details are
    ''' reloaded and matched, and the price unit is filled, all with m_NowRefresh True so no cascade
    ''' runs in between.
    ''' </summary>
    Private Sub COMM_ADDRATION_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_ADDRATION.Click
        If _rationDialog Is Nothing Then
            _rationDialog = New RationDlg(Me.m_HelperRation, Me.m_HelperDetail, Me.m_Parent, True, False, "")
        End If
        _rationDialog.DoType = Me.TextBoxConsPlane.Text
        If _rationDialog.ShowDialog() = DialogResult.OK Then
            Me.Cursor = Cursors.WaitCursor
            Me.m_NowRefresh = True
            m_DataDetail.UpdateOrder()
            m_DataDetail.UpdateAllPrice()
            LoadRation(True)
            ProjRation.Match(m_Parent.TheItem.Connection)
            LoadDetail(True)
            SetPriceUnit()
            ' m_NowRefresh must be False again before the Leave handler is called directly, or it
            ' would exit without writing the plan. The write happens only if setting the text
            ' actually raised TextChanged.
            m_NowRefresh = False
            Me.TextBoxConsPlane.Text = _rationDialog.DoType
            TextBoxConsPlane_Leave(Nothing, Nothing)
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Appends a blank ration row. Row errors raised by the data object are reported through
    ''' ParseError; otherwise the detail grid is rebound.
    ''' </summary>
    Private Sub COMM_NEWRATION_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_NEWRATION.Click
        Dim row As DataRow = m_DataRation.GetNextEmptyRow()
        m_DataRation.MouduleTable.Rows.Add(row)
        If row.HasErrors Then
            ErrorUtility.ParseError(row, m_DataRation, DataRowAction.Add, False)
        Else
            LoadDetail(True)
        End If
    End Sub


    ''' <summary>
    ''' Deletes the selected ration rows through the helper and forces the detail grid to follow the
    ''' new current ration.
    ''' </summary>
    Private Sub COMM_DELETERATION_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DELETERATION.Click
        WinUtility.DeleteSelectedData(m_HelperRation)
        LoadDetail(True)
    End Sub
    ''' <summary>
    ''' Moves a detail row up by swapping field 0 (the order value) with the row above and moving
    ''' the cursor with it. Example: order values 2 and 3 are exchanged. The first data row cannot
    ''' move.
    ''' </summary>
    Private Sub COMM_UP_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_UP.Click
        If m_GridDetail.Row - 1 < m_GridDetail.Rows.Fixed Then Exit Sub

        Dim Row As Integer = m_GridDetail.Row
        Dim temp As Object

        Dim row1 As DataRow = CType(m_GridDetail.Rows(m_GridDetail.Row).DataSource, DataRowView).Row
        Dim row2 As DataRow = CType(m_GridDetail.Rows(m_GridDetail.Row - 1).DataSource, DataRowView).Row

        temp = row1(0)
        row1(0) = row2(0)
        row2(0) = temp

        m_GridDetail.Row = Row - 1
    End Sub
    ''' <summary>
    ''' Mirror of COMM_UP_Click; the last row cannot move down.
    ''' </summary>
    Private Sub COMM_DOWN_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_DOWN.Click

        If m_GridDetail.Row + 1 > m_GridDetail.Rows.Count - 1 Then Exit Sub
        Dim Row As Integer = m_GridDetail.Row
        Dim temp As Object

        Dim row1 As DataRow = CType(m_GridDetail.Rows(m_GridDetail.Row).DataSource, DataRowView).Row
        Dim row2 As DataRow = CType(m_GridDetail.Rows(m_GridDetail.Row + 1).DataSource, DataRowView).Row

        temp = row1(0)
        row1(0) = row2(0)
        row2(0) = temp

        m_GridDetail.Row = Row + 1
    End Sub

    ''' <summary>
    ''' Opens the fee analysis for the whole price, using its name (Fixed+1), code and fee type,
    ''' with no ration. When the dialog closes, its limit and budget results are written back into
    ''' the price row.
    ''' </summary>
    Private Sub COMM_VIEWPRICEFEE_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_VIEWPRICEFEE.Click
        Dim Fee As New SemiFeeDlg(Me.m_Parent.TheItem.Connection, _
                               m_GridPrice(Me.m_GridPrice.Row, m_GridPrice.Cols.Fixed + 1).ToString, _
                               m_DataRation.PriceCode, _
                               Nothing, _
                               Me.m_GridPrice(Me.m_GridPrice.Row, m_GridPrice.Cols.Fixed + 6))
        Fee.ShowDialog()
        m_GridPrice(Me.m_GridPrice.Row, m_GridPrice.Cols.Fixed + 5) = Fee.LimitResultPrice
        m_GridPrice(Me.m_GridPrice.Row, m_GridPrice.Cols.Fixed + 4) = Fee.ResultPrice
    End Sub
    ''' <summary>
    ''' Same analysis limited to the current ration; nothing is written back.
    ''' </summary>
    Private Sub COMM_VIEWRATIONFEE_Click(ByVal sender As Object, ByVal e As C1.Win.C1Command.ClickEventArgs) Handles COMM_VIEWRATIONFEE.Click
        Dim Fee As New SemiFeeDlg(Me.m_Parent.TheItem.Connection, _
                                   m_GridPrice(Me.m_GridPrice.Row, m_GridPrice.Cols.Fixed + 1).ToString, _
                                   m_DataRation.PriceCode, m_DataDetail.RationId, _
                                   Me.m_GridPrice(Me.m_GridPrice.Row, m_GridPrice.Cols.Fixed + 6))
        Fee.ShowDialog()

    End Sub
#End Region

    ''' <summary>
    ''' Colours the budget price cell red on every price row whose code appears in the first column
    ''' of the table returned by GetsemiPriceCodeWrong; the inner loop stops at the first match.
    ''' Errors are ignored.
    ''' </summary>
    Private Sub CheckPriceWrongRed()
        Try
            Dim dt As DataTable
            dt = m_Parent.TheItem.GetsemiPriceCodeWrong()
            If dt.Rows.Count <= 0 Then Exit Sub
            Dim i As Integer, PriceCode As String, ii As Integer
            Dim cr1r As CellRange
            For i = m_GridPrice.Rows.Fixed To m_GridPrice.Rows.Count - 1
                PriceCode = CStr(Me.m_GridPrice.Rows(i)(0 + m_GridPrice.Cols.Fixed))
                For ii = 0 To dt.Rows.Count - 1
                    If CStr(dt.Rows(ii)(0)) = PriceCode Then
                        cr1r = Me.m_GridPrice.GetCellRange(i, m_GridPrice.Cols.Fixed + 4)
                        cr1r.StyleNew.BackColor = Color.Red
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sets the price of each PriceMaterial row with this material code to the given price divided
    ''' by the ratio of the two unit factors from FUN_GetUnitPreNum. Example: factors 1000 for the
    ''' material's unit and 1 for SemiUnit turn a price of 5 into 0.005.
    ''' </summary>
    Private Sub SetSslPrice(ByVal MaterialCode As String, ByVal SemiUnit As String, ByVal price As Double)
        Dim Sql As String = "UPDATE dbo.PriceMaterial SET PRICE =@Price/(dbo.FUN_GetUnitPreNum(unit)/dbo.FUN_GetUnitPreNum(@SemiUnit)) WHERE MaterialCode=@MaterialCode "
        SqlHelper.ExecuteNonQuery(Me.m_Parent.TheItem.Connection, CommandType.Text, Sql, _
            New SqlClient.SqlParameter("@Price", price), _
            New SqlClient.SqlParameter("@SemiUnit", SemiUnit), _
            New SqlClient.SqlParameter("@MaterialCode", MaterialCode))
    End Sub

#Region "IPageControl"
    ''' <summary>
    ''' Full reload with events suppressed. The price data is created or reloaded and bound, then
    ''' fee types, rations and details are loaded in that order. The limit price column is hidden by
    ''' setting its width to 0 when the project does not limit material prices.
    ''' </summary>
    Public Sub XRefresh() Implements WaterCost.Item.IPageControls.XRefresh
        m_NowRefresh = True
        If m_DataPrice Is Nothing Then
            m_DataPrice = New ProjSemiPrice(m_Parent.TheItem.Connection)
        Else
            m_DataPrice.ReLoad()
        End If
        m_HelperPrice.BeginBinding(m_GridPrice, m_DataPrice)
        ' Must come before LoadRation, whose UpdatePriceEdit looks fee types up in m_FeeTypes.
        LoadFeeType()
        LoadRation(True)
        LoadDetail(True)
        If Not m_Parent.TheItem.TheProperty.LimitMaterialPrice Then
            m_GridPrice.Cols(5 + m_GridPrice.Cols.Fixed).Width = 0
        End If
        m_NowRefresh = False
    End Sub

    ''' <summary>
    ''' UpdateState enables commands from the selections as a chain: rations count only when a price
    ''' is selected, and details only when a ration is too. Delete re-syncs the lower grids after
    ''' rows were removed.
    ''' </summary>
    Public Sub XAfterAction(ByVal type As XActionTypeEnum) Implements WaterCost.Item.IPageControls.XAfterAction
        Dim isPriceVisible As Boolean
        Dim isDetailVisible As Boolean
        Dim isRationVisible As Boolean
        Dim isDetailMultiCells As Boolean
        Select Case type
            Case XActionTypeEnum.UpdateState
                If (m_AllowEdit) Then
                    isPriceVisible = m_HelperPrice.SelValid
                    isRationVisible = isPriceVisible AndAlso m_HelperRation.SelValid
                    isDetailVisible = isRationVisible AndAlso m_HelperDetail.SelValid
                    ' True when the detail selection starts and ends on the same row; replace, up
                    ' and down depend on it.
                    isDetailMultiCells = isDetailVisible AndAlso _
                        m_GridDetail.Selection.r1 = m_GridDetail.Selection.r2

                    Me.COMM_FINDINPROJ.Enabled = isPriceVisible
                    m_Parent.COMM_ADD.Enabled = True
                    m_Parent.COMM_DELETE.Enabled = isPriceVisible

                    Me.COMM_ADDRATION.Enabled = isPriceVisible
                    Me.COMM_DELETERATION.Enabled = isRationVisible
                    Me.COMM_NEWRATION.Enabled = isPriceVisible

                    m_Parent.COMM_DETAIL_ADD.Enabled = isRationVisible
                    m_Parent.COMM_DETAIL_DEL.Enabled = isDetailVisible
                    m_Parent.COMM_DETAIL_REPLACE.Enabled = isDetailMultiCells
                    m_Parent.COMM_DETAIL_COPY.Enabled = isDetailVisible
                    m_Parent.COMM_DETAIL_PASTE.Enabled = isRationVisible AndAlso ClipDataRow.CanPaste(m_Parent.TheItem, ClipRowFormatEnum.ProjSemiPriceRationDetail)

                    ' Down is disabled on the last row and up on the first data row, matching the
                    ' guards in the click handlers.
                    COMM_DOWN.Enabled = isDetailMultiCells AndAlso m_GridDetail.Row < m_GridDetail.Rows.Count - 1
                    COMM_UP.Enabled = isDetailMultiCells AndAlso m_GridDetail.Row > m_GridDetail.Rows.Fixed

                    COMM_VIEWPRICEFEE.Enabled = isRationVisible
                    COMM_VIEWRATIONFEE.Enabled = isDetailVisible

                    Me.ComboBoxFeeType.Enabled = isPriceVisible
                    Me.TextBoxConsPlane.ReadOnly = Not isPriceVisible
                Else
                    Me.COMM_FINDINPROJ.Enabled = m_HelperPrice.SelValid
                    Me.COMM_ADDRATION.Enabled = False
                    Me.COMM_NEWRATION.Enabled = False
                    Me.COMM_DELETERATION.Enabled = False
                    Me.COMM_UP.Enabled = False
                    Me.COMM_DOWN.Enabled = False

                    Me.COMM_VIEWPRICEFEE.Enabled = False
                    Me.COMM_VIEWRATIONFEE.Enabled = False

                    Me.ComboBoxFeeType.Enabled = False
                    Me.TextBoxConsPlane.ReadOnly = True
                End If
            Case XActionTypeEnum.Delete
                LoadRation(False)
                LoadDetail(False)
        End Select
    End Sub

    ''' <summary>
    ''' Adds a price through a modal dialog, then re-syncs the lower grids if the current price
    ''' changed.
    ''' </summary>
    Public Sub XAdd() Implements WaterCost.Item.IPageControls.XAdd
        Dim dlg As New ProjSemiPriceDlg(m_DataPrice)
        dlg.ShowDialog()
        LoadRation(False)
        LoadDetail(False)
    End Sub

    ''' <summary>
    ''' Setting the value pushes it to all three grids; the command states follow on the next
    ''' UpdateState.
    ''' </summary>
    Public Property XAllowEdit() As Boolean Implements WaterCost.Item.IPageControls.XAllowEdit
        Get
            Return m_AllowEdit
        End Get
        Set(ByVal Value As Boolean)
            m_AllowEdit = Value
            m_GridRation.AllowEditing = m_AllowEdit
            m_GridPrice.AllowEditing = m_AllowEdit
            m_GridDetail.AllowEditing = m_AllowEdit
        End Set
    End Property

    ''' <summary>
    ''' Copies the selected detail rows, top to bottom, into a table with the same schema.
    ''' AcceptChanges marks them unchanged before they go to the clipboard in the detail-row format.
    ''' </summary>
    Public Sub XCopy(ByVal isMaster As Boolean) Implements WaterCost.Item.IPageControls.XCopy
        Dim set1 As New DataSet()
        Dim table As DataTable = m_DataDetail.MouduleTable.Clone
        Dim i As Integer
        For i = m_GridDetail.Selection.TopRow To m_GridDetail.Selection.BottomRow
            table.ImportRow(CType(m_GridDetail.Rows(i).DataSource, DataRowView).Row)
        Next
        table.AcceptChanges()
        set1.Tables.Add(table)
        ClipDataRow.Copy(m_Parent.TheItem, ClipRowFormatEnum.ProjSemiPriceRationDetail, set1)
    End Sub

    ''' <summary>
    ''' Pastes clipboard rows into the current ration as new detail rows, copying fields by
    ''' position. This relies on the layout matching the clone made in XCopy. Each row with errors
    ''' is reported through ParseError.
    ''' </summary>
    Public Sub XPaste(ByVal isMaster As Boolean) Implements WaterCost.Item.IPageControls.XPaste
        Dim ds As DataSet = ClipDataRow.GetPasteData(m_Parent.TheItem, ClipRowFormatEnum.ProjSemiPriceRationDetail)
        If ds Is Nothing Then Exit Sub
        Dim row As DataRow
        Dim i As Integer
        Dim j As Integer
        For i = 0 To ds.Tables(0).Rows.Count - 1
            row = m_DataDetail.GetNextEmptyRow()
            For j = 0 To row.ItemArray.Length - 1
                row(j) = ds.Tables(0).Rows(i).Item(j)
            Next
            m_DataDetail.MouduleTable.Rows.Add(row)
            If row.HasErrors Then
                ErrorUtility.ParseError(row, m_DataDetail, DataRowAction.Add, True)
            End If
        Next
    End Sub

    Public ReadOnly Property XDetailHelper() As WaterCost.Win.GridDataHelper Implements WaterCost.Item.IPageControls.XDetailHelper
        Get
            Return m_HelperDetail
        End Get
    End Property

    ''' <summary>
    ''' With reAll, the user picks in a dialog between replacing every matching material (choice 2,
    ''' ReplaceItemAll) and the narrower Replace. Both receive the new code, unit, prices, type and
    ''' current RationID, and the detail grid is then rebound. Without reAll, only the current row
    ''' is changed.
    ''' </summary>
    Public Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object) Implements WaterCost.Item.IPageControls.XReplace
        Dim row As DataRow = CType(m_GridDetail.Rows(m_GridDetail.Row).DataSource, DataRowView).Row
        If reAll Then
            Dim Dlg As New dlgReplaceContent(row("Name"), Name)
            Dlg.ShowDialog()
            If Dlg.type = 2 Then
                m_DataDetail.ReplaceItemAll(row("GljCode"), code, unit, _
                m_Parent.TheItem.GetPrice(code, unit), _
                m_Parent.TheItem.GetLimitPrice(code, unit), _
                m_GridRation(m_GridRation.Row, m_GridRation.Cols.Fixed + 0), type)
            Else
                m_DataDetail.Replace(row("GljCode"), code, unit, _
                m_Parent.TheItem.GetPrice(code, unit), _
                m_Parent.TheItem.GetLimitPrice(code, unit), _
                m_GridRation(m_GridRation.Row, m_GridRation.Cols.Fixed + 0), type)
            End If
            LoadDetail(True)
        Else
            ' Ends any pending edit before starting a new one, so code, unit, both prices and type
            ' change as one edit.
            row.EndEdit()
            row.BeginEdit()
            row(2) = code
            row(4) = unit
            row(5) = m_Parent.TheItem.GetPrice(code, unit)
            row(6) = m_Parent.TheItem.GetLimitPrice(code, unit)
            row(12) = type
            row.EndEdit()
            If row.HasErrors Then
                ErrorUtility.ParseError(row, m_DataDetail, DataRowAction.Change, False)
            Else
                LoadDetail(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits any open cell editor in all three grids so pending text reaches the data before the
    ''' parent acts.
    ''' </summary>
    Public Sub XFinishEditing() Implements WaterCost.Item.IPageControls.XFinishEditing
        m_GridRation.FinishEditing()
        m_GridPrice.FinishEditing()
        m_GridDetail.FinishEditing()
    End Sub

    Public ReadOnly Property XHelper() As WaterCost.Win.GridDataHelper Implements WaterCost.Item.IPageControls.XHelper
        Get
            Return m_HelperPrice
        End Get
    End Property

    Public ReadOnly Property XPageType() As CanDoEnum Implements WaterCost.Item.IPageControls.XPageType
        Get
            Return CanDoEnum.ProjSemiPrice
        End Get
    End Property

    ''' <summary>
    ''' This page has no tree, so Nothing is returned.
    ''' </summary>
    Public ReadOnly Property XTreeHelper() As WaterCost.Win.TreeDataHelper Implements WaterCost.Item.IPageControls.XTreeHelper
        Get
            Return Nothing
        End Get
    End Property


    Public Sub XSetTitleVisual(ByVal b As Boolean) Implements WaterCost.Item.IPageControls.XSetTitleVisual
        LabelDetail.Visible = b
        LabelPrice.Visible = b
        LabelRation.Visible = b
    End Sub

    Public Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting) Implements WaterCost.Item.IPageControls.XSetEditableColumnCorlor

    End Sub


    Public Sub XBeforeAction(ByVal type As XActionTypeEnum) Implements WaterCost.Item.IPageControls.XBeforeAction


    End Sub
#End Region
   
End Class
