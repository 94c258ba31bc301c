' Defines three report entries for the unit-price analysis table, each built on ReportBase and
' differing only in display name, template file and which ReportWritePrice method fills the
' sheets. WriteWorkSheet reads the saved "@"-separated option string, asks for a sort selection
' unless the report is batch-created, settles whether fee-base rows are shown, and passes
' everything to a ReportWritePrice instance. SetReportFormat is its counterpart: it loads the same
' option string into frmReportProjPrice, shows the form, and saves the form's st value back
' through SaveOption. The field order parsed in both methods must therefore stay in step. The
' fee-base choice is kept apart from that string, as an additional parameter read by
' GeteOptionAddPar and written by SaveOptionAddPar.
Imports WaterCost.Report
Imports WaterCost.Module
Imports WaterCost.Win


''' <summary>
''' Report entry that uses the 单价分析表.cll template, writes through W01, and is the only one of the
''' three that asks about showing main-material loss ratios in the remarks column.
''' </summary>
Public Class ReportProjPrice
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    ''' <summary>
    ''' Only the display name and template vary between the three classes; ReportSortName,
    ''' ParameterFileName and ReportModelSortName return the same values in all of them, so they
    ''' share one table group and one parameter file name.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B01、常规格式1"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return ("单价分析表")
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return ("单价分析表.cll")
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterFileName() As String
        Get
            Return ("单价分析表.txt")
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property


    ''' <summary>
    ''' Returns whatever W01 returns for the sheet range beginSheetIndex to endSheetIndex, after
    ''' collecting settings from the saved options and from up to three dialogs.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        ' p stays Nothing unless the unit code is "50", so W01 receives Nothing in every other
        ' case.
        Dim p() As String
        Dim score As Integer
        Dim unit_id As Integer
        Dim rowSelect As Integer = 0
        Dim ShowXiaoji As Boolean = False
        Dim ShowBaseFeeEveryPage As Boolean = True
        Dim ShowBddm As Boolean = False
        Dim ShowSuperSuperAndGlf As Boolean = True
        Dim ShowJsfy As Boolean = True
        ' Page and showddj are never assigned in this method, so both reach W01 as 0.
        Dim Page As Integer
        Dim pagelen As Integer
        Dim showddj As Integer
        Dim lngSortID As Integer
        ' This call sits outside the Try, so an exception from LoadOption reaches the caller; a
        ' Nothing result instead fails at Split inside the Try and leaves every setting at its
        ' default.
        Dim optionStr As String = MyBase.LoadOption
        Try
            ' Field layout: 0 row selection, 1 ShowXiaoji, 2 unit code, 3 space-separated split
            ' list used only with code 50, 4 page length, 5 hide fee base on each page, 6
            ' ShowBddm, 7 and 8 optional end flags. Example "1@0@50@2 3@40@0@1" gives rowSelect 1,
            ' unit_id 50, p {"2","3"}, pagelen 40 and ShowBddm True; with only seven fields the
            ' last two flags keep their True defaults.
            Dim opt() As String = optionStr.Split("@")
            If opt(0) = "1" Then
                rowSelect = 1
            End If
            If opt(1) = "1" Then
                ShowXiaoji = True
            End If
            ' Int converts the text and truncates it; non-numeric text throws, so pagelen and
            ' every later flag keep their defaults.
            unit_id = Int(opt(2))
            If opt(2) = "50" Then
                p = opt(3).Split(" ")
            End If
            pagelen = Int(opt(4))
            If opt(5) = "1" Then
                ShowBaseFeeEveryPage = False
            End If
            If opt(6) = "1" Then
                ShowBddm = True
            End If
            ' Option strings with fewer than nine fields skip this block, leaving both flags True.
            If opt.Length >= 9 Then
                If opt(7) = "1" Then
                    ShowSuperSuperAndGlf = True
                Else
                    ShowSuperSuperAndGlf = False
                End If
                If opt(8) = "1" Then
                    ShowJsfy = True
                Else
                    ShowJsfy = False
                End If
            End If

        Catch ex As Exception

        End Try
        ' Batch creation shows no dialog, so lngSortID is 0 and score stays 0.
        If ReportIsBatchCreate = True Then
            lngSortID = 0
        Else
            ' The sort form gets the item's connection; lX and iD are read after the modal dialog
            ' returns, and only then is the form closed.
            Dim FRM As New frmTableSortSel
            With FRM
                .SQLCON = Me._item.Connection
                .ShowDialog()
                lngSortID = FRM.lX
                score = FRM.iD
            End With
            FRM.Close()

        End If

        Dim bFeeBase As Boolean
        bFeeBase = False
        Dim XsHuizong As String
        ' A stored "0" hides and "1" shows the fee-base rows; any other value makes the user
        ' answer once, and the answer is saved so later runs skip the question.
        XsHuizong = Me.GeteOptionAddPar()

        If XsHuizong = "0" Then
            bFeeBase = False
        ElseIf XsHuizong = "1" Then
            bFeeBase = True
        Else
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                XsHuizong = "1"
                bFeeBase = True
            Else
                XsHuizong = "0"
                bFeeBase = False
            End If

            MyBase.SaveOptionAddPar(XsHuizong)
        End If
        Dim bBeiZhu As Boolean = False
        ' Asked on every run, batch or not, with No as the default button.
        If MessageBox.Show("备注栏中显示主材损耗比例？", "单价报表打印特殊需求", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            bBeiZhu = True
        End If
        Dim DBName As String
        DBName = Me._item.TheProperty.DBName
        ' bFeeBase goes to the writer's constructor, not to the W01 call.
        Dim rptModule As New ReportWritePrice(Me._item, bFeeBase)
        ' Arguments are positional and must match W01's parameter order; the literal 0 and the
        ' trailing bBeiZhu are the only values not taken from the options or dialogs.
        WriteWorkSheet = rptModule.W01(cell, beginSheetIndex, endSheetIndex, Page, unit_id, pagelen, rowSelect, showddj, ShowXiaoji, p, ShowBaseFeeEveryPage, ShowBddm, lngSortID, score, 0, ShowSuperSuperAndGlf, ShowJsfy, bBeiZhu)
    End Function


#Region "report format"
    ''' <summary>
    ''' Returning True marks this report as having format settings, edited through SetReportFormat
    ''' below.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when it calls SaveOption; otherwise it reaches the end and returns the
    ''' Boolean default, False.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim optionStr As String
        ' st is never assigned, so the comparison at the end is against 0.
        Dim st As Integer
        Try
            ' A failure here leaves optionStr Nothing, which skips preloading the form.
            optionStr = MyBase.LoadOption
        Catch ex As Exception

        End Try

        Dim Frm As New frmReportProjPrice
        With Frm
            If optionStr IsNot Nothing Then
                Try
                    ' Same field order as WriteWorkSheet. CheckBox1 and the two end flags are set
                    ' both ways, while the other checks are only ever set to True, so a field
                    ' other than "1" leaves the form's own state.
                    Dim opt() As String = optionStr.Split("@")
                    If opt(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If opt(1) = "1" Then .CheckBoxGlj.Checked = True
                    ' The unit code picks one of btn1 to btn5; only "50" copies field 3 into
                    ' TextBoxSplit, and an unknown code leaves every button as the form set it.
                    If opt(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf opt(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf opt(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf opt(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf opt(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = opt(3)
                    End If
                    ' Field 4 is tested here as a "1" flag, while WriteWorkSheet reads the same
                    ' field as the page length.
                    If opt(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If opt(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If opt(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If
                    If opt.Length >= 9 Then
                        If opt(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If opt(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            ' The dialog result is not checked, so the steps below run however the form is closed.
            .ShowDialog()
            Dim XsHuizong As String
            XsHuizong = "0"
            ' Unlike WriteWorkSheet, this always asks and always saves "0" or "1", replacing any
            ' earlier stored choice.
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                XsHuizong = "1"
            End If
            MyBase.SaveOptionAddPar(XsHuizong)
            ' Saving happens when .st is Nothing or not equal to 0, so Nothing itself can be
            ' passed to SaveOption; when .st equals 0 nothing is saved.
            If .st Is Nothing OrElse (Not .st.Equals(st)) Then
                MyBase.SaveOption(.st)
                Return True
            End If
        End With
    End Function
#End Region
End Class

''' <summary>
''' Same options, dialogs and writer as ReportProjPrice, but it uses its own template and skips the
''' remarks question, passing False for that flag.
''' </summary>
Public Class ReportProjPrice01
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B02、常规格式2"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return ("单价分析表")
        End Get
    End Property

    ''' <summary>
    ''' This is the only template name that differs among the three classes; the parameter file
    ''' stays 单价分析表.txt.
    ''' </summary>
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return ("单价分析表(格式1).cll")
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterFileName() As String
        Get
            Return ("单价分析表.txt")
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property

    ''' <summary>
    ''' Parsing, sort selection and fee-base handling follow ReportProjPrice.WriteWorkSheet step for
    ''' step, so a change to the option layout must be made in every class.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim p() As String
        Dim score As Integer
        Dim unit_id As Integer
        Dim rowSelect As Integer = 0
        Dim ShowXiaoji As Boolean = False
        Dim ShowBaseFeeEveryPage As Boolean = True
        Dim ShowBddm As Boolean = False
        Dim ShowSuperSuperAndGlf As Boolean = True
        Dim ShowJsfy As Boolean = True
        ' page and showddj are never assigned and reach W01 as 0.
        Dim page As Integer
        Dim pagelen As Integer
        Dim showddj As Integer
        Dim lngsortid As Integer
        ' Read outside the Try, as in the other classes; a failure inside the Try keeps the
        ' declared defaults.
        Dim optionStr As String = MyBase.LoadOption
        Try
            Dim opt() As String = optionStr.Split("@")
            If opt(0) = "1" Then
                rowSelect = 1
            End If
            If opt(1) = "1" Then
                ShowXiaoji = True
            End If
            unit_id = Int(opt(2))
            If opt(2) = "50" Then
                p = opt(3).Split(" ")
            End If
            pagelen = Int(opt(4))
            If opt(5) = "1" Then
                ShowBaseFeeEveryPage = False
            End If
            If opt(6) = "1" Then
                ShowBddm = True
            End If
            ' Fields 7 and 8 are read only when at least nine fields exist.
            If opt.Length >= 9 Then
                If opt(7) = "1" Then
                    ShowSuperSuperAndGlf = True
                Else
                    ShowSuperSuperAndGlf = False
                End If
                If opt(8) = "1" Then
                    ShowJsfy = True
                Else
                    ShowJsfy = False
                End If
            End If
        Catch ex As Exception

        End Try
        ' No sort dialog in batch creation; lngsortid is 0 and score stays 0.
        If ReportIsBatchCreate = True Then
            lngsortid = 0
        Else
            Dim FRM As New frmTableSortSel
            With FRM
                .SQLCON = Me._item.Connection
                .ShowDialog()
                lngsortid = FRM.lX
                score = FRM.iD
            End With
            FRM.Close()
        End If
        Dim bFeeBase As Boolean
        bFeeBase = False
        Dim XsHuizong As String
        ' Stored "0" or "1" decides directly; any other value prompts once and saves the answer.
        XsHuizong = Me.GeteOptionAddPar()

        If XsHuizong = "0" Then
            bFeeBase = False
        ElseIf XsHuizong = "1" Then
            bFeeBase = True
        Else
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                XsHuizong = "1"
                bFeeBase = True
            Else
                XsHuizong = "0"
                bFeeBase = False
            End If

            MyBase.SaveOptionAddPar(XsHuizong)
        End If
        Dim DBName As String
        DBName = Me._item.TheProperty.DBName
        Dim rptModule As New ReportWritePrice(Me._item, bFeeBase)
        ' The trailing False stands where ReportProjPrice passes the user's remarks answer.
        WriteWorkSheet = rptModule.W01(cell, beginSheetIndex, endSheetIndex, page, unit_id, pagelen, rowSelect, showddj, ShowXiaoji, p, ShowBaseFeeEveryPage, ShowBddm, lngsortid, score, 0, ShowSuperSuperAndGlf, ShowJsfy, False)
    End Function

