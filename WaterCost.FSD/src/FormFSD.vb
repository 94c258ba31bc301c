' A Windows form with three tab pages, D, F and S, each built from panels, splitters, grids and
' buttons, with the F page split into three stacked panels by two splitters. Each page keeps its
' own grid helpers, detail objects and hashtable in private fields. The constructor builds the
' controls, stores the caller's SQL connection and boolean flag, then loads the D, F and S pages
' in that order.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid

Partial Public Class FormFSD
    Inherits WaterCost.Win.InheritsForms

    ''' <summary>
    ''' Controls are declared WithEvents so event handlers in the partial class can bind to them
    ''' through Handles clauses.
    ''' </summary>
    Friend WithEvents TabControlFSD As Crownwood.Magic.Controls.TabControl
    Friend WithEvents TabPageD As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageF As Crownwood.Magic.Controls.TabPage
    Friend WithEvents TabPageS As Crownwood.Magic.Controls.TabPage
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents SplitterH As System.Windows.Forms.Splitter
    Friend WithEvents PanelButtom As System.Windows.Forms.Panel
    Friend WithEvents PanelTopTop As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxDPrice As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxManual As System.Windows.Forms.CheckBox
    Friend WithEvents GridD As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ButtonAdd As System.Windows.Forms.Button
    Friend WithEvents ButtonDel As System.Windows.Forms.Button
    Friend WithEvents GridDDetail As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents ButtonCompute As System.Windows.Forms.Button
    Friend WithEvents PanelFTop As System.Windows.Forms.Panel
    Friend WithEvents SplitterFTop As System.Windows.Forms.Splitter
    Friend WithEvents PanelFMid As System.Windows.Forms.Panel
    Friend WithEvents SplitterFBottom As System.Windows.Forms.Splitter
    Friend WithEvents PanelFBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelFMidTool As System.Windows.Forms.Panel
    Friend WithEvents PanelFBottomTool As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GridF As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents GridFKY As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents GridFSB As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents ButtonFSBDel As System.Windows.Forms.Button
    Friend WithEvents ButtonFSBAdd As System.Windows.Forms.Button
    Friend WithEvents ButtonFKYDel As System.Windows.Forms.Button
    Friend WithEvents ButtonFKYAdd As System.Windows.Forms.Button
    Friend WithEvents PanelSTop As System.Windows.Forms.Panel
    Friend WithEvents SplitterS As System.Windows.Forms.Splitter
    Friend WithEvents PanelSBottom As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel

    ''' <summary>
    ''' State for tab D: one helper, one detail object and one hashtable.
    ''' </summary>
    Private m_DHelper As WaterCost.Win.GridDataHelper
    Private m_DDetail As WaterCost.Module.FSDDetail
    Private m_DHTable As Hashtable
    ''' <summary>
    ''' Tab F has two helper and detail pairs, named for its KY and SB grids, but only one
    ''' hashtable, m_FHTable.
    ''' </summary>
    Private m_FKYHelper As WaterCost.Win.GridDataHelper
    Private m_FSBHelper As WaterCost.Win.GridDataHelper
    Private m_FKYDetail As WaterCost.Module.FSDDetail
    Private m_FSBDetail As WaterCost.Module.FSDDetail
    Private m_FHTable As Hashtable
    Private m_SHelper As WaterCost.Win.GridDataHelper
    Private m_SDetail As WaterCost.Module.FSDDetail
    Private m_SHTable As Hashtable

    Private m_conn As System.Data.SqlClient.SqlConnection
    Private is2014 As Boolean

    ''' <summary>
    ''' Designer component container; it can be Nothing, which Dispose checks before using it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Sub New(ByVal conn As System.Data.SqlClient.SqlConnection, ByVal _is2014 As Boolean)
        MyBase.New()
        InitializeComponent()
        ' The connection and flag are assigned before LoadD, LoadF and LoadS, so those calls see
        ' the caller's values rather than defaults.
        m_conn = conn
        is2014 = _is2014
        LoadD()
        LoadF()
        LoadS()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on explicit disposal; on the finalizer path (disposing
        ' False) managed objects are left alone, while the base Dispose runs in both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
