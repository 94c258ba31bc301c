' Runs a Windows Forms updater that replaces the files of an installed application with the files
' named in pipe-separated lists held as form fields. The install folder and the installed version
' come from registry values under SubKey. The start button first takes two named mutexes, then
' calls UpdateA and UpdateWaterCost in that order. UpdateWaterCost checks the installed version
' and the ADLLList values, moves each main-list file into a Version<installed version> backup
' folder, and lets UpdateSpecial refresh report files through UpdateReports for each report list
' newer than the installed version. It then writes the new files and records NowVersion in the
' registry. A failed step moves files back from the backup folder, and success ends the
' application.
Imports System.Threading

Public Class FormMainList
    ''' <summary>
    ''' NowVersion is compared as a string against registry versions, so it must keep the fixed four
    ''' digits, dot, two digits form; string order only matches version order when every value has
    ''' the same width. With the dot removed it becomes the number passed to ADLLList.W and to the
    ''' fee dialog.
    ''' </summary>
    Private Const NowVersion As String = "2016.06"                                 '编译版本 

    ''' <summary>
    ''' Main file list, split on "|" by UpdateWaterCost. Each entry is a file name relative to the
    ''' install folder. It is moved to the backup folder, then written anew, and moved back from the
    ''' backup if any later step fails.
    ''' </summary>
    Private Const UpdateList As String = _
            "SetupFonts.exe|" & _
        "Aspose.Excel.dll|" & _
        "Aspose.Excel.lic|" & _
        "WaterCost.SetNetRockey.exe|" & _
        "NrClient.dll|" & _
        "A1.dll|" & _
        "A0.dll|" & _
        "regOCX.bat|" & _
        "AxInterop.SHDocVw.dll|" & _
        "Interop.SHDocVw.dll|" & _
        "WaterCost.UpdateVer.dll|" & _
        "WaterCost.Win.dll|" & _
        "清单模板.txt|" & _
        "A.dll|" & _
        "ApplicationConfig.xml|" & _
        "CommonCSharp.dll|" & _
        "e0.enc|" & _
        "e1.enc|" & _
        "WaterCost.Foundation.exe|" & _
        "WaterCost.FSD.dll|" & _
        "WaterCost.Item.exe|" & _
        "WaterCost.Module.dll|" & _
        "WaterCost.Report.dll|" & _
        "WaterCost.ReportOption.dll|" & _
        "使用手册.doc|" & _
        "Item.Sqle"

    ''' <summary>
    ''' Each report list names files below the Reports folder. UpdateSpecial picks the lists whose
    ''' threshold is not below the installed version, and UpdateReports backs up and rewrites the
    ''' named files.
    ''' </summary>
    Private Const ReportList As String = _
        "WaterCost.ReportList.dll|" & _
        "清单计价_单价分析表(2).cllb|" & _
        "清单计价_单价分析表(2).cll|" & _
        "清单计价_单价分析表(2).txt"


    Private Const ReportList0903 As String = _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "中间单价分析表.cll|" & _
        "中间单价分析表.cllb|" & _
        "中间单价分析表.txt|" & _
        "主要材料需用量表.cll|" & _
        "主要材料需用量表.cllb|" & _
        "主要材料需用量表.txt|" & _
        "人工预算单价计算表.cll|" & _
        "人工预算单价计算表.cllb|" & _
        "人工预算单价计算表.txt|" & _
        "人材机汇总表.cll|" & _
        "人材机汇总表.cllb|" & _
        "人材机汇总表.txt|" & _
        "分组工程报价组成表(按清单).cll|" & _
        "分组工程报价组成表(按清单).cllb|" & _
        "分组工程报价组成表(按清单).txt|" & _
        "分组工程报价组成表.cll|" & _
        "分组工程报价组成表.cllb|" & _
        "分组工程报价组成表.txt|" & _
        "单价分析表(主材价差).cll|" & _
        "单价分析表(主材价差).cllb|" & _
        "单价分析表(主材价差).txt|" & _
        "单价分析表(价差特殊情况).cll|" & _
        "单价分析表(价差特殊情况).cllb|" & _
        "单价分析表(单列中间单价).cll|" & _
        "单价分析表(单列中间单价).txt|" & _
        "单价分析表(单列主材).cll|" & _
        "单价分析表(单列主材).cllb|" & _
        "单价分析表(单列主材).txt|" & _
        "单价分析表(格式1).cll|" & _
        "单价分析表(格式1).cllb|" & _
        "单价分析表(格式1).txt|" & _
        "单价分析表(格式2).cll|" & _
        "单价分析表(格式2).cllb|" & _
        "单价分析表(格式2).txt|" & _
        "单价分析表(格式3).cll|" & _
        "单价分析表(格式3).cllb|" & _
        "单价分析表(格式3).txt|" & _
        "单价分析表(格式4).cll|" & _
        "单价分析表(格式4).cllb|" & _
        "单价分析表(格式4).txt|" & _
        "单价分析表(综合).cll|" & _
        "单价分析表(综合).cllB|" & _
        "单价分析表(综合).txt|" & _
        "单价分析表.cll|" & _
        "单价分析表.cllb|" & _
        "单价分析表.txt|" & _
        "子单价分析表.cll|" & _
        "子单价分析表.cllb|" & _
        "子单价分析表.txt|" & _
        "工程单价汇总表.cll|" & _
        "工程单价汇总表.cllb|" & _
        "工程单价汇总表.txt|" & _
        "工程量清单汇总表(含设备价).cll|" & _
        "工程量清单汇总表(含设备价).cllb|" & _
        "工程量清单汇总表(含设备价).txt|" & _
        "工程量清单汇总表.cll|" & _
        "工程量清单汇总表.cllb|" & _
        "工程量清单汇总表.txt|" & _
        "工程量清单表(含设备价).cll|" & _
        "工程量清单表(含设备价).cllb|" & _
        "工程量清单表(含设备价).txt|" & _
        "工程量清单表.cll|" & _
        "工程量清单表.cllb|" & _
        "工程量清单表.txt|" & _
        "总价承包项目分解表.cll|" & _
        "总价承包项目分解表.cllb|" & _
        "总价承包项目分解表.txt|" & _
        "报表设置.txt|" & _
        "施工机械台(组)班(时)费计算表.cll|" & _
        "施工机械台(组)班(时)费计算表.cllb|" & _
        "施工机械台(组)班(时)费计算表.txt|" & _
        "材料单价计算表.cll|" & _
        "材料单价计算表.cllb|" & _
        "材料单价计算表.txt|" & _
        "材料单位耗量表.cll|" & _
        "材料单位耗量表.cllb|" & _
        "混凝土及砂浆配合比计算表.cll|" & _
        "混凝土及砂浆配合比计算表.cllb|" & _
        "混凝土及砂浆配合比计算表.txt|" & _
        "清单计价_其他项目清单计价表.cll|" & _
        "清单计价_其他项目清单计价表.cllb|" & _
        "清单计价_分类分项工程量清单计价表(含设备价).cll|" & _
        "清单计价_分类分项工程量清单计价表(含设备价).cllb|" & _
        "清单计价_分类分项工程量清单计价表.cll|" & _
        "清单计价_分类分项工程量清单计价表.cllb|" & _
        "清单计价_单价分析表(1).cll|" & _
        "清单计价_单价分析表(1).cllb|" & _
        "清单计价_单价分析表(1).txt|" & _
        "清单计价_单价分析表(2).cll|" & _
        "清单计价_单价分析表(2).cllb|" & _
        "清单计价_单价分析表(2).txt|" & _
        "清单计价_单价分析表.cll|" & _
        "清单计价_单价分析表.cllb|" & _
        "清单计价_单价分析表.txt|" & _
        "清单计价_工程单价汇总表.cll|" & _
        "清单计价_工程单价汇总表.cllb|" & _
        "清单计价_工程单价费(税)率汇总表.cll|" & _
        "清单计价_工程单价费(税)率汇总表.cllb|" & _
        "清单计价_工程量清单报价总表.cll|" & _
        "清单计价_工程量清单报价总表.cllb|" & _
        "清单计价_工程项目总价表.cll|" & _
        "清单计价_工程项目总价表.cllb|" & _
        "清单计价_总说明.cll|" & _
        "清单计价_总说明.cllb|" & _
        "清单计价_投标人生产电、风、水、砂石基础单价汇总表.cll|" & _
        "清单计价_投标人生产电、风、水、砂石基础单价汇总表.cllb|" & _
        "清单计价_投标人自备施工机械台时(班)费汇总表(1).cll|" & _
        "清单计价_投标人自备施工机械台时(班)费汇总表(1).cllb|" & _
        "清单计价_投标人自备施工机械台时(班)费汇总表.cll|" & _
        "清单计价_投标人自备施工机械台时(班)费汇总表.cllb|" & _
        "清单计价_投标人自行采购主要材料预算价格汇总表.cll|" & _
        "清单计价_投标人自行采购主要材料预算价格汇总表.cllb|" & _
        "清单计价_招标人供应材料价格汇总表.cll|" & _
        "清单计价_招标人供应材料价格汇总表.cllb|" & _
        "清单计价_招标人提供施工机械台时(班)费汇总表.cll|" & _
        "清单计价_招标人提供施工机械台时(班)费汇总表.cllb|" & _
        "清单计价_措施项目分解表.cll|" & _
        "清单计价_措施项目分解表.cllb|" & _
        "清单计价_措施项目分解表.txt|" & _
        "清单计价_措施项目清单表(总价承包).cll|" & _
        "清单计价_措施项目清单表(总价承包).cllb|" & _
        "清单计价_措施项目清单计价表.cll|" & _
        "清单计价_措施项目清单计价表.cllb|" & _
        "清单计价_混凝土配合比材料费表.cll|" & _
        "清单计价_混凝土配合比材料费表.cllb|" & _
        "清单计价_零星工作项目计价表.cll|" & _
        "清单计价_零星工作项目计价表.cllb|" & _
        "计日工人工单价表.cll|" & _
        "计日工人工单价表.cllb|" & _
        "计日工人工单价表.txt|" & _
        "计日工机械单价表.cll|" & _
        "计日工机械单价表.cllb|" & _
        "计日工机械单价表.txt|" & _
        "计日工材料单价表.cll|" & _
        "计日工材料单价表.cllb|" & _
        "计日工材料单价表.txt"

    ''' <summary>
    ''' Two entries share one source line here and in the pair below; after concatenation only the
    ''' "|" separators decide where one name ends.
    ''' </summary>
    Private ReportList1001 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "单价分析表(主材价差).cll|" & _
        "单价分析表(主材价差).cllb|" & _
        "工程量清单汇总表(含设备价).cll|" & _
        "工程量清单汇总表(含设备价).cllb|" & _
        "工程量清单汇总表.cll|工程量清单汇总表.cllb|" & _
        "工程量清单表(含设备价).cll|" & _
        "清单计价_工程单价汇总表.cll|" & _
        "清单计价_工程单价汇总表.cllb|" & _
        "工程量清单表(含设备价).cllb|" & _
        "工程量清单表.cll|工程量清单表.cllb|" & _
        "清单计价_分类分项工程量清单计价表(含设备价).cll|" & _
        "清单计价_分类分项工程量清单计价表(含设备价).cllb|" & _
        "清单计价_分类分项工程量清单计价表.cll|" & _
        "清单计价_分类分项工程量清单计价表.cllb|" & _
        "清单计价_单价分析表(1).cll|" & _
        "清单计价_单价分析表(1).cllb|" & _
        "清单计价_单价分析表(2).cll|" & _
        "清单计价_单价分析表(2).cllb|" & _
        "清单计价_招标人供应材料价格汇总表.cll|" & _
        "清单计价_招标人供应材料价格汇总表.cllb|" & _
        "清单计价_措施项目清单表(总价承包).cll|" & _
        "清单计价_措施项目清单表(总价承包).cllb|" & _
        "清单计价_零星工作项目计价表.cll|" & _
        "清单计价_零星工作项目计价表.cllb|" & _
        "清单计价_单价分析表.cll|" & _
        "清单计价_单价分析表.cllb|" & _
        "砂石料单价工料机汇总表.cll|" & _
        "砂石料单价工料机汇总表.cllb|" & _
        "混凝土及砂浆配合比计算表(格式1).cll|" & _
        "混凝土及砂浆配合比计算表(格式1).cllb|" & _
        "单价分析表(主材耗量统计).cllb|" & _
        "单价分析表(主材耗量统计).cll|" & _
        "单价分析表(主材价差)(主材耗量统计格式2).cll|" & _
        "单价分析表(主材价差)(主材耗量统计格式2).cllb|" & _
        "单价分析表(运杂费).cll|" & _
        "单价分析表(运杂费).cllb|" & _
        "工程量清单表(双货币).cll|" & _
        "工程量清单表(双货币).cllb"

    Private ReportList1005 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "清单计价_单价分析表.cll|" & _
        "清单计价_单价分析表.cllb|" & _
        "清单计价_单价分析表(1).cllb|" & _
        "清单计价_单价分析表(1).cll|" & _
        "清单计价_分类分项工程量清单计价表.cllb|" & _
        "清单计价_分类分项工程量清单计价表.cll|" & _
        "分组工程报价组成表(按清单).cll|" & _
        "分组工程报价组成表(按清单).cllb|" & _
        "清单计价_工程单价汇总表.cll|" & _
        "清单计价_工程单价汇总表.cllb"

    ''' <summary>
    ''' Most later lists repeat the same five assemblies, so an old install has those files backed
    ''' up and written again once for each list that applies in a single run.
    ''' </summary>
    Private ReportList1104 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll"

    Private ReportList1105 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "单价分析表(单列中间单价).txt|" & _
        "单价分析表(单列主材).txt|" & _
        "单价分析表(格式1).txt|" & _
        "单价分析表(格式2).txt|" & _
        "单价分析表(格式2).cll|" & _
        "单价分析表(格式2).cllb|" & _
        "单价分析表(格式3).txt|" & _
        "单价分析表(格式4).txt|" & _
        "单价分析表(主材耗量统计).txt|" & _
        "单价分析表(主材价差).txt|" & _
        "单价分析表(综合).txt|" & _
        "单价分析表.txt|" & _
        "总价承包项目分解表.txt"

    Private ReportList1112 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "单价分析表(人材机价差).cllb|" & _
        "单价分析表(人材机价差).cll|" & _
        "分组工程报价组成表(按清单)格式2.cll|" & _
        "分组工程报价组成表(按清单)格式2.cllb|" & _
        "清单计价_施工机械台时(班)费汇总表.cllb|" & _
        "清单计价_施工机械台时(班)费汇总表.cll|" & _
        "施工机械台(组)班(时)费用计算表(格式1).cllb|" & _
        "施工机械台(组)班(时)费用计算表(格式1).cll"

    Private ReportList1202 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll"

    Private ReportList1209 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "砂石料分解表.cll|" & _
        "砂石料分解表.cllb"

    Private ReportList1211 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll"

    Private ReportList1303 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "清单计价_工程单价汇总表.cllb|" & _
        "清单计价_工程单价汇总表.cll|" & _
        "清单计价_工程项目总价表(格式1).cll|" & _
        "清单计价_工程项目总价表(格式1).cllb|" & _
        "清单计价_分类分项工程量清单计价表.cll|" & _
        "清单计价_分类分项工程量清单计价表.cllb|" & _
        "清单计价_单价分析表.cll|" & _
        "清单计价_单价分析表(1).cll|" & _
        "单价分析表(单列主材1).cll|" & _
        "单价分析表(单列主材1).cllb|" & _
        "单价分析表(主材耗量统计).cll|" & _
        "单价分析表(主材价差).cll|" & _
        "单价分析表(单列主材).cll|" & _
        "单价分析表(单列主材1).cll|" & _
        "单价分析表(人材机价差).cll|" & _
        "单价分析表(格式2).cll|" & _
        "单价分析表(格式1).cll|" & _
        "单价分析表.cll|" & _
        "清单计价_分类分项工程量清单计价表.cllb|" & _
        "清单计价_分类分项工程量清单计价表.cll"

    Private ReportList1306 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll"

    Private ReportList1412 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "人工单价表.cllb|" & _
        "人工单价表.cll"

    Private ReportList1503 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "人工单价表.cllb|" & _
        "人工单价表.cll|" & _
        "清单计价_工程量清单单价组合表.cll|" & _
        "清单计价_工程量清单单价组合表.cllb|" & _
        "清单计价_混凝土（砂浆）配合比材料费表.cll|" & _
        "清单计价_混凝土（砂浆）配合比材料费表.cllb|" & _
        "清单计价_施工机械台时(班)费汇总表(格式1).cll|" & _
        "清单计价_施工机械台时(班)费汇总表(格式1).cllb|" & _
        "清单计价_工程单价费(税)率汇总表(格式1).cllb|" & _
        "清单计价_工程单价费(税)率汇总表(格式1).cll|" & _
        "清单计价_工程项目总价表(格式2).cllb|" & _
        "清单计价_工程项目总价表(格式2).cll"

    Private ReportList1511 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "单价分析表(定额主材单列).cll|" & _
        "单价分析表(定额主材单列).cllb"

    Private ReportList1603 As String = _
        "watercost.reportChildPriceXtra.dll|" & _
        "WaterCost.ReportList.dll|" & _
        "WaterCost.ReportXtra_0903.dll|" & _
        "WaterCost.ReportXtra.dll|" & _
        "WaterCost.ReportXtra_0604.dll|" & _
        "分组工程报价组成表(按清单)格式3.cll|" & _
        "分组工程报价组成表(按清单)格式3.cllb|" & _
        "单价分析表(耗量提效系数).cllb|" & _
        "单价分析表(耗量提效系数).cll|" & _
        "清单计价_单价分析表.cll|" & _
        "工程量清单表.cll|" & _
        "清单计价_投标人生产电、风、水、砂石基础单价汇总表.cll|" & _
        "材料单价计算表.cll|" & _
        "清单计价_措施项目分解表.cll"

    Private ReportList1606 As String = _
    "WaterCost.ReportList.dll|" & _
    "WaterCost.ReportXtra_0903.dll|" & _
    "WaterCost.ReportXtra.dll|" & _
    "WaterCost.ReportXtra_0604.dll|" & _
    "watercost.reportChildPriceXtra.dll|" & _
    "分组工程报价组成表(按清单)格式3.cll|" & _
    "分组工程报价组成表(按清单)格式3.cllb|" & _
     "清单计价_工程单价汇总表（安装）.cllb|" & _
    "清单计价_工程单价汇总表（安装）.cll|" & _
        "清单计价_工程单价汇总表.cllb|" & _
        "清单计价_工程单价汇总表.cll|" & _
            "清单计价_投标人生产电、风、水、砂石基础单价汇总表.cllb|" & _
        "清单计价_投标人生产电、风、水、砂石基础单价汇总表.cll"

    ''' <summary>
    ''' Unlike the other lists, UpdateA writes this one into the system directory rather than the
    ''' install folder. It is split on "|" the same way, so more names can be added with that
    ''' separator.
    ''' </summary>
    Private UpdateListA As String = "A.dll"                                        '采用的加密锁动态库

    ''' <summary>
    ''' FormMain_Load and UpdateWaterCost read these values, and UpdateWaterCost writes VersionKey
    ''' back only after every file has been copied.
    ''' </summary>
    Private Const SubKey As String = "SOFTWARE\WaterCostList"                      '注册表子键
    Private Const VersionKey As String = "Version"                                 '注册表Version子键
    Private Const SetupDirKey As String = "SetupDir"                               '注册表SetupDir子键
    ''' <summary>
    ''' ReportDir is appended directly to the SetupDir value read from the registry. Report files
    ''' therefore live in &lt;SetupDir&gt;\Reports\, while their backups share the Version folder
    ''' used for the main files.
    ''' </summary>
    Private Const ReportDir As String = "\Reports\"                                '报表文件存放的目录名

    ''' <summary>
    ''' Windows Forms and the modal dialogs shown later need the UI thread to run in a
    ''' single-threaded apartment.
    ''' </summary>
    <STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New FormMainList())
    End Sub

    '实现代码
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows the target version, plus the installed version and folder when the Version value can
    ''' be read; otherwise it shows the not-installed texts. The progress bar stays hidden until the
    ''' update starts.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim SetupDir As String
        Dim RegVersion As String
        LabelNewVersion.Text = ResourceList.Items("VERSION_NEW", NowVersion)
        If UtilityList.ReadReg(SubKey, VersionKey, RegVersion) Then
            LabelOldVersion.Text = ResourceList.Items("VERSION_NOW", RegVersion)
            UtilityList.ReadReg(SubKey, SetupDirKey, SetupDir)
            lblSoftDir.Text = ResourceList.Items("SOFT_DIR", SetupDir)
        Else
            LabelOldVersion.Text = ResourceList.Items("WAR_NOSETUP")
            lblSoftDir.Text = ResourceList.Items("SOFT_DIR_Not")
        End If
        Me.Text = Me.Text & "-" & NowVersion
        ProgBar.Visible = False
    End Sub

    Private Sub ButtonBegin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBegin.Click
        ' Named mutexes are shared across processes by name. WaitOne with a zero timeout tests
        ' ownership without blocking, so the update refuses to start when another process already
        ' owns either name.
        Dim BeginSign As New Mutex(False, "Warter Cost Item")
        Dim OpenSign As New Mutex(False, "Warter Cost Foundation")

        If Not BeginSign.WaitOne(TimeSpan.Zero, False) Then
            ResourceList.ShowMessage("WAR_EXIT_APP1")
            Exit Sub
        End If

        ' BeginSign has to be released here, because this path exits before the Try block whose
        ' Finally releases both mutexes.
        If Not OpenSign.WaitOne(TimeSpan.Zero, False) Then
            ResourceList.ShowMessage("WAR_EXIT_APP2")
            BeginSign.ReleaseMutex()
            BeginSign.Close()
            Exit Sub
        End If


        ' The bar restarts from 0 on each click and shows one step at once. Later steps only add
        ' to it.
        ProgBar.Value = 0
        ProgBar.Visible = True
        ProgBar.Increment(1)

        Try
        ' UpdateA runs before any version or ADLLList check, so its files are written even when
        ' UpdateWaterCost later stops.
        UpdateA()

        ' A False result covers no install found, no update needed, a declined dialog and a failed
        ' update; each of these hides the bar and closes the form. On success UpdateWaterCost has
        ' already called Application.Exit.
        If Not UpdateWaterCost() Then
            ProgBar.Visible = False
            Me.Close()
        End If

        Finally
        ' Reached on every path after both mutexes were taken, exceptions included.
        ' Application.Exit does not abort the running method, so the releases also run after a
        ' successful update.
        BeginSign.ReleaseMutex()
        BeginSign.Close()

        OpenSign.ReleaseMutex()
        OpenSign.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the backup, the report lists, every file write and the registry write
    ''' all succeed. Each earlier False return happens before any file is moved.
    ''' </summary>
    Private Function UpdateWaterCost() As Boolean
        Dim i As Integer, V As Integer
        Dim ex As Exception
        Dim j As Integer, FullRight As Boolean
        Dim ListSpliter() As String
        Dim KeyResult As Boolean
        Dim SetupDir As String
        Dim RegVersion As String = ""
        ' The split is done once, and the backup, write and restore loops all index this same
        ' array, so they touch the same names in the same order.
        ListSpliter = UpdateList.Split("|")
        '获取软件的安装目录和版本信息
        If Not UtilityList.ReadReg(SubKey, VersionKey, RegVersion) OrElse _
            Not UtilityList.ReadReg(SubKey, SetupDirKey, SetupDir) Then
            ' Both registry values must be readable. OrElse stops at the first failed read, so
            ' SetupDir is only read once Version was read.
            ResourceList.ShowMessage("WAR_NOSETUP")
            Return False
        End If

        ProgBar.Increment(1)
        ' This is a string comparison. "2016.06" < "2016.07" is True, so an installed version
        ' newer than NowVersion stops here; an equal version passes and the same files are
        ' installed again.
        If NowVersion < RegVersion Then
            '不需要升级
            ResourceList.ShowMessage("WAR_NOT_NEED")
            Return False
        End If

        Dim keytype As Integer

        ' When ADLLList.U yields -1, only the confirmation is asked. ADLLList.R is then never
        ' read, V stays 0, and the WriteCount step inside the Else branch is skipped.
        keytype = ADLLList.U                                '获取锁的类型
        If keytype = -1 Then
            If Not ResourceList.ShowOkCancel("WAR_NEED_ROCKEY") Then    '如果是红锁，显示如下信息
                Return False
            End If
        Else                                            '否则
            ' V is compared as an integer with six-digit values shaped like NowVersion without its
            ' dot. Every branch calls ShowDlgForFee the same way, so any V below 201606 must pass
            ' the dialog, and V of 201606 or more skips it. For example V = 201511 fails V <
            ' 201511 but meets V < 201603, so the dialog is shown.
            V = ADLLList.R
            If V <= 200812 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 200813 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 200814 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 200815 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 200903 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201001 Then
                '2010.01之后软件将进行加密，不允许给考核用户升级，所以在这里加入了验证指纹的过程
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201005 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201006 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201007 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201104 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201105 Then
                '2011.05之后软件将进行加密，不允许给考核用户升级，所以在这里加入了验证指纹的过程
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201106 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201107 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201108 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201112 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If

            ElseIf V <= 201201 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201202 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201203 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201204 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201205 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201209 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201211 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201303 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201306 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201311 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201412 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V <= 201503 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V < 201511 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V < 201603 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            ElseIf V < 201606 Then
                If Not ShowDlgForFee() Then
                    Return False
                End If
            End If
            ' Runs only after the dialog has been accepted, and only for V at or below 201005.
            If V <= 201005 Then
                ADLLList.WriteCount(180)
            End If

        End If

        ProgBar.Increment(1)

        '备份原来版本，保存在<软件目录>\Version<旧版本号>目录下

        For i = 0 To ListSpliter.Length - 1
            Try
                ' Each main file goes to <SetupDir>\Version<RegVersion>\<name>. Exceptions from
                ' MoveFile are swallowed, so a missing or locked file does not stop the update.
                ' The last argument is False here and True in the restore loop below.
                UtilityList.MoveFile(SetupDir & "\" & ListSpliter(i), SetupDir & "\Version" & RegVersion & "\" & ListSpliter(i), False)
            Catch ex
            End Try
            ProgBar.Increment(3)        '移动文件
        Next

        KeyResult = True

        ' Runs after the main files were moved out but before the new ones are written. If it
        ' fails, no main file is written and the Else branch below moves the backups back.
        KeyResult = UpdateSpecial(RegVersion, SetupDir)


        If KeyResult Then
            ' This loop does not stop at a failed WriteFile. It attempts every name, and any
            ' single failure still sends the whole list through the restore branch.
            For j = 0 To ListSpliter.Length - 1
                ProgBar.Increment(10)

                '将新的文件拷贝到原软件目录下
                If Not UtilityList.WriteFile(ListSpliter(j), SetupDir & "\" & ListSpliter(j)) Then
                    KeyResult = False
                End If
            Next
        End If

        If KeyResult Then
            ' A failed registry write counts as a failed update and goes to the restore branch.
            KeyResult = UtilityList.WriteReg(SubKey, VersionKey, NowVersion)       '写版本号信息
        End If

        If KeyResult Then
            LabelOldVersion.Text = ResourceList.Items("VERSION_NOW", NowVersion)

            ' The bar is set to Maximum on success, whatever total the per-file increments
            ' reached.
            ProgBar.Value = ProgBar.Maximum
            ResourceList.ShowMessage("UPDATE_OK")
            Dim DateStr As String
            ' For example "2016.06" becomes "201606"; this string reaches ADLLList.W only after
            ' the registry already holds the new version.
            DateStr = NowVersion.Replace(".", "")
            FullRight = ADLLList.W(DateStr)

            System.Windows.Forms.Application.Exit()                  '退出Setup
        Else
            ' Only the main list is moved back here. Report files were already moved back inside
            ' UpdateReports for the list that failed, and that failure is what made UpdateSpecial
            ' return False.
            ResourceList.ShowError("WAR_UPDATE_FAILED")
            '如果升级失败，将文件还原
            For j = 0 To ListSpliter.Length - 1
                '将原来备份的文件拷贝回来
                UtilityList.MoveFile(SetupDir & "\Version" & RegVersion & "\" & ListSpliter(j), SetupDir & "\" & ListSpliter(j), True)
            Next
        End If
        Return KeyResult
    End Function

    ''' <summary>
    ''' Exits without touching the mutexes, the registry or any file.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        System.Windows.Forms.Application.Exit()
    End Sub

    ''' <summary>
    ''' Compares old as a string against each threshold. The checks cascade, so an older install
    ''' receives every later list in order, and the chain stops at the first list that fails. For
    ''' example old = "2012.09" fails the first eight thresholds and applies ReportList1209 through
    ''' ReportList1606, nine lists in all.
    ''' </summary>
    Private Function UpdateSpecial(ByVal old As String, ByVal dir As String) As Boolean
        Dim KeyResult As Boolean = True
        '处理特殊情况，对报表软件的处理
        If old <= "2008.15" Then
            ' This first check has no KeyResult guard because KeyResult starts True.
            KeyResult = UpdateReports(old, dir, ReportList)         '更新清单报表
        End If
        If KeyResult AndAlso old <= "2009.03" Then
            KeyResult = UpdateReports(old, dir, ReportList0903)       '更新清单0903的报表
        End If
        If KeyResult AndAlso old <= "2010.01" Then
            KeyResult = UpdateReports(old, dir, ReportList1001)       '更新清单1001的报表
        End If
        If KeyResult AndAlso old <= "2010.07" Then
            KeyResult = UpdateReports(old, dir, ReportList1005)       '更新清单1005的报表
        End If
        If KeyResult AndAlso old <= "2011.04" Then
            KeyResult = UpdateReports(old, dir, ReportList1104)       '更新清单1104的报表
        End If
        If KeyResult AndAlso old <= "2011.07" Then
            KeyResult = UpdateReports(old, dir, ReportList1105)       '更新清单1105的报表
        End If
        If KeyResult AndAlso old <= "2011.12" Then
            KeyResult = UpdateReports(old, dir, ReportList1112)       '更新清单1112的报表
        End If
        If KeyResult AndAlso old <= "2012.02" Then
            KeyResult = UpdateReports(old, dir, ReportList1202)       '更新清单1202的报表
        End If
        If KeyResult AndAlso old <= "2012.09" Then
            KeyResult = UpdateReports(old, dir, ReportList1209)       '更新清单1209的报表
        End If
        If KeyResult AndAlso old <= "2012.11" Then
            KeyResult = UpdateReports(old, dir, ReportList1211)       '更新清单1211的报表
        End If
        If KeyResult AndAlso old <= "2013.03" Then
            KeyResult = UpdateReports(old, dir, ReportList1303)       '更新清单1303的报表
        End If
        If KeyResult AndAlso old <= "2013.06" Then
            KeyResult = UpdateReports(old, dir, ReportList1306)       '更新清单1306的报表
        End If
        If KeyResult AndAlso old <= "2014.12" Then
            KeyResult = UpdateReports(old, dir, ReportList1412)       '更新清单1412的报表
        End If
        If KeyResult AndAlso old <= "2015.03" Then
            KeyResult = UpdateReports(old, dir, ReportList1503)       '更新清单1503的报表
        End If
        If KeyResult AndAlso old <= "2015.11" Then
            KeyResult = UpdateReports(old, dir, ReportList1511)       '更新清单1511的报表
        End If
        If KeyResult AndAlso old <= "2016.03" Then
            KeyResult = UpdateReports(old, dir, ReportList1603)       '更新清单1603的报表
        End If
        ' UpdateWaterCost already stopped when NowVersion < old, so this version check always
        ' holds and ReportList1606 is applied unless an earlier list failed.
        If KeyResult AndAlso old <= NowVersion Then
            KeyResult = UpdateReports(old, dir, ReportList1606)       '更新清单1606的报表
        End If
        Return KeyResult
    End Function

    ''' <summary>
    ''' Backs up and rewrites one report list. For setupDir D and oldVersion "2012.09", a name X
    ''' moves from D\Reports\X to D\Version2012.09\X and is then written fresh to D\Reports\X. A
    ''' False result stops UpdateSpecial's chain and sends UpdateWaterCost to its restore branch.
    ''' </summary>
    Private Function UpdateReports(ByVal oldVersion As String, ByVal setupDir As String, ByVal updateList As String) As Boolean
        Dim i As Integer
        Dim FileDir, FileName As String
        Dim ListSpliter() As String
        Dim KeyResult As Boolean = True
        FileDir = setupDir + ReportDir
        FileName = setupDir & "\Version" & oldVersion & "\"
        ListSpliter = updateList.Split("|")
        For i = 0 To ListSpliter.Length - 1
            ' The result of MoveFile is not checked, so a name that cannot be backed up does not
            ' stop the list.
            UtilityList.MoveFile(FileDir + ListSpliter(i), FileName + ListSpliter(i), False)
            ProgBar.Increment(3)
        Next

        For i = 0 To ListSpliter.Length - 1
            KeyResult = UtilityList.WriteFile(ListSpliter(i), FileDir & ListSpliter(i))
            ProgBar.Increment(3)
            ' Unlike the main list in UpdateWaterCost, this loop stops at the first failed write.
            If Not KeyResult Then
                Exit For
            End If
        Next

        If Not KeyResult Then
            ' Every entry of this list is moved back, including names whose write was never
            ' attempted, since the first loop moved all of them out. Lists that finished before
            ' this one keep their new files.
            For i = 0 To ListSpliter.Length - 1
                UtilityList.MoveFile(FileName + ListSpliter(i), FileDir + ListSpliter(i), True)
            Next
        End If
        Return KeyResult
    End Function

    ''' <summary>
    ''' Writes each UpdateListA entry to Environment.SystemDirectory and stops at the first failed
    ''' write. The value returned is the result of the last write attempted, not the True assigned
    ''' to the function name.
    ''' </summary>
    Private Function UpdateA() As Boolean
        Dim i As Integer
        Dim rootDir As String
        Dim ListSpliter() As String
        Dim KeyResult As Boolean = True
        ListSpliter = UpdateListA.Split("|")
        rootDir = System.Environment.SystemDirectory
        UpdateA = True
        For i = 0 To ListSpliter.Length - 1

            KeyResult = UtilityList.WriteFile(ListSpliter(i), rootDir + "\" & ListSpliter(i))
            If Not KeyResult Then
                Exit For
            End If
        Next

        Return KeyResult
    End Function
    ''' <summary>
    ''' Builds Ids from ADLLList.H and ADLLList.U with "A" between them; for example H 123 and U 4
    ''' give "123A4". Version gets NowVersion without its dot. The form is shown modally and
    ''' CodeRight is read after it closes, so a False result stops UpdateWaterCost before any file
    ''' is moved.
    ''' </summary>
    Private Function ShowDlgForFee() As Boolean
        Dim V As String = ADLLList.H.ToString
        Dim K As String = ADLLList.U.ToString
        Dim inV As New ForInValidList
        inV.Ids = V & "A" & K
        inV.Version = NowVersion.Replace(".", "")
        inV.ShowDialog()
        Return inV.CodeRight
    End Function
End Class
