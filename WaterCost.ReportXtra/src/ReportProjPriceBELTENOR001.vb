' Builds a unit-price analysis sheet and passes the work to ReportWritePrice.W03, using settings
' held in two stores inherited from ReportBase. One store is an '@'-separated option string read
' with LoadOption and written with SaveOption; the other is a one-character flag read with
' GeteOptionAddPar and written with SaveOptionAddPar. SetReportFormat fills a settings dialog from
' the option string, saves the dialog's result, and asks the fee-display question that sets the
' flag. WriteWorkSheet reads both stores, adds project choices from the user unless running in
' batch mode, and forwards everything to W03.
Option Strict Off
Option Explicit On 

Imports WaterCost.ReportOption
Imports WaterCost.Module
Imports WaterCost.Report
Imports WaterCost.Win
Imports System.Windows.Forms


Public Class ReportProjPriceBELTENOR001
    Inherits WaterCost.Report.ReportBase


    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B01、常规格式1(葛洲坝国外标特殊格式)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表.cll"
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterFileName() As String
        Get
            Return "单价分析表.txt"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        Dim TotalDist As Integer
        Dim parInt As Integer = 0
        Dim parF As Boolean = False
        Dim havethissectionsum As Boolean = True
        Dim blackPapper As Boolean = False
        Dim ProjectBH As Integer
        Dim SelectZB As Integer
        Dim pagen, Prolenth As Integer
        Dim zbstr() As String
        Dim DateDist As Integer
        Dim Res As Boolean
        Dim MyDB As String
        Dim reportWrite As ReportWritePrice

        ' The option fields are used by position. Example: "1@0@50@A B@1@0@0" gives parInt 1, parF
        ' False, Prolenth 50, zbstr {"A","B"}, pagen 1, havethissectionsum True and blackPapper
        ' False.
        Dim option1 As String = Me.LoadOption()

        ' Any exception ends parsing at the field that failed. Later fields keep their declared
        ' defaults, and a Nothing option string leaves every field at its default.
        Try
            Dim OptionPar() As String
            OptionPar = option1.Split(CChar("@"))
            If OptionPar(0) = "1" Then
                parInt = 1
            End If
            If OptionPar(1) = "1" Then
                parF = True
            End If

            Prolenth = Int(OptionPar(2))
            ' zbstr is filled only in the "50" layout. In every other layout it stays Nothing when
            ' passed to W03.
            If OptionPar(2) = "50" Then
                zbstr = OptionPar(3).Split(CChar(" "))
            End If

            pagen = Int(OptionPar(4))

            If OptionPar(5) = "1" Then
                havethissectionsum = False
            End If

            If OptionPar(6) = "1" Then
                blackPapper = True
            End If

        Catch ex As Exception
        End Try

        ' The selection dialog runs only in interactive runs, and its lX and iD values are read
        ' before Close. In batch runs SelectZB is 0 and ProjectBH keeps its default of 0.
        If Not ReportIsBatchCreate Then
            Dim frmProjectSortSel As New frmTableSortSel
            With frmProjectSortSel
                .SQLCON = _item.Connection
                .ShowDialog()
                SelectZB = .lX
                ProjectBH = .iD
            End With
            frmProjectSortSel.Close()
        Else
            SelectZB = 0
        End If

        Dim bNotShowOtherFee As Boolean = False

        ' A stored "0" or "1" skips the question. Any other value asks once and saves the answer,
        ' so later runs reuse it. A Yes answer stores "1" and sets bNotShowOtherFee True.
        Select Case GeteOptionAddPar()
            Case "0"
                bNotShowOtherFee = False
            Case "1"
                bNotShowOtherFee = True
            Case Else
                If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    SaveOptionAddPar("1")

                    bNotShowOtherFee = True
                Else
                    SaveOptionAddPar("0")

                    bNotShowOtherFee = False
                End If
        End Select

        MyDB = _item.TheProperty.DBName
        reportWrite = New ReportWritePrice(_item, bNotShowOtherFee)
        ' TotalDist and DateDist are never assigned here, so W03 receives 0 for both.
        Res = reportWrite.W03(cell, beginSheetIndex, endSheetIndex, TotalDist, Prolenth, pagen, parInt, DateDist, parF, zbstr, havethissectionsum, blackPapper, SelectZB, ProjectBH, 0)

        Return Res
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the dialog produces a new option string that differs from the saved
    ''' one. In every other case it reaches End Function and returns False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim IsEp As String

        Try
            IsEp = Me.LoadOption()
        Catch ex As Exception

        End Try

        Dim FrmReportProjPrice As New frmReportProjPrice

        With FrmReportProjPrice
            ' Prefilling uses the same field positions that WriteWorkSheet parses. A short or
            ' malformed string stops prefilling at the first failing field, and the remaining
            ' controls keep their designer state.
            If IsEp IsNot Nothing Then
                Try
                    Dim OptionPar() As String
                    OptionPar = IsEp.Split(CChar("@"))
                    If OptionPar(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If OptionPar(1) = "1" Then
                        .CheckBoxGlj.Checked = True
                    End If
                    If OptionPar(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf OptionPar(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf OptionPar(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf OptionPar(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf OptionPar(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = OptionPar(3)
                    End If

                    If OptionPar(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If

                    If OptionPar(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If

                    If OptionPar(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If

                    ' Fields 7 and 8 are read only when the string has at least nine fields.
                    ' WriteWorkSheet never reads these two fields.
                    If OptionPar.Length >= 9 Then
                        If OptionPar(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If OptionPar(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If

                Catch ex As Exception
                End Try

            End If

            .ShowDialog()

            ' The fee question is asked and saved after every dialog close, whether or not the
            ' options changed. This overwrites the flag that WriteWorkSheet would otherwise reuse.
            Dim addPar As String = "0"
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                addPar = "1"
            End If
            SaveOptionAddPar(addPar)

            ' When no option string was saved, IsEp is Nothing and Equals returns False. Any
            ' non-Nothing result from the dialog is therefore saved.
            If .st IsNot Nothing AndAlso Not .st.Equals(IsEp) Then
                Me.SaveOption(.st)
                Return True
            End If
        End With
    End Function

End Class
