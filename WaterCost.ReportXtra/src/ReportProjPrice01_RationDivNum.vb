' Builds one variant of a unit-price analysis report on top of ReportBase, identified by its name,
' category, template and parameter-file properties. WriteWorkSheet reads an '@'-separated option
' string from LoadOption, settles a show-material-fee flag, and hands everything to
' ReportWritePrice.W05 to fill the AxCell sheets. SetReportFormat edits the same option string
' through frmReportProjPrice and saves it with SaveOption. Both methods share the add-parameter
' value through GeteOptionAddPar and SaveOptionAddPar. The field layout they use must stay
' aligned: fields 7 and 8 are optional, and each Boolean field is "1" or something else.
Imports WaterCost.[Module]
Imports WaterCost.Report
Imports AxCELL50Lib

Public Class ReportProjPrice01_RationDivNum
    Inherits WaterCost.Report.ReportBase

#Region "Common"
    Public Sub New(ByVal item As WaterCost.[Module].ItemModule)
        MyBase.New(item)
    End Sub
    Protected Overrides ReadOnly Property ReportName() As String
        Get
            Return "B02、常规格式2（耗量提效系数）"
        End Get
    End Property
    Public Overrides ReadOnly Property ReportSortName() As String
        Get
            Return "单价分析表"
        End Get
    End Property
    Protected Overrides ReadOnly Property TempletFileName() As String
        Get
            Return "单价分析表(耗量提效系数).cll"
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

    ''' <summary>
    ''' Fills the sheets from beginSheetIndex to endSheetIndex and returns whatever W05 reports.
    ''' </summary>
    Public Overrides Function WriteWorkSheet(ByVal cell As AxCell, ByVal beginSheetIndex As Integer, ByVal endSheetIndex As Integer) As Boolean

        '======SETTING============================================ 
        Dim shortNameType As Integer = 0
        ' These defaults remain in effect for any option field that is missing or fails to parse.
        Dim isDevide As Boolean = False
        Dim isShowMatFeeBase As Boolean = True
        Dim splitNameType As Integer
        Dim splitChar As String()
        Dim splitValue As Integer
        Dim shortInDevide As Boolean = False
        Dim isWriteHeZhunTableAtMiddleOpt As Boolean = True
        Dim checkGujiazejg As Boolean = True
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''''''''''''''''''''''': 内容说明：
        ''''''': shortNameType：短名称处理类型
        '''''''           0、不处理短名称；1、以报价为准
        '''': isDevide：是否将主要材料表和未计价材料拆分打印
        '''''''             0 不拆分 1打印主要材料表;2 未计价装置性
        ''''' splitNameType 拆分类别： 0 拆分 1  10 按字符数拆分行 20 按汉字数拆分行
        ''''' splitChar 拆分后的分隔字符组字符串形式：注以第一个字符为准，（因为分隔符以空格组合，而这些分隔符不能继续分割，就使用" ",""）
        ''''' splitValue 拆分字符数或汉子数
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim reportTitle As Integer
        Dim printStyle As Integer
        Dim IsShowMatFee As Boolean
        Dim IsSelect As Integer
        Dim curID As Integer
        Dim buffer As String = MyBase.LoadOption
        ' Example: "1@0@50@, ;@12@0@1@1@0" gives shortNameType 1, isDevide False, splitNameType
        ' 50, splitChar {",", ";"}, splitValue 12, isShowMatFeeBase True, shortInDevide True,
        ' isWriteHeZhunTableAtMiddleOpt True and checkGujiazejg False. The empty Catch keeps the
        ' fields parsed before a failure, such as a short string or non-numeric text, and leaves
        ' the later ones at their defaults.
        Try
            Dim splits() As String = buffer.Split("@")
            If splits(0) = "1" Then shortNameType = 1
            If splits(1) = "1" Then isDevide = True
            ''
            splitNameType = CInt(Int(splits(2)))
            ' splitChar is set only for type "50" and stays Nothing otherwise.
            If splits(2) = "50" Then
                splitChar = splits(3).Split(" ")
            End If
            ''
            splitValue = CInt(Int(splits(4)))
            If splits(5) = "1" Then isShowMatFeeBase = False
            ''
            If splits(6) = "1" Then shortInDevide = True
            ' Older strings with fewer than nine fields keep both of the following flags True.
            If ((splits.Length >= 9)) Then
                If (splits(7) = "1") Then
                    isWriteHeZhunTableAtMiddleOpt = True
                Else
                    isWriteHeZhunTableAtMiddleOpt = False
                End If
                If (splits(8) = "1") Then
                    checkGujiazejg = True
                Else
                    checkGujiazejg = False
                End If
            End If
        Catch ex As Exception

        End Try

        '==SETTING=================================================
        If ReportIsBatchCreate Then
            IsSelect = 0
        Else
            Dim DLGSEL As New frmTableSortSel()
            With DLGSEL
                .SQLCON = _item.Connection
                .ShowDialog()
                IsSelect = .lX
                curID = .iD
            End With
            DLGSEL.Close()
        End If

        '
        IsShowMatFee = False
        Dim readValue As String
        ' A stored "0" or "1" is used without prompting. Any other value asks the user once and
        ' saves the answer, so later runs do not ask again.
        readValue = MyBase.GeteOptionAddPar()
        If readValue = "0" Then
            IsShowMatFee = False
        ElseIf readValue = "1" Then
            IsShowMatFee = True
        Else
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                readValue = "1"
                IsShowMatFee = True
            Else
                readValue = "0"
                IsShowMatFee = False
            End If
            MyBase.SaveOptionAddPar(readValue)
        End If

        Dim DBName As String = _item.TheProperty.DBName

        '
        Dim reportWriter As New ReportWritePrice(_item, IsShowMatFee)
        ' reportTitle and printStyle are never assigned, so they are passed as 0.
        WriteWorkSheet = reportWriter.W05(cell, beginSheetIndex, endSheetIndex, reportTitle, splitNameType, splitValue, shortNameType, printStyle, isDevide, splitChar, isShowMatFeeBase, shortInDevide, IsSelect, curID, 0, isWriteHeZhunTableAtMiddleOpt, checkGujiazejg)
    End Function

    Public Overrides ReadOnly Property NeedSetFormat() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Loads the saved options into the form, shows it, and then saves the form's result together
    ''' with the material-fee answer.
    ''' </summary>
    Public Overrides Function SetReportFormat() As Boolean
        Dim frm As frmReportProjPrice
        Dim buffer As String
        Dim oldSetting As Integer
        Dim splits() As String
        Try
            ' If LoadOption throws, buffer stays Nothing and the form opens with its own defaults.
            buffer = MyBase.LoadOption
        Catch ex As Exception

        End Try
        frm = New frmReportProjPrice
        Dim addPar As String
        With frm
            If (buffer IsNot Nothing) Then
                Try
                    ' This uses the same field positions as WriteWorkSheet. A parse failure
                    ' partway through leaves the remaining controls as the form set them.
                    splits = buffer.Split("@")
                    If splits(0) = "1" Then
                        .CheckBox1.Checked = True
                    Else
                        .CheckBox1.Checked = False
                    End If
                    If splits(1) = "1" Then .CheckBoxGlj.Checked = True
                    '
                    If splits(2) = "10" Then
                        .btn1.Checked = True
                    ElseIf splits(2) = "20" Then
                        .btn2.Checked = True
                    ElseIf splits(2) = "30" Then
                        .btn3.Checked = True
                    ElseIf splits(2) = "40" Then
                        .btn4.Checked = True
                    ElseIf splits(2) = "50" Then
                        .btn5.Checked = True
                        ' The separator text is restored only for type "50", matching where
                        ' WriteWorkSheet reads splits(3).
                        .TextBoxSplit.Text = splits(3)
                    End If
                    If splits(4) = "1" Then .checkGljDetail.Checked = True
                    If splits(5) = "1" Then .CheckNotShowFeeBase.Checked = True
                    ''
                    If splits(6) = "1" Then .CheckBoxChange.Checked = True
                    If (splits.Length >= 9) Then
                        If splits(7) = "1" Then
                            .CkbTotalEnd.Checked = True
                        Else
                            .CkbTotalEnd.Checked = False
                        End If
                        If splits(8) = "1" Then
                            .CkbPriceEnd.Checked = True
                        Else
                            .CkbPriceEnd.Checked = False
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            .ShowDialog()
            addPar = "0"
            ' The question is asked and its answer saved on every call, whatever was chosen in the
            ' form.
            If MessageBox.Show("材料费及未计价装置性材料费项目可设置不显示，是否显示？", "打印", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                addPar = "1"
            End If
            MyBase.SaveOptionAddPar(addPar)
            ' True is returned only on this path, after SaveOption. Otherwise the function ends
            ' and returns its default False.
            If .st Is Nothing OrElse (.st.Equals(oldSetting) = False) Then
                MyBase.SaveOption(.st)
                Return True
            End If
        End With
    End Function

#End Region
End Class
