' Declares shared types for editable pages. Page controls implement a contract that exposes their
' main, tree and detail data helpers and takes add, refresh, copy, paste and replace actions. Two
' enumerations name the action kinds and the clipboard row formats, and a handler signature serves
' find-next events.
Imports System.Xml
Imports System.IO
Imports System.Globalization
Imports System.Xml.Serialization
Imports System.Web.HttpUtility
Imports System.Data
Imports System.Windows.Forms
Imports System.Threading
Imports WaterCost.Module
Imports WaterCost.Win
Imports WaterCost.FSD
Imports C1.Win.C1FlexGrid

Public Interface IPageControls
    ReadOnly Property XPageType() As CanDoEnum
    Property XAllowEdit() As Boolean

    ReadOnly Property XHelper() As GridDataHelper
    ReadOnly Property XTreeHelper() As TreeDataHelper
    ReadOnly Property XDetailHelper() As GridDataHelper

    Sub XAdd()
    Sub XRefresh()
    Sub XFinishEditing()

    ''' <summary>
    ''' Both hooks take the same XActionTypeEnum value, so an implementer can wrap one action kind
    ''' in matching before and after work.
    ''' </summary>
    Sub XBeforeAction(ByVal type As XActionTypeEnum)
    Sub XAfterAction(ByVal type As XActionTypeEnum)

    Sub XCopy(ByVal isMaster As Boolean)
    Sub XPaste(ByVal isMaster As Boolean)

    Sub XReplace(ByVal code As Object, ByVal unit As Object, ByVal type As Object, ByVal reAll As Boolean, ByVal Name As Object)

    Sub XSetTitleVisual(ByVal b As Boolean)

    ' 作用:設置列主鍵列表的顏色
    Sub XSetEditableColumnCorlor(ByVal setting As ItemSetting)
End Interface
Public Enum XActionTypeEnum
    Delete
    DisActive
    TreeDelete
    TreeInsert
    TreeMove
    DetailAdd
    DetailDelete
    UpdateState
End Enum
''' <summary>
''' Each value is set explicitly, with None as zero, so every format keeps a fixed integer code.
''' </summary>
Public Enum ClipRowFormatEnum
    None = 0

    PriceManual = 1
    PriceMaterial = 2

    PriceAssortMaster = 3
    PriceAssortDetail = 4

    PriceMachineMaster = 5
    PriceMachineDetail = 6

    ItemFetchFee = 7
    AppendRation = 8
    AppendRationDetail = 9
    ProjPriceRationDetail = 10
    ProjSemiPriceRationDetail = 11

End Enum

Public Delegate Sub FindNextHandler(ByVal sender As Object, ByVal e As FindEventArgs)