#Region "report format"
    ''' <summary>
    ''' True marks this report as having format settings edited through SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Works like ReportProjPrice.SetReportFormat: preload, show, ask about fee-base rows, then
    ''' save st when it differs.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim optionStr As String
        ' st1 is never assigned, so the comparison below is against 0.
        Dim st1 As Integer
        Try
            optionStr = MyBase.LoadOption
        Catch ex As Exception

        End Try

        Dim Frm As New frmReportProjPrice
        With Frm
            If optionStr IsNot Nothing Then
                Try
                    Dim opt() As String = optionStr.Split("@")
                    If opt(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If opt(1) = "1" Then .CheckBoxGlj.Checked = True
                    If opt(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf opt(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf opt(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf opt(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf opt(2) = "50" Then
                        ' Only unit code "50" also restores the split text from field 3.
                        .btn5.Checked = True
                        .TextBoxSplit.Text = opt(3)
                    End If
                    If opt(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If opt(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If opt(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If
                    If opt.Length >= 9 Then
                        If opt(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If opt(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            ' The fee-base question and its save follow regardless of how the form closes.
            .ShowDialog()
            Dim XsHuizong As String
            XsHuizong = "0"
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                XsHuizong = "1"
            End If
            MyBase.SaveOptionAddPar(XsHuizong)
            ' Returns True only when SaveOption is called; otherwise the function ends returning
            ' False.
            If .st Is Nothing OrElse (Not .st.Equals(st1)) Then
                MyBase.SaveOption(.st)
                Return True
            End If
        End With
    End Function
#End Region
End Class


''' <summary>
''' Uses the same template, options and dialogs as ReportProjPrice, but writes through W04; its
''' display name says labour and material price differences are listed separately.
''' </summary>
Public Class ReportProjPriceZjqdh001
    Inherits ReportBase
    Public Sub New(ByVal item As ItemModule)
        MyBase.New(item)
    End Sub

    ''' <summary>
    ''' The display name is the main visible difference from ReportProjPrice, which shares the
    ''' template below.
    ''' </summary>
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B01、常规格式1(人工及材料补差单列)"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return ("单价分析表")
        End Get
    End Property

    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return ("单价分析表.cll")
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterFileName() As String
        Get
            Return ("单价分析表.txt")
        End Get
    End Property

    Public Overrides ReadOnly Property ReportModelSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property


    ''' <summary>
    ''' Builds the same settings as ReportProjPrice.WriteWorkSheet and returns the result of W04.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCELL50Lib.AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean
        Dim p() As String
        Dim score As Integer
        Dim unit_id As Integer
        Dim rowSelect As Integer = 0
        Dim ShowXiaoji As Boolean = False
        Dim ShowBaseFeeEveryPage As Boolean = True
        Dim ShowBddm As Boolean = False
        Dim ShowSuperSuperAndGlf As Boolean = True
        Dim ShowJsfy As Boolean = True
        Dim Page As Integer
        Dim pagelen As Integer
        Dim showddj As Integer
        Dim lngSortID As Integer
        ' Same option-string layout; LoadOption runs outside the Try.
        Dim optionStr As String = MyBase.LoadOption
        Try
            Dim opt() As String = optionStr.Split("@")
            If opt(0) = "1" Then
                rowSelect = 1
            End If
            If opt(1) = "1" Then
                ShowXiaoji = True
            End If
            unit_id = Int(opt(2))
            If opt(2) = "50" Then
                p = opt(3).Split(" ")
            End If
            pagelen = Int(opt(4))
            If opt(5) = "1" Then
                ShowBaseFeeEveryPage = False
            End If
            If opt(6) = "1" Then
                ShowBddm = True
            End If
            ' Option strings with fewer than nine fields keep both end flags True.
            If opt.Length >= 9 Then
                If opt(7) = "1" Then
                    ShowSuperSuperAndGlf = True
                Else
                    ShowSuperSuperAndGlf = False
                End If
                If opt(8) = "1" Then
                    ShowJsfy = True
                Else
                    ShowJsfy = False
                End If
            End If

        Catch ex As Exception

        End Try
        ' Batch creation skips the sort dialog, leaving lngSortID and score at 0.
        If ReportIsBatchCreate = True Then
            lngSortID = 0
        Else
            Dim FRM As New frmTableSortSel
            With FRM
                .SQLCON = Me._item.Connection
                .ShowDialog()
                lngSortID = FRM.lX
                score = FRM.iD
            End With
            FRM.Close()

        End If

        Dim bFeeBase As Boolean
        bFeeBase = False
        Dim XsHuizong As String
        ' A stored "0" or "1" decides directly; any other value triggers a one-time prompt whose
        ' answer is saved.
        XsHuizong = Me.GeteOptionAddPar()

        If XsHuizong = "0" Then
            bFeeBase = False
        ElseIf XsHuizong = "1" Then
            bFeeBase = True
        Else
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                XsHuizong = "1"
                bFeeBase = True
            Else
                XsHuizong = "0"
                bFeeBase = False
            End If

            MyBase.SaveOptionAddPar(XsHuizong)
        End If
        Dim DBName As String
        DBName = Me._item.TheProperty.DBName
        ' No remarks question is asked here, because W04 takes no such flag.
        Dim rptModule As New ReportWritePrice(Me._item, bFeeBase)
        ' W04 receives the same values in the same order as the W01 calls above, without the
        ' trailing remarks flag.
        WriteWorkSheet = rptModule.W04(cell, beginSheetIndex, endSheetIndex, Page, unit_id, pagelen, rowSelect, showddj, ShowXiaoji, p, ShowBaseFeeEveryPage, ShowBddm, lngSortID, score, 0, ShowSuperSuperAndGlf, ShowJsfy)
    End Function


#Region "report format"
    ''' <summary>
    ''' True marks this report as having format settings edited through SetReportFormat.
    ''' </summary>
    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Same flow as the other SetReportFormat methods; returns True only when SaveOption runs.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim optionStr As String
        ' st is never assigned and holds 0 at the comparison.
        Dim st As Integer
        Try
            optionStr = MyBase.LoadOption
        Catch ex As Exception

        End Try

        Dim Frm As New frmReportProjPrice
        With Frm
            If optionStr IsNot Nothing Then
                Try
                    Dim opt() As String = optionStr.Split("@")
                    If opt(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If opt(1) = "1" Then .CheckBoxGlj.Checked = True
                    If opt(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf opt(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf opt(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf opt(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf opt(2) = "50" Then
                        .btn5.Checked = True
                        .TextBoxSplit.Text = opt(3)
                    End If
                    ' Field 4 is a "1" flag here but the page length in WriteWorkSheet.
                    If opt(4) = "1" Then
                        .checkGljDetail.Checked = True
                    End If
                    If opt(5) = "1" Then
                        .CheckNotShowFeeBase.Checked = True
                    End If
                    If opt(6) = "1" Then
                        .CheckBoxChange.Checked = True
                    End If
                    If opt.Length >= 9 Then
                        If opt(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If opt(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            ' The dialog result is ignored; the fee-base question always follows.
            .ShowDialog()
            Dim XsHuizong As String
            XsHuizong = "0"
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                XsHuizong = "1"
            End If
            MyBase.SaveOptionAddPar(XsHuizong)
            ' When .st is Nothing or differs from 0 it is saved, so the next WriteWorkSheet reads
            ' it.
            If .st Is Nothing OrElse (Not .st.Equals(st)) Then
                MyBase.SaveOption(.st)
                Return True
            End If
        End With
    End Function
#End Region
End Class
