' Updates an installed copy of the program in place: on load the form reads the installed version
' and setup directory from the registry and shows them, and the Begin button runs the update.
' ButtonBegin_Click first takes two named mutexes without waiting, then calls UpdateA for the
' system directory and UpdateWaterCost for the install directory. UpdateWaterCost checks versions
' and may require ShowDlgForFee to succeed. It then moves the listed files into a Version<old>
' folder, lets UpdateSpecial replace report files by version threshold through UpdateReports,
' writes the new files and the registry version, and moves the backups back on failure. Version
' strings are compared as strings, character by character.
Imports System.Threading

Public Class FormMain
    '升级到最新版
    Private Const NowVersion As String = "2010.07"
    '升级文件
    Private Const UpdateList As String = _
        "Aspose.Excel.dll|Aspose.Excel.lic|SetupFonts.exe|A1.dll|A0.dll|" & _
        "regOCX.bat|Interop.SHDocVw.dll|AxInterop.SHDocVw.dll|ScriptCalclute.dll|" & _
        "Interop.MSScriptControl.dll|AxInterop.MSScriptControl.dll|" & _
        "A.dll|ApplicationConfig.xml|CommonCSharp.dll|e0.enc|e1.enc|Interop.CELL50Lib.dll|Item.Sqle|MagicLocalLibrary.dll|" & _
        "WaterCost.Foundation.exe|WaterCost.Item.exe|WaterCost.Module.dll|WaterCost.Report.dll|" & _
        "WaterCost.UpdateVer.dll|WaterCost.Win.dll|" & _
        "WaterCost.FSD.dll|WaterCost.ReportOption.dll|WaterCost.SetNetRockey.exe|NrClient.dll|msscript.ocx"
    ''' <summary>
    ''' Each report list is a pipe-separated set of file names under the Reports folder and is split
    ''' in UpdateReports. UpdateSpecial applies a list only when the installed version string is at
    ''' or below that list's threshold.
    ''' </summary>
    Private Const ReportList As String = "报表设置.txt|WaterCost.ReportXtra.dll|单价分析表.cll|单价分析表.cllb|分组工程报价组成表.cll|分组工程报价组成表.cllb|计日工材料单价表.cll|计日工材料单价表.cllb|计日工机械单价表.cll|计日工机械单价表.cllb|计日工人工单价表.cll|计日工人工单价表.cllb|分组工程报价组成表(按清单).cll|分组工程报价组成表(按清单).cllb"
    Private Const ReportMemoList As String = "材料单价计算表.txt|单价分析表.txt|分组工程报价组成表(按清单).txt|分组工程报价组成表.txt|工程单价汇总表.txt|工程量清单表.txt|工程量清单汇总表.txt|混凝土及砂浆配合比计算表.txt|计日工材料单价表.txt|计日工机械单价表.txt|计日工人工单价表.txt|人材机汇总表.txt|施工机械台(组)班(时)费计算表.txt|中间单价分析表.txt|子单价分析表.txt|总价承包项目分解表.txt"
    Private Const ReportList10 As String = "工程量清单表(含设备价).cll|工程量清单表(含设备价).cllb|工程量清单汇总表(含设备价).cll|工程量清单汇总表(含设备价).cllb|工程量清单汇总表(含设备价).txt|子单价分析表.cll|子单价分析表.cllb|子单价分析表.txt"
    Private Const ReportList12 As String = "单价分析表(单列中间单价).cll|单价分析表(单列中间单价).txt|" & _
       "单价分析表(格式1).cll|单价分析表(格式1).cllb|单价分析表(格式1).txt|" & _
       "单价分析表(格式2).cll|单价分析表(格式2).cllb|单价分析表(格式2).txt|" & _
       "单价分析表.txt|工程量清单汇总表(含设备价).txt|工程量清单汇总表.txt|计日工材料单价表.txt|计日工机械单价表.txt|计日工人工单价表.txt|" & _
       "施工机械台(组)班(时)费计算表.txt|主要材料需用量表.txt|总价承包项目分解表.txt|工程量清单汇总表.cll|工程量清单汇总表.cllb|" & _
       "总价承包项目分解表.cll|总价承包项目分解表.cllb|单价分析表(格式3).cll|单价分析表(格式3).cllb|单价分析表(格式3).txt|单价分析表(格式4).cll|单价分析表(格式4).cllb|单价分析表(格式4).txt|主要材料需用量表.cll|总价承包项目分解表.cllb"
    Private Const ReportList0601 As String = "工程量清单表(含设备价).txt"
    Private Const ReportList0604 As String = "单价分析表(主材价差).cll|单价分析表(主材价差).cllb"
    Private Const ReportList0609 As String = "单价分析表(主材价差).txt"
    Private Const ReportList0611 As String = "WaterCost.ReportXtra_0604.dll|watercost.reportChildPriceXtra.dll|工程量清单汇总表(含设备价).txt|工程量清单汇总表.txt|工程量清单表.txt|人材机汇总表.cll|人材机汇总表.cllb|主要材料需用量表.cll|主要材料需用量表.cllb"
    Private Const ReportList0701 As String = "单价分析表(综合).cll|单价分析表(综合).cllB|单价分析表(综合).txt"
    Private Const ReportList0710 As String = "watercost.reportChildPriceXtra.dll|WaterCost.ReportXtra.dll|WaterCost.ReportXtra_0604.dll|工程量清单汇总表.cll"
    Private Const ReportList0801 As String = "WaterCost.ReportXtra.dll|人工预算单价计算表.cll|人工预算单价计算表.cllb|人工预算单价计算表.txt"
    Private Const ReportList0802 As String = "watercost.reportChildPriceXtra.dll|WaterCost.ReportXtra.dll|WaterCost.ReportXtra_0604.dll|工程单价汇总表.cll|工程单价汇总表.cllb|工程量清单表(含设备价).cll|工程量清单表(含设备价).cllb|工程量清单表(含设备价).txt|工程量清单表.cll|工程量清单表.cllb|工程量清单表.txt"
    Private Const ReportList080401 As String = "watercost.reportChildPriceXtra.dll|WaterCost.ReportXtra_0604.dll|WaterCost.ReportXtra.dll|材料单价计算表.cll|材料单价计算表.cllb|工程单价汇总表.cll|工程单价汇总表.cllb|工程量清单表(含设备价).cll|工程量清单表(含设备价).cllb|工程量清单表.cll|工程量清单表.cllb|单价分析表(单列主材).cll|单价分析表(单列主材).cllb|单价分析表(单列主材).txt|单价分析表(格式4).cll|单价分析表(格式4).cllb|单价分析表(格式4).txt"
    Private Const ReportList080402 As String = "watercost.reportChildPriceXtra.dll|WaterCost.ReportXtra_0604.dll|WaterCost.ReportXtra.dll"
    Private Const ReportList080601 As String = "watercost.reportChildPriceXtra.dll|WaterCost.ReportXtra_0604.dll|WaterCost.ReportXtra.dll|工程量清单表.cll|工程量清单表.cllb"
    Private Const ReportList0903 As String = "watercost.reportChildPriceXtra.dll|WaterCost.ReportXtra_0604.dll|WaterCost.ReportXtra.dll|WaterCost.ReportXtra_0903.dll|混凝土及砂浆配合比计算表(格式1).cll|混凝土及砂浆配合比计算表(格式1).cllb|单价分析表(主材价差)(主材耗量统计格式2).cllb|单价分析表(主材价差)(主材耗量统计格式2).cll|单价分析表(主材耗量统计).cllb|单价分析表(主材耗量统计).cll|总标价费用组成表.cllb|总标价费用组成表.cll|单价分析表(运杂费).cllb|单价分析表(运杂费).cll|工程量清单表(双货币).cll|工程量清单表(双货币).cllb"
    ''' <summary>
    ''' Applied by UpdateSpecial for every install whose version is not newer than NowVersion.
    ''' </summary>
    Private ReportList1005 As String = "watercost.reportChildPriceXtra.dll|WaterCost.ReportXtra_0903.dll|WaterCost.ReportXtra.dll|WaterCost.ReportXtra_0604.dll|分组工程报价组成表(按清单).cll|分组工程报价组成表(按清单).cllb"
    '删除文件
    Private Const ReportRemove As String = "WaterCost.ReportXtraFixture.dll"
    ''' <summary>
    ''' Written into Environment.SystemDirectory by UpdateA.
    ''' </summary>
    Private Const UpdateListA As String = "A.dll|msscript.ocx"
    '注册表的路径
    Private Const SubKey As String = "SOFTWARE\WaterCost"
    ''' <summary>
    ''' Registry value holding the installed version string; UpdateWaterCost overwrites it with
    ''' NowVersion only after every file was written.
    ''' </summary>
    Private Const VersionKey As String = "Version"
    Private Const SetupDirKey As String = "SetupDir"
    '软件目录下Report目录
    Private Const ReportDir As String = "\Reports\"

#Region " Windows フォーム デザイナで生成されたコード "

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New FormMain())
    End Sub

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#End Region

    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '第一步:
        '首先检测原来安装了那个版本
        LabelNewVersion.Text = Resource.Items("VERSION_NEW", NowVersion)
        Dim oldVersion As String
        Dim setupDir As String
        If Utility.ReadReg(SubKey, VersionKey, oldVersion) Then
            LabelOldVersion.Text = Resource.Items("VERSION_NOW", oldVersion)
            Utility.ReadReg(SubKey, SetupDirKey, setupDir)
            lblSoftDir.Text = Resource.Items("SOFT_DIR", setupDir)
        Else
            LabelOldVersion.Text = Resource.Items("WAR_NOSETUP")
            lblSoftDir.Text = Resource.Items("SOFT_DIR_Not")
        End If
        Me.Text = Me.Text & "-" & NowVersion
        ProgBar.Visible = False
    End Sub

    Private Sub ButtonBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBegin.Click
        ' Both mutexes are named, so they are shared across processes; the update continues only
        ' if this process can acquire both.
        Dim mymy As New Mutex(False, "Warter Cost Item")
        Dim myfo As New Mutex(False, "Warter Cost Foundation")

        ' A zero timeout makes WaitOne return at once, giving False when another holder already
        ' owns the mutex.
        If Not mymy.WaitOne(TimeSpan.Zero, False) Then
            Resource.ShowMessage("WAR_EXIT_APP1")
            Return
        ElseIf Not myfo.WaitOne(TimeSpan.Zero, False) Then
            Resource.ShowMessage("WAR_EXIT_APP2")
            ' The first mutex was acquired, so it is released before returning; nothing is held
            ' when the first WaitOne fails.
            mymy.ReleaseMutex()
            mymy.Close()
            Return
        Else
            ProgBar.Value = 0
            ProgBar.Visible = True

            ProgBar.Increment(1)

            '先升级A
            Try
            ' The result of UpdateA is not used, so the install directory is updated even if a
            ' system-directory write failed.
            UpdateA()

            '第二部:
            '然后升级水利水电报价系统
            If Not UpdateWaterCost() Then
                ' On False the progress bar is hidden and the form closes; on success
                ' UpdateWaterCost has already called Application.Exit.
                ProgBar.Visible = False
                Close()
            End If
            Finally
            ' The Finally releases both mutexes on success, failure or exception.
            mymy.ReleaseMutex()
            mymy.Close()
            myfo.ReleaseMutex()
            myfo.Close()
            End Try
        End If
    End Sub

    Private Function UpdateA() As Boolean
        Dim updateFiles As String() = UpdateListA.Split(CChar("|"))
        Dim sysDir As String = Environment.SystemDirectory
        UpdateA = True
        ' Stops at the first failed write and returns False; files written before it stay in
        ' place.
        For i As Integer = 0 To updateFiles.Length - 1
            UpdateA = Utility.WriteFile(updateFiles(i), sysDir & "\" & updateFiles(i))
            If Not UpdateA Then Exit For
        Next
    End Function

    Private Function UpdateWaterCost() As Boolean
        Dim updateFiles As String()
        Dim oldVersion As String = ""
        Dim setupDir As String
        updateFiles = UpdateList.Split(CChar("|"))
        ' OrElse skips the second read when the first fails; both the version and the setup
        ' directory must exist.
        If Not Utility.ReadReg(SubKey, VersionKey, oldVersion) OrElse Not Utility.ReadReg(SubKey, SetupDirKey, setupDir) Then
            Resource.ShowMessage("WAR_NOSETUP")
            Return False
        End If

        '再检测版本
        ProgBar.Increment(1)
        ' String comparison, so "2009.03" against "2010.07" is decided at the third character, '0'
        ' before '1', and the update goes ahead; an equal version also goes ahead.
        If NowVersion < oldVersion Then
            Resource.ShowMessage("WAR_NOT_NEED")
            Return False
        Else
            '先求費用
            '先求费用
            Dim x As Integer = ADLL.U()
            ' On -1 the user must confirm with OK; Cancel returns False and the form closes.
            If (x) = -1 Then
                If Not Resource.ShowOkCancel("WAR_NEED_ROCKEY") Then
                    Return False
                End If
            Else
                ' Each listed value opens the fee dialog; a refusal leaves through Exit Function,
                ' which returns the function's default False, so ButtonBegin closes the form.
                Dim z As Integer = ADLL.R()
                If z = 200801 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200802 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200803 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200804 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200805 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200812 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200813 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200814 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200815 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 200903 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 201001 Then
                    If Not ShowDlgForFee() Then Exit Function
                ElseIf z = 201005 Then
                    If Not ShowDlgForFee() Then Exit Function
                Else
                    Select Case z
                        ' These seven values skip the dialog; any value not listed anywhere shows
                        ' it.
                        Case 201006, 201007, 201008, 201009, 201010, 201011, 201012

                        Case Else
                            If Not ShowDlgForFee() Then Exit Function
                    End Select
                End If
                ' Values up to 201005 reach this only after the dialog was accepted, and also call
                ' WriteCount with 180.
                If z <= 201005 Then
                    ADLL.WriteCount(180)
                End If
            End If

            ProgBar.Increment(1)

            '先将原来的文件复制到Version目录下
            For i As Integer = 0 To updateFiles.Length - 1
                ' The move passes False for overwrite, and any exception, such as a missing file,
                ' is swallowed so the loop continues.
                Try
                    Utility.MoveFile(setupDir & "\" & updateFiles(i), setupDir & "\Version" & oldVersion & "\" & updateFiles(i), False)
                Catch ex As Exception

                End Try
                ProgBar.Increment(3)
            Next

            '再将文件复制到安装目录下
            UpdateWaterCost = UpdateSpecial(oldVersion, setupDir)

            ' The loop does not stop at a failed write; every file is attempted and the result is
            ' False if any write failed.
            If UpdateWaterCost Then
                For i As Integer = 0 To updateFiles.Length - 1
                    ProgBar.Increment(10)
                    ' A failed write fails the update, which then goes to the restore branch.
                    If Not Utility.WriteFile(updateFiles(i), setupDir & "\" & updateFiles(i)) Then
                        UpdateWaterCost = False
                    End If
                Next
            End If

            ' '写入注册表
            If UpdateWaterCost Then
                ' A failed registry write counts as a failed update and goes to the restore branch.
                UpdateWaterCost = Utility.WriteReg(SubKey, VersionKey, NowVersion)
            End If

            If UpdateWaterCost Then
                LabelOldVersion.Text = Resource.Items("VERSION_NOW", NowVersion)

                ProgBar.Value = ProgBar.Maximum
                Resource.ShowMessage("UPDATE_OK")
                ' "2010.07" becomes "201007" before it is passed to ADLL.W.
                Dim z As String = NowVersion.Replace(".", "")
                ADLL.W(z)
                ' regsvr32 with /s registers the control silently; the process is started and not
                ' waited for.
                Diagnostics.Process.Start("regsvr32.exe", "msscript.ocx /s")
                Application.Exit()
            Else
                Resource.ShowError("WAR_UPDATE_FAILED")
                ' Every listed file is moved back from the Version folder with overwrite True,
                ' replacing whatever was written.
                For i As Integer = 0 To updateFiles.Length - 1
                    Utility.MoveFile(setupDir & "\Version" & oldVersion & "\" & updateFiles(i), setupDir & "\" & updateFiles(i), True)
                Next
                Return False
            End If
            ' Only reached after Application.Exit was requested on the success path.
            Return UpdateWaterCost ' New Version
        End If
    End Function

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' 升级程序特殊处理
    ''' </summary>
    ''' <param name="old">老的版本号</param>
    ''' <param name="dir">安装目录</param>
    Private Function UpdateSpecial(ByVal old As String, ByVal dir As String) As Boolean
        ' A failed list stops the later ones, so False is returned when any list failed.
        UpdateSpecial = True
        '最先要做的事
        '首先删除文件
        If old <= "2005.12" Then
            ' The old fixture library is removed only for installs at or before "2005.12"; a
            ' delete error is ignored.
            Try
                System.IO.File.Delete(dir & ReportDir & ReportRemove)
            Catch ex As Exception
            End Try
        End If

        Try
            ' This library is deleted from the Reports folder on every update; errors are ignored.
            System.IO.File.Delete(dir & ReportDir & "C1.Win.C1FlexGrid.dll")
        Catch ex As Exception
        End Try

        '然后是升级那些早期版本的报表
        If UpdateSpecial AndAlso old <= "2005.04" Then UpdateSpecial = UpdateReports(old, dir, ReportList)
        ' The thresholds accumulate: an install at "2008.04" fails each check through "2008.03",
        ' then gets ReportList080401, ReportList080601, ReportList0903 and ReportList1005.
        If UpdateSpecial AndAlso old <= "2005.08" Then UpdateSpecial = UpdateReports(old, dir, ReportMemoList)
        If UpdateSpecial AndAlso old <= "2005.10" Then UpdateSpecial = UpdateReports(old, dir, ReportList10)
        If UpdateSpecial AndAlso old <= "2005.12" Then UpdateSpecial = UpdateReports(old, dir, ReportList12)
        If UpdateSpecial AndAlso old <= "2006.01" Then UpdateSpecial = UpdateReports(old, dir, ReportList0601)
        If UpdateSpecial AndAlso old <= "2006.05" Then UpdateSpecial = UpdateReports(old, dir, ReportList0604)
        If UpdateSpecial AndAlso old <= "2006.08" Then UpdateSpecial = UpdateReports(old, dir, ReportList0609)
        If UpdateSpecial AndAlso old <= "2006.11" Then UpdateSpecial = UpdateReports(old, dir, ReportList0611)
        If UpdateSpecial AndAlso old <= "2007.01" Then UpdateSpecial = UpdateReports(old, dir, ReportList0701)
        If UpdateSpecial AndAlso old <= "200710" Then UpdateSpecial = UpdateReports(old, dir, ReportList0710)
        If UpdateSpecial AndAlso old <= "2008.01" Then UpdateSpecial = UpdateReports(old, dir, ReportList0801)
        If UpdateSpecial AndAlso old <= "2008.03" Then UpdateSpecial = UpdateReports(old, dir, ReportList0802)
        If old <= "2008.04" Then
        End If
        ' An UpdateReports failure sets UpdateSpecial to False, so every later list is skipped.
        If UpdateSpecial AndAlso old <= "2008.05" Then UpdateSpecial = UpdateReports(old, dir, ReportList080401)

        If UpdateSpecial AndAlso old <= "2008.12" Then UpdateSpecial = UpdateReports(old, dir, ReportList080601)
        If UpdateSpecial AndAlso old <= "2009.03" Then UpdateSpecial = UpdateReports(old, dir, ReportList0903)
        ' UpdateWaterCost has already returned when the installed version is newer, so this
        ' version check always holds and ReportList1005 is applied unless an earlier list failed.
        If UpdateSpecial AndAlso old <= NowVersion Then UpdateSpecial = UpdateReports(old, dir, ReportList1005)
    End Function

    ''' <summary>
    ''' Backs up, replaces and if needed restores one list of report files. Backups go into the same
    ''' Version&lt;old&gt; folder as the main files, and the progress bar advances by 3 per file in
    ''' each loop.
    ''' </summary>
    Private Function UpdateReports(ByVal oldVersion As String, ByVal setupDir As String, ByVal fileList As String) As Boolean
        UpdateReports = True
        Dim reportDir1 As String = setupDir & ReportDir
        Dim reportDir2 As String = setupDir & "\Version" & oldVersion & "\"
        Dim updateFiles As String() = fileList.Split(CChar("|"))
        For i As Integer = 0 To updateFiles.Length - 1
            ' The backup move passes False for overwrite.
            Utility.MoveFile(reportDir1 & updateFiles(i), reportDir2 & updateFiles(i), False)
            ProgBar.Increment(3)
        Next
        For i As Integer = 0 To updateFiles.Length - 1
            ' Stops at the first failed write; files after it are neither written nor counted on
            ' the progress bar.
            UpdateReports = Utility.WriteFile(updateFiles(i), reportDir1 & updateFiles(i))
            ProgBar.Increment(3)
            If Not UpdateReports Then Exit For
        Next

        '存在错误
        If Not UpdateReports Then
            ' On failure all files of this list are moved back with overwrite True, including
            ' those already rewritten, so the list is restored as a whole.
            For i As Integer = 0 To updateFiles.Length - 1
                Utility.MoveFile(reportDir2 & updateFiles(i), reportDir1 & updateFiles(i), True)
            Next
        End If
    End Function

    ''' <summary>
    ''' Shows the ForInValid dialog modally and returns its CodeRight, which decides whether
    ''' UpdateWaterCost may continue.
    ''' </summary>
    Private Function ShowDlgForFee() As Boolean
        Dim id As String = ADLL.H().ToString
        Dim rid As String = ADLL.U().ToString
        Dim dlg As New ForInValid
        ' The two values are joined with "|" into one string for the dialog.
        dlg.Ids = id & "|" & rid
        ' The dialog gets the version without its dot, "201007".
        dlg.Version = NowVersion.Replace(".", "")
        dlg.ShowDialog()
        Return dlg.CodeRight

    End Function
End Class
