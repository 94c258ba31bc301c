Imports System.Data.SqlClient

''' <summary>
''' 1. 数据库结构的同步升级且改变版本信息及注册表的方法。
''' </summary>
Public Class VerInfo
#Region "版本号常量0622"

    ''' <summary>
    ''' Every stored project version accepted by UpdateVerInfo has a constant here and a case
    ''' there; the GET_VERSION result is compared with these values as integers. Some versions,
    ''' such as 200502, 200608 and 201006, have a case but no UpdateTo method of their own.
    ''' </summary>
    Private Const Version200502 As Int32 = 200502
    ''' <summary>
    ''' The constants run in ascending numeric order. Select Case in UpdateVerInfo compares the
    ''' Int32 read from the database with each label, so only exact values match. A stored 200503,
    ''' which lies between Version200502 and this constant, matches no case and runs nothing.
    ''' </summary>
    Private Const Version200504 As Int32 = 200504
    Private Const Version200506 As Int32 = 200506
    Private Const Version200508 As Int32 = 200508
    Private Const Version200509 As Int32 = 200509
    Private Const Version200510 As Int32 = 200510
    Private Const Version200512 As Int32 = 200512
    Private Const Version200601 As Int32 = 200601
    Private Const Version200604 As Int32 = 200604
    Private Const Version200606 As Int32 = 200606
    Private Const Version200608 As Int32 = 200608
    Private Const Version200609 As Int32 = 200609
    Private Const Version200611 As Int32 = 200611
    Private Const Version200701 As Int32 = 200701
    Private Const Version200710 As Int32 = 200710
    Private Const Version200801 As Int32 = 200801
    Private Const Version200802 As Int32 = 200802
    Private Const Version200803 As Int32 = 200803
    Private Const Version200804 As Int32 = 200804
    Private Const Version200805 As Int32 = 200805
    Private Const Version200806 As Int32 = 200806
    Private Const Version200807 As Int32 = 200807
    Private Const Version200808 As Int32 = 200808
    Private Const Version200809 As Int32 = 200809
    Private Const Version200810 As Int32 = 200810
    Private Const Version200811 As Int32 = 200811
    Private Const Version200812 As Int32 = 200812
    Private Const Version200813 As Int32 = 200813
    Private Const Version200814 As Int32 = 200814
    Private Const Version200815 As Int32 = 200815
    Private Const Version200816 As Int32 = 200816
    Private Const Version200817 As Int32 = 200817
    Private Const Version200818 As Int32 = 200818
    Private Const Version200819 As Int32 = 200819
    Private Const Version200820 As Int32 = 200820
    Private Const Version200821 As Int32 = 200821
    Private Const Version200822 As Int32 = 200822
    ''' <summary>
    ''' The list jumps from 200822 to 201001, with no constant in between. A database stored at
    ''' 200822 therefore goes straight from its stored value to UpdateTo201001 and then
    ''' UpdateTo201004. A stored value such as 200900 matches no case.
    ''' </summary>
    Private Const Version201001 As Int32 = 201001
    Private Const Version201004 As Int32 = 201004
    Private Const Version201005 As Int32 = 201005
    Private Const Version201006 As Int32 = 201006
    Private Const Version201007 As Int32 = 201007
    ''' <summary>
    ''' From Version201211 on, each constant is both a case label and the name of a step method. The
    ''' tail shared by every longer chain is UpdateTo201302, UpdateTo201303, UpdateTo201306,
    ''' UpdateTo201311, UpdateTo201503, UpdateTo201511 and UpdateTo201606, in that order.
    ''' </summary>
    Private Const Version201211 As Int32 = 201211
    Private Const Version201302 As Int32 = 201302
    Private Const Version201303 As Int32 = 201303
    Private Const Version201306 As Int32 = 201306
    Private Const Version201311 As Int32 = 201311
    Private Const Version201503 As Int32 = 201503
    Private Const Version201511 As Int32 = 201511
    ''' <summary>
    ''' Version201606 is the newest constant. VersionNewEst points at it, every successful case sets
    ''' verIng to it, and UpdateVerInfo passes it to the UPDATE_VERSION resource lookup. Moving the
    ''' newest version means changing all three uses together.
    ''' </summary>
    Private Const Version201606 As Int32 = 201606
    ' 2. 升级数据库的版本信息,每次发布新版进行数据库升级的时候,应改变此值为新的版本信息。
    Public Const VersionNewEst As Int32 = Version201606
    ''' <summary>
    ''' Set by UpdateVerInfo to the version read before any step runs, and not changed after a
    ''' successful upgrade. Being Shared, it holds the value from the most recent call in the
    ''' process.
    ''' </summary>
    Public Shared VersionoldEst As Int32
    ''' <summary>
    ''' Foundation versions are strings because they are read from Options.OptionValue and
    ''' matched as text in UpdateFoundation.
    ''' </summary>
    Private Const FoundationVer200701 As String = "200701"
    ''' <summary>
    ''' These strings are matched as exact text by UpdateFoundation, not as numbers. A stored
    ''' "201303" selects its case, while "201303 " with a trailing space or "0201303" matches none
    ''' of them and falls to Case Else, which runs no foundation step.
    ''' </summary>
    Private Const FoundationVer200801 As String = "200801"
    Private Const FoundationVer200802 As String = "200802"
    Private Const FoundationVer200803 As String = "200803"
    Private Const FoundationVer200804 As String = "200804"
    Private Const FoundationVer200805 As String = "200805"
    Private Const FoundationVer200806 As String = "200806"
    Private Const FoundationVer200807 As String = "200807"
    Private Const FoundationVer200808 As String = "200808"
    Private Const FoundationVer201005 As String = "201005"
    Private Const FoundationVer201006 As String = "201006"
    Private Const FoundationVer201007 As String = "201007"
    ''' <summary>
    ''' FoundationVer201008 and FoundationVer201009 have no project-side counterpart among the Int32
    ''' constants. The two lists are read and matched independently, one by UpdateVerInfo from
    ''' GET_VERSION and one by UpdateFoundation from the Options table.
    ''' </summary>
    Private Const FoundationVer201008 As String = "201008"
    Private Const FoundationVer201009 As String = "201009"
    ''' <summary>
    ''' The foundation list has nothing between 201009 and 201205. UpdateFTo201205 therefore
    ''' directly follows UpdateFTo201009 in every foundation chain that includes both.
    ''' </summary>
    Private Const FoundationVer201205 As String = "201205"
    Private Const FoundationVer201209 As String = "201209"
    Private Const FoundationVer201211 As String = "201211"
    Private Const FoundationVer201303 As String = "201303"
    Private Const FoundationVer201306 As String = "201306"
    Private Const FoundationVer201503 As String = "201503"
    ''' <summary>
    ''' This value equals FoundationVerNew as text. After a successful UpdateFoundation stores
    ''' FoundationVerNew in FVer, the next call reads "201603" and selects the case for this
    ''' constant.
    ''' </summary>
    Private Const FoundationVer201603 As String = "201603" '基础数据库更新添加表
    ''' <summary>
    ''' Written to the FVer row after the foundation chain. It has to equal the version of the
    ''' last UpdateFTo step that the chains end with, here the 201603 step.
    ''' </summary>
    Private Const FoundationVerNew As String = "201603"
#End Region
#Region " 方案数据库 "
    ''' <summary>
    ''' Last project step; every case from 200502 through 201511 ends with it. Its final script
    ''' is also run on its own for databases already at 201606, so that script must tolerate
    ''' repeated application. It runs in the caller's transaction like every step.
    ''' </summary>
    Public Shared Sub UpdateTo201606(ByVal tr As SqlTransaction)
        ' This step is reached by every case from 200502 through 201511, which is 49 stored values
        ' when 200606 and 200608 are counted separately, and it is always the last call of those
        ' cases. The four scripts run in the listed order on tr, and each one sees the effects of
        ' the ones before it inside the transaction. An exception from any of them goes to the
        ' Catch in UpdateVerInfo, which returns -1 and rolls back every earlier step as well.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201606_Create_CompMaterial"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201606_AlterTable_AddIscomp"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201606_AddFoundationData"))
        ' The 201606 case of UpdateVerInfo runs this same key inline, and UpdateTo2016061115 runs
        ' it too. So a database at any accepted version receives this script on every successful
        ' call, whether it went through a full chain or was already current.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20161116_ALterPR_Report_ProjPrice"))
    End Sub 'UpdateTo201606
    ''' <summary>
    ''' Runs one script: the 20161116_ALterPR_Report_ProjPrice key that also ends UpdateTo201606. It
    ''' takes a transaction like the other steps and neither reads nor writes the stored version
    ''' itself, so running it changes nothing that UpdateVerInfo uses to choose a chain.
    ''' </summary>
    Public Shared Sub UpdateTo2016061115(ByVal tr As SqlTransaction)
        '分离之后 工程总价无安装费
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20161116_ALterPR_Report_ProjPrice"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201503; its four trigger scripts run in the listed order.
    ''' </summary>
    Public Shared Sub UpdateTo201511(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 201503. The four keys carry the 20160123_
        ' prefix even though the step is named 201511. Each trigger script is a separate command
        ' on tr. If the third one fails, the first two are discarded with the rest of the
        ' transaction rather than left in place.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20160123_CreateTrigger_InsertItemUser"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20160123_CreateTrigger_UpdateItemUser"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20160123_CreateTrigger_DeleteItemUser"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20160123_CreateTrigger_UpdateItemName"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201311. The table and column changes come before the scripts that
    ''' update and select the new data, and each table creation precedes its data insert.
    ''' </summary>
    Public Shared Sub UpdateTo201503(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 201311. In the 47-step chain from 200502 it is
        ' step 45. The key 201503_CreatTable_FetchFeeEgTypeDic has a foundation counterpart,
        ' F_201503_CreatTable_FetchFeeEgTypeDic, which UpdateFTo201503 runs under the separate
        ' foundation transaction. One of the two can therefore succeed while the other is rolled
        ' back.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_AlterSetup_ItemName500"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_AlterSetup_Addis2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_AlterSetup_UPDATE_is2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_AlterSetup_SELECT_is2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_CreateTable_ManualPer2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_InsertData_ManualPer2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_CreateTable_ManualVal2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_InsertData_ManualVal2014"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_CreatTable_FetchFeeEgTypeDic"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201503_Alter_PR_Report_AssortSelectDistinctDetail"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201306; runs a single procedure script.
    ''' </summary>
    Public Shared Sub UpdateTo201311(ByVal tr As SqlTransaction)
        ' Keys ending in PR_ProjRationDetail_SelectPriceDetail appear in UpdateTo200803,
        ' UpdateTo200821, UpdateTo201004, UpdateTo201211, UpdateTo201306 and here. Steps run in
        ' ascending order, so this 201306_ key is the last of them to run in any chain that
        ' reaches this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201306_PR_ProjRationDetail_SelectPriceDetail"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201303; ten procedure scripts, run in the listed order.
    ''' </summary>
    Public Shared Sub UpdateTo201306(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 201303. All ten keys carry the 201305_ prefix,
        ' and 201305_Alter_PriceComputeAll runs before the nine procedure keys. Several of those
        ' keys end with the same names as keys in UpdateTo200803 and UpdateTo201211, and they run
        ' after those in every chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_Alter_PriceComputeAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_ProjRationDetail_SelectPriceDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_ProjRationDetail_SelectPriceDetailAndFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_ProjRationDetail_SelectRationDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_ProjRationDetail_SelectRationDetail_Road"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_ProjSemiPrice_ComputeAllPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_ProjSemiRationDetail_GetPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_ProjSemiRationDetail_SelectPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_ProjSemiRationDetail_SelectRationFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201305_PR_PriceMaterialFSDDEtail_Select"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201302. The column is added before the procedures that read and write
    ''' it, and PriceManualStandard is created before its preparation script.
    ''' </summary>
    Public Shared Sub UpdateTo201303(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 201302, with eleven calls in all. The first
        ' nine keys carry the 20130215 prefix and the last two the 20130303_ prefix.
        ' 20130215PricemachineAddCol comes before the four Pricemachine procedure keys that follow
        ' it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PricemachineAddCol"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PricemachineSelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PricemachineInsert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PricemachineSelectUsed"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PricemachineUpdate"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PriceAssortDetailUpdate"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PR_ProjRationDetail_SelectRationDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PR_Report_SumProjPriceOnePrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130215PR_Report_SumProjPriceOnePrice_semiRation"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130303_Create_PriceManualStandard"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20130303_PrePare_PriceManualStandard"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201211; report and setup changes, run in the listed order.
    ''' </summary>
    Public Shared Sub UpdateTo201302(ByVal tr As SqlTransaction)

        ' Reached by every case from 200502 through 201211. The nine calls run on tr in the listed
        ' order: seven with ItemReport_ keys, then two with ItemSetUp_ keys. None of these keys
        ' has a date or version prefix, so they can be found in the resources only by name.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemReport_AddIsPrint"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemReport_AddPageSum"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemReport_AddPageBeginID"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemReport_AddParAdd"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemReport_AddTempDataFile"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemReport_AddexportFilename"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemReport_AddParAdd"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemSetUp_AddisShowAllReport"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("ItemSetUp_AddCounts"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201007, taken also by databases stored at 201005 and 201006 once
    ''' UpdateTo201007 has run.
    ''' </summary>
    Public Shared Sub UpdateTo201211(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 201007. PriceManualComputeParLoad runs first,
        ' followed by six keys with the 20121119_ prefix. Two of those end in
        ' PR_ProjRationDetail_SelectPriceDetail and PR_ProjSemiRationDetail_SelectPriceFee.
        ' UpdateTo201306 has keys with the same endings, and it runs later in every chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("PriceManualComputeParLoad"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20121119_PR_ProjRationDetail_SelectPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20121119_PR_ProjRationDetail_SelectPriceDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20121119_PR_ProjRationDetail_SelectRationFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20121119_PR_ProjRationDetail_SelectRationDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20121119_PR_ProjSemiRationDetail_SelectPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20121119_PR_ProjSemiRationDetail_SelectFee"))
    End Sub
    ''' <summary>
    ''' Step taken by databases stored at 201005 or 201006, and after UpdateTo201005 in the
    ''' longer chains.
    ''' </summary>
    Public Shared Sub UpdateTo201007(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 201006. The step is named 201007, but all five
        ' keys carry the 201008_Item_ prefix. In the 47-step chain from 200502 it is step 39,
        ' right after UpdateTo201005 and before UpdateTo201211.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201008_Item_PR_SemiRationDetail_SelectPriceDetailAndFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201008_Item_PR_ProjSemiRationDetail_GetPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201008_Item_PR_ProjSemiRationDetail_SelectRationFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201008_Item_PR_ProjProjRationDetail_SelectPriceDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201008_Item_PR_ProjRationDetail_SelectPriceDetailAndFee"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201004; runs a single procedure script.
    ''' </summary>
    Public Shared Sub UpdateTo201005(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 201004. Its only key carries the 201007_Item_
        ' prefix. A similarly named key, 201008_Item_PR_ProjRationDetail_SelectPriceDetailAndFee,
        ' runs in UpdateTo201007 immediately afterwards in every chain, so the 201008_ one is the
        ' later of the two.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_Item_PR_ProjRationDetail_SelectPriceDetailAndFee"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo201001. Only the table creation is guarded by an existence check; the
    ''' other scripts run each time the step runs.
    ''' </summary>
    Public Shared Sub UpdateTo201004(ByVal tr As SqlTransaction)
        Dim obj As Object
        ' Reached by every case from 200502 through 201001. The two 201004_Item_Alter_ItemSetup
        ' keys run first, then the guarded 201003_ create. After that come eight more calls, seven
        ' of them with the 201007_ prefix.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201004_Item_Alter_ItemSetup"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201004_Item_Alter_ItemSetup_update"))
        ' ExecuteScalar gives Nothing when the check query returns no row and DBNull when it
        ' returns NULL. Either result runs the create script; any other value skips it. This
        ' part of the step therefore tolerates a database that already has the object, while
        ' the unguarded scripts around it run every time.
        obj = SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("201003_ISExistItemIDUsed"))
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201003_CreateItemIDUsed"))
        End If
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201003_Ration2002Manual"))
        ' These seven 201007_ keys belong to the 201004 step, not to UpdateTo201007, which runs
        ' 201008_ keys. A search for the 201007_ prefix in the resources therefore finds scripts
        ' run by two steps: this one and UpdateTo201005.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_Item_Alter_ItemSetup"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_AlterSetup_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_AlterSetup_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_PR_ProjRationDetail_SelectPriceDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_PR_ProjSemiRationDetail_SelectPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_PR_ProjSemiRationDetail_GetPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_PR_ProjSemiRationDetail_SelectRationFee"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200822; runs a single setup script.
    ''' </summary>
    Public Shared Sub UpdateTo201001(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200822. For a database stored at 200822 it is
        ' the first of 12 steps. The key carries the 20100107_ prefix, and an exception from it
        ' stops the chain before UpdateTo201004's guarded create is ever checked.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20100107_AlterItemSetup"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200821; its five scripts run in the listed order.
    ''' </summary>
    Public Shared Sub UpdateTo200822(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200821. For a database stored at 200821 it is
        ' the first of 13 steps. All five keys share the 20091017_ prefix and run on tr in the
        ' listed order.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20091017_AlterItemSetup"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20091017_AlterItemSetup_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20091017_AlterTable_Update_Name500"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20091017_AlterTable_Insert_Name500"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20091017_AlterTable_Name500"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200820; the setup column change precedes the procedures that use it.
    ''' </summary>
    Public Shared Sub UpdateTo200821(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200820. All four keys have the 20090804_
        ' prefix. The last one, 20090804_Alter_PR_ProjRationDetail_SelectPriceDetail, shares its
        ' name ending with keys in several later steps, and those run after it in every chain.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20090804_AlterSetup"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20090804_AlterSetup_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20090804_AlterSetup_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20090804_Alter_PR_ProjRationDetail_SelectPriceDetail"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200819; runs one report procedure script.
    ''' </summary>
    Public Shared Sub UpdateTo200820(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200819. Keys ending in Report_ProjPrice also
        ' appear as 200504_Report_ProjPrice, as 200508_Report_ProjPrice and as the 20161116_ key
        ' that ends UpdateTo201606. In the full chain from 200502 this one runs third of the four.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081127_Alter_PR_Report_ProjPrice"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200818; the update and insert scripts run before the final table
    ''' alteration, in that order.
    ''' </summary>
    Public Shared Sub UpdateTo200819(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200818. For a database stored at 200818 it is
        ' the first of 16 steps. The three keys share the 20081121_ prefix. An exception from the
        ' first stops the step before the other two, and UpdateVerInfo then rolls the whole chain
        ' back.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081121_Alter_TABLE_UPDATE_2_8_Amount4"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081121_Alter_TABLE_INSERT_2_8_Amount4"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20081121_Alter_TABLE_Amount"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200817; two function scripts, then a table creation.
    ''' </summary>
    Public Shared Sub UpdateTo200818(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200817. The two 20080813_ function keys come
        ' before 20080814_CREATE_TABLE_ASSORTCHANGE. On the foundation side,
        ' F20080814_CREATE_TABLE_ASSORT is run by UpdateFTo200807 under a different transaction.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080813_AlterFunction_UnitBase"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080813_AlterFunction_UnitPer"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080814_CREATE_TABLE_ASSORTCHANGE"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200816; three report procedure scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200817(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200816. UpdateTo200504 has keys with the same
        ' three name endings under the 200504_ prefix. In chains starting from 200502 those
        ' earlier keys run first and these 20080725_ keys run later.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080725_PR_Report_PriceMachineDetail_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080725_PR_Report_PriceMachineSelectDistinctDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080725_PR_Report_PriceMachineDetail_SelectAllSumManualMaterial"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200815; three report procedure scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200816(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200815. These three keys and the two in
        ' UpdateTo200815 share the 20080721_ prefix but belong to different steps. A database
        ' stored at 200815 runs these three and not the two in UpdateTo200815.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080721_PR_Report_SumProjPriceOnePrice_RATION_ROAD"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080721_PR_Report_SumProjPriceOnePrice_ROAD"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080721_ALTER_PR_Report_SumGlj"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200814; two procedure scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200815(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200814. For a database stored at 200814 it is
        ' the first of 20 steps. Both keys carry the 20080721_ prefix, the same as those in
        ' UpdateTo200816, which comes one step later.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080721_PR_ProjPrice_ComputeAllPrice_ROAD"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080721_Report_SumGlj_Road"))
    End Sub
    ''' <summary>
    ''' Defined before UpdateTo200814, and every chain also calls it first: UpdateTo200813, then
    ''' UpdateTo200814.
    ''' </summary>
    Public Shared Sub UpdateTo200813(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200812. For a database stored at 200812 it is
        ' the first of 22 steps. Its single 20080717_ key runs before the other 20080717_ key,
        ' which is in UpdateTo200814.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080717_Create_SemiPriceFee_SSL"))
    End Sub
    ''' <summary>
    ''' Runs right after UpdateTo200813 in every chain that reaches it.
    ''' </summary>
    Public Shared Sub UpdateTo200814(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200813. A database stored at 200813 starts
        ' here and skips UpdateTo200813, so 20080717_Create_SemiPriceFee_SSL does not run for it
        ' during this call.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080717_Create_PR_ProjRationDetail_SelectRationDetail_ROAD"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200811. The four trigger scripts come first, then procedure changes.
    ''' </summary>
    Public Shared Sub UpdateTo200812(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200811, with eight calls in all. After the
        ' four trigger keys comes one more 20080701_ key, then three 20080704_ keys. The trigger
        ' keys are spelled Trriger and must be looked up exactly that way.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Create_Trriger_Update_Append"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Create_Trriger_Delete_AppendD"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Create_Trriger_Update_AppendD"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Create_Trriger_Insert_AppendD"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080701_Alter_SumGlj"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080704_Alter_Import_Ration"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080704_MatchFetchFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080704_MatchFetchFee_Show"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200810; the machine table change precedes the procedures that use it.
    ''' </summary>
    Public Shared Sub UpdateTo200811(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200810. The seven 20080624_ keys run on tr in
        ' the listed order. The foundation step UpdateFTo200805 runs F_20080624_ keys under its
        ' own transaction, so the project change and the foundation change can end differently.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080624_AlterMachine"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080624_AlterMachine_SelectUsed"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080624_AlterMachine_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080624_AlterMachine_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080624_AlterMachine_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080624_PR_PriceTime_SelectGlj"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080624_PR_PriceTime_SelectUsedGlj"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200809; three procedure creations.
    ''' </summary>
    Public Shared Sub UpdateTo200810(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200809. The three 20080510_ creations are
        ' separate calls with no existence check. A database stored at 200809 begins its 25-step
        ' chain here.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080510_Create_Proj_Get_GsFeeWrong_Fetchfee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080510_Create_Proj_ProjPrice_computeFault"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080510_Create_Proj_ProjSemiPrice_computeFault"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200808. The three table changes precede the procedure scripts that
    ''' follow them.
    ''' </summary>
    Public Shared Sub UpdateTo200809(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200808. Its sixteen keys share the 20080503_
        ' prefix, which makes it the largest step after UpdateTo200801. The three Alter keys for
        ' Pricessort, Time and ProjTableSort run before the thirteen procedure keys.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_Pricessort"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_Time"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_ProjTableSort"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_PR_PriceAssort_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_PR_PriceAssort_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_PR_PriceAssort_Select_Used"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_PR_PriceAssort_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_PR_PriceAssort_ImportsRation"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_PR_PriceTime_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_PR_PriceTime_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_PR_PriceTime_SelectUsedGlj"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_PR_PriceTime_SelectGlj"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_PR_PriceTime_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_PR_ProjTableSort_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_PR_ProjTableSort_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080503_Alter_PR_ProjTableSort_INsert"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200807. Table changes come first, then the procedures for those
    ''' tables.
    ''' </summary>
    Public Shared Sub UpdateTo200808(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200807, with thirteen 20080420_ keys. Four
        ' Alter keys come first, then three ItemFetchFeeSort keys, two ItemSetup keys and four
        ' PriceMachine procedure keys. The foundation step UpdateFTo200804 runs F20080420_ keys of
        ' its own in a separate transaction.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_Alter_FetchFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_Alter_ItemSetup"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_Alter_ItemMachine"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_Alter_ItemMaterial"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_ItemFetchFeeSort_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_ItemFetchFeeSort_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_ItemFetchFeeSort_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_ItemSetup_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_ItemSetup_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_PriceMachine_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_PriceMachine_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_PriceMachine_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080420_PR_PriceMachine_SelectUsed"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200806; runs a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200807(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200806. For a database stored at 200806 it is
        ' the first of 28 steps. Its single key carries the 20080408_ prefix.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080408_ComputePriceMachine1to3"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200805; runs a single report script.
    ''' </summary>
    Public Shared Sub UpdateTo200806(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200805, and the first of 29 steps for a
        ' database stored at 200805. Its key carries the 20080403_ prefix.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080403_PR_Report_SelGLj"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200804; the PriceManual change precedes its procedures and trigger.
    ''' </summary>
    Public Shared Sub UpdateTo200805(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200804, with eight 20080330_ keys.
        ' 20080330_Tr_updatePrice is the sixth call: it comes after
        ' 20080330_PR_PriceMachine_ComputeAllPrice and the three PR_PriceManual keys, and before
        ' the two PR_Proj keys.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080330_PriceManual_addLimitPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080330_PR_PriceMachine_ComputeAllPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080330_PR_PriceManual_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080330_PR_PriceManual_select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080330_PR_PriceManual_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080330_Tr_updatePrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080330_PR_ProjRationDetail_UpdatePrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20080330_PR_ProjSemiPrice_ComputeAllPrice"))
    End Sub

    ''' <summary>
    ''' Step after UpdateTo200803; the table change precedes its update and select scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200804(ByVal tr As SqlTransaction)
        '    '考古数据库带来的接口表在dbo中## 需要修改。
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200803_Alter_Table_Itemsetup"))
        ' Reached by every case from 200502 through 200803. The step is named 200804, yet all
        ' three keys carry the 200803_ prefix, while UpdateTo200803 runs 200801_ keys.
        ' 200803_Alter_Table_Itemsetup runs just before this update key and the select key after
        ' it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200803_ItemsetupUpdate"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200803_ItemsetupSelect"))
    End Sub
    ''' <summary>
    ''' Runs nothing. The chains still call it between UpdateTo200801 and UpdateTo200803, so a
    ''' database stored at 200802 simply continues from UpdateTo200803.
    ''' </summary>
    Public Shared Sub UpdateTo200802(ByVal tr As SqlTransaction)

    End Sub
    ''' <summary>
    ''' Step after the empty UpdateTo200802; setup table change first, then the procedures.
    ''' </summary>
    Public Shared Sub UpdateTo200803(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200802. Its nine keys carry the 200801_
        ' prefix, as do the keys of UpdateTo200801, which runs two steps earlier in longer chains.
        ' The Itemsetup alter, update and select keys come first, then six procedure alters.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_Table_Itemsetup"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_ItemsetupUpdate"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_ItemsetupSelect"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjRationDetail_SelectPriceDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjRationDetail_SelectPriceDetailAndFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjSemiRationDetail_GetPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjSemiRationDetail_SelectPriceFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjSemiRationDetail_SelectRationFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjRationDetail_SelectRationDetail"))
    End Sub

    ''' <summary>
    ''' Step after UpdateTo200710, and the largest step of the chain. Tables are created before
    ''' the data preparation, the trigger and the procedures that use them, and PriceManualCal
    ''' is altered before its data insert.
    ''' </summary>
    Public Shared Sub UpdateTo200801(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200710; it is step 14 of the 47-step chain
        ' from 200502. It issues 42 commands on tr. Because they share one transaction with the
        ' rest of the chain, a failure in the last of them still discards the 41 before it and
        ' every earlier step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_table_PriceManual"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_table_PriceManualAppend"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_table_PriceManualArea"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_table_PriceManualAuxi"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_table_PriceManualBase"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_table_PriceManualOther"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_table_PriceManualCal"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_table_PriceManualFoundation"))
        ' 200801_parpare_data_for_item runs after all seven table scripts above, and
        ' 200801_Create_Trigger_InsertManual runs right after it. So the data preparation runs
        ' before that trigger is created in this transaction. The key is spelled parpare and must
        ' be looked up that way.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_parpare_data_for_item"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_Trigger_InsertManual"))

        ' Six procedure keys follow: four GS_ManualCal keys for update, select, insert and delete,
        ' then PR_ManualCal_GetMaxLevel and PR_MANUAL_CONST_Get. All six come after
        ' 200801_Create_table_PriceManualCal, which is the seventh call of this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_ManualCal_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_ManualCal_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_ManualCal_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_ManualCal_Delete"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_PR_ManualCal_GetMaxLevel"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_PR_MANUAL_CONST_Get"))

        ' The three PR_PriceManual alters run after 200801_Alter_table_PriceManual, which is the
        ' first call of this step, so they see that change within the same transaction.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_PriceManual_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_PriceManual_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_PriceManual_Update"))

        ' Ten GS_Manual_ keys follow in two groups: Base and Other here, then Area, Append and
        ' Auxi. Each has a select key and an update key, and all of them come after the matching
        ' PriceManual tables are created at the top of the step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Base_select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Other_select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Other_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Base_Update"))

        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Area_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Area_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Append_select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Append_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Auxi_select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Auxi_Update"))

        ' Counting from the top, 200801_Alter_table_PriceManualCal below is call 31 of 42, while
        ' the creation of PriceManualCal was call 7. GS_Manual_Default_Load, call 30, therefore
        ' runs before that second change to the table.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_GS_Manual_Default_Load"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_table_PriceManualCal"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Insert_PriceManualCalData"))

        'PR_ProjRations 
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_priceTable_AddItemcode_TechCode"))

        ' The three PR_ProjTable keys follow the price table alter just above. Keys with the
        ' endings ProjTable_SelectAllWSortIDLogic and ProjTable_Insert also run under the 200510_
        ' prefix in UpdateTo200510, earlier in the chains that include it.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjTable_SelectAllWSortIDLogic"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjTable_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjTable_Insert"))

        ' These are the last six calls: a ProjRation alter, the ComputeAllPrice alter, the
        ' PriceType table creation, then three PR_ProjRation alters. In the longest chains,
        ' 200801_Alter_PR_ProjPrice_ComputeAllPrice runs after 200510_ProjPrice_ComputeAllPrice
        ' from UpdateTo200510.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_ProjRation_AddRationSumFee_Sort"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjPrice_ComputeAllPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Create_Table_PriceType"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjRation_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjRation_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200801_Alter_PR_ProjRation_Insert"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200701; two scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200710(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200701. The two 200710_ keys run in numeric
        ' order. A database stored at 200701 starts its 35-step chain here.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200710_Update01"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200710_Update02"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200611; thirteen numbered scripts, run in numeric order.
    ''' </summary>
    Public Shared Sub UpdateTo200701(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200611. The thirteen keys, 200701_Update01 to
        ' 200701_Update13, are looked up by exact name. A further script needs both a new resource
        ' entry and a new call here.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update01"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update02"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update03"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update04"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update05"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update06"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update07"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update08"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update09"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update10"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update11"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update12"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200701_Update13"))
    End Sub
    ''' <summary>
    ''' Runs the 200608_ scripts. It is the step taken by databases stored at 200606 or 200608,
    ''' and the one after UpdateTo200606 in longer chains.
    ''' </summary>
    Public Shared Sub UpdateTo200609(ByVal tr As SqlTransaction)
        ' For a database stored at 200606 or 200608 this is the first of 38 steps, while a
        ' database stored at 200502 reaches it as step 10. Its six keys are 200608_Update01 to
        ' 200608_Update06, run on tr in numeric order.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200608_Update01"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200608_Update02"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200608_Update03"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200608_Update04"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200608_Update05"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200608_Update06"))
    End Sub
    ''' <summary>
    ''' First step of the chain for databases stored at 200502.
    ''' </summary>
    Public Shared Sub UpdateTo200504(ByVal tr As SqlTransaction)
        ' Only the 200502 case calls this method. It has fourteen 200504_ keys: two ItemSetup
        ' keys, five keys with InsertRationDetail in their names, then seven PriceMachine and
        ' Report keys.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_ItemSetup_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_ItemSetup_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_InsertRationDetail_Append"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_InsertRationDetail_Replaced"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_InsertRationDetail_SubPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_SemiInsertRationDetail_Append"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_SemiInsertRationDetail_Replaced"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_PriceMachine_SelectUsed"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_Report_PriceMachineDetail_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_Report_PriceMachineDetail_SelectAllSumManualMaterial"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_Report_PriceMachineSelectAllMachineUsed"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_Report_PriceMachineSelectDistinctDetail"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_Report_ProjPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200504_Report_SumProjPriceOnePrice"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200504; two scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200506(ByVal tr As SqlTransaction)
        '200506
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200506_Report_SumGlj"))
        ' Reached by the 200502 and 200504 cases only. 200506_InsertCalItem runs after
        ' 200506_Report_SumGlj. Keys ending in SumGlj recur later, for example
        ' 20080721_ALTER_PR_Report_SumGlj in UpdateTo200816, which runs after this in the same
        ' chains.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200506_InsertCalItem"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200506; two scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200508(ByVal tr As SqlTransaction)
        ' Reached by the 200502, 200504 and 200506 cases. In the chains from 200502 and 200504,
        ' 200508_Report_ProjPrice runs after 200504_Report_ProjPrice from UpdateTo200504.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200508_PriceMachine_ComputeAllPrice"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200508_Report_ProjPrice"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200508; runs a single script.
    ''' </summary>
    Public Shared Sub UpdateTo200509(ByVal tr As SqlTransaction)
        ' Reached by the four cases 200502 through 200508. Its single key is 200509_PriceMachine,
        ' and an exception from it ends the chain before UpdateTo200510.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200509_PriceMachine"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200509. The table changes precede the procedures and functions built
    ''' on them, and the price computation script runs last.
    ''' </summary>
    Public Shared Sub UpdateTo200510(ByVal tr As SqlTransaction)
        ' Reached by the five cases 200502 through 200509, with twelve 200510_ keys. The
        ' ProjTableSort and ProjTable scripts come first, then three FUN_ keys, and
        ' 200510_ProjPrice_ComputeAllPrice runs last.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjTableSort"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjTable"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjTableSort_SelectAll"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjTableSort_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjTableSort_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjTable_SelectAllWSortIDLogic"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjTable_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjTalbe_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_FUN_GetRowFixtureSum"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_FUN_PriceIsPercent"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_FUN_GetNodeFixtureSum"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200510_ProjPrice_ComputeAllPrice"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200510: forty numbered scripts in numeric order, with two tolerated
    ''' procedure drops between them.
    ''' </summary>
    Public Shared Sub UpdateTo200512(ByVal tr As SqlTransaction)
        ' Reached by the six cases 200502 through 200510. The forty keys 200512_Update01 to
        ' 200512_Update40 plus the two inline drop commands make 42 commands, all on tr. The drops
        ' are the only inline command texts among the UpdateTo steps.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update01"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update02"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update03"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update04"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update05"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update06"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update07"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update08"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update09"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update10"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update11"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update12"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update13"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update14"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update15"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update16"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update17"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update18"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update19"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update20"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update21"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update22"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update23"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update24"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update25"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update26"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update27"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update28"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update29"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update30"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update31"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update32"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update33"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update34"))

        Try
            ' Dropping a procedure that does not exist raises an error. The error is caught
            ' and ignored here so the remaining scripts of this step still run on the same
            ' transaction. The first drop sits between Update34 and Update35 and the second
            ' between Update36 and Update37. Moving either one changes which objects exist
            ' when the following scripts run.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, "drop procedure [PR_Report_SumGljGroup ]")
        Catch ex As Exception

        End Try
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update35"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update36"))
        Try
            ' Same pattern as the drop above; a missing PR_Report_TableSumGLj is ignored and
            ' the step goes on with Update37.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, "drop procedure [PR_Report_TableSumGLj]")
        Catch ex As Exception

        End Try

        ' The last four keys, Update37 to Update40, follow the second drop. A database stored at
        ' 200510 runs this whole step first and then 41 more steps.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update37"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update38"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update39"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200512_Update40"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200512; eight numbered scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200601(ByVal tr As SqlTransaction)
        ' Reached by the seven cases 200502 through 200512. For a database stored at 200512 it is
        ' the first of 41 steps. Its eight keys are 200601_Update01 to 200601_Update08.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200601_Update01"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200601_Update02"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200601_Update03"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200601_Update04"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200601_Update05"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200601_Update06"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200601_Update07"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200601_Update08"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200601. Its Update04 script is the one run again for databases stored
    ''' at 200604 that lack PR_Report_SumProjPriceOnePrice.
    ''' </summary>
    Public Shared Sub UpdateTo200604(ByVal tr As SqlTransaction)
        ' Reached by the eight cases 200502 through 200601. The 200604 case does not call this
        ' method: it runs only 200604_Update04, and only when its sysobjects lookup finds nothing.
        ' Update01 to Update03 are therefore not applied to a database stored at 200604.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200604_Update01"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200604_Update02"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200604_Update03"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200604_Update04"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200604; six numbered scripts.
    ''' </summary>
    Public Shared Sub UpdateTo200606(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200604. The 200604 case calls it directly
        ' after its optional Update04 script. Its six keys are 200606_Update01 to 200606_Update06.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200606_Update01"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200606_Update02"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200606_Update03"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200606_Update04"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200606_Update05"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200606_Update06"))
    End Sub
    ''' <summary>
    ''' Step after UpdateTo200609; eighteen numbered scripts, run in numeric order.
    ''' </summary>
    Public Shared Sub UpdateTo200611(ByVal tr As SqlTransaction)
        ' Reached by every case from 200502 through 200609, which is twelve stored values when
        ' 200606 and 200608 are counted separately. For a database stored at 200609 it is the
        ' first of 37 steps.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update01"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update02"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update03"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update04"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update05"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update06"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update07"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update08"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update09"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update10"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update11"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update12"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update13"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update14"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update15"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update16"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update17"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200611_Update18"))
    End Sub
#End Region
#Region "基础数据库"
    '方案数据库版本升至201603  基础数据库升至  dbo.MatchColWith 创建表
    Public Shared Sub UpdateFTo201603(ByVal tr As SqlTransaction)
        ' Last foundation step; every foundation case ends with it, and it runs again for
        ' databases already at 201603.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_201603_Alter_dt_getobjwith_u"))

        ' 数据库层面增加数据
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("FCreateTable_MatchColWith"))
        ' MatchColWith is created first because this count query would fail against a missing
        ' table. Every row is fetched only to be counted. The four seed scripts run only when
        ' the table is empty, so running this method again adds no duplicate rows.
        Dim intCount As Integer = SqlHelp.ExecuteDataset(tr, CommandType.Text, "select * from MatchColWith").Tables(0).Rows.Count
        ' intCount is the number of rows returned. One or more rows skips the whole seed block, so
        ' a table that already holds a single row gets none of the four seed scripts.
        If intCount <= 0 Then
            ' The four seed keys run in numbered order on tr2. A failure in any of them makes
            ' UpdateFoundation roll back tr2, which also undoes the MatchColWith creation above
            ' and every earlier foundation step. The next call then sees the database as it was
            ' before this call.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("FINsertData_MatchColWith01"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("FINsertData_MatchColWith02"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("FINsertData_MatchColWith03"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("FINsertData_MatchColWith04"))
        End If
    End Sub
    '方案数据库版本升至201503_01
    Public Shared Sub UpdateFTo201503_01(ByVal tr As SqlTransaction) '解决无法创建
        ' Runs only F_201503_Alter_dt_getobjwith_u, a key from the same _Alter_dt_getobjwith_u
        ' family as the keys in UpdateFTo201303, UpdateFTo201306 and UpdateFTo201603. It executes
        ' on whatever transaction it is given.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_201503_Alter_dt_getobjwith_u"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo201306; the column change precedes the dictionary table
    ''' creation.
    ''' </summary>
    Public Shared Sub UpdateFTo201503(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "201306"; for a stored "201306" it is
        ' the first of two steps. The project step UpdateTo201503 runs
        ' 201503_CreatTable_FetchFeeEgTypeDic, a key with the same ending, under its own
        ' transaction.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_201503_Alter_tableFetchFeeSort_ADD_EgType"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_201503_CreatTable_FetchFeeEgTypeDic"))
    End Sub
    Public Shared Sub UpdateFTo201306(ByVal tr As SqlTransaction) '藏区删除数据库对象OBjectWiths表时异常 修改相关过程
        ' UpdateFTo201303, UpdateFTo201306 and UpdateFTo201603 each run one key ending in
        ' _Alter_dt_getobjwith_u. In every chain that includes them they run in that order, so
        ' F_201603_Alter_dt_getobjwith_u is the last of them applied.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20130306_Alter_dt_getobjwith_u"))
    End Sub
    Public Shared Sub UpdateFTo201303(ByVal tr As SqlTransaction) '藏区删除数据库对象OBjectWiths表时异常 修改相关过程
        ' Reached by every foundation case from "" through "201211". For a stored "201211" it is
        ' the first of four steps, followed by UpdateFTo201306, UpdateFTo201503 and
        ' UpdateFTo201603.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20130303_Alter_dt_getobjwith_u"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo201209. The tables are created before F_PrepareData, and
    ''' the guarded procedure creation sits between that and F_CellParDataPrepare.
    ''' </summary>
    Public Shared Sub UpdateFTo201211(ByVal tr As SqlTransaction)
        '20120918 添加数据库内容
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_PriceManualAppend2012"))
        ' Reached by every foundation case from "" through "201209". The six F_CREATE_ keys with
        ' the 2012 suffix run before F_PrepareData. None of them is guarded, so each runs whenever
        ' a chain passes this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_PriceManualArea2012"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_PriceManualAuxiliary2012"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_PriceManualBase2012"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_PriceManualOther2012"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_PriceManulCalFoundation2012"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_PrepareData"))
        '增加表PRFoundationRation 2010.11.16
        Dim dsExist As DataSet = SqlHelp.ExecuteDataset(tr, CommandType.Text, Resource.Items("F_Exist_PRFoundationRationSelect"))
        ' Unlike the ExecuteScalar guards elsewhere in this class, this guard counts rows. Any
        ' returned row, even one holding only NULL, counts as existing and skips the create; an
        ' empty result creates it.
        If dsExist.Tables(0).Rows.Count <= 0 Then
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_Create_PRFoundationRationSelect"))
        End If

        '粘贴内容增加的存储过程 SelectPriceDetail
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CellParDataPrepare"))
    End Sub

    ''' <summary>
    ''' Foundation step after UpdateFTo201205; runs a single script.
    ''' </summary>
    Public Shared Sub UpdateFTo201209(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "201205". For a stored "201205" it is
        ' the first of six steps. Its single key has no guard.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_CELLPAR"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo201009.
    ''' </summary>
    Public Shared Sub UpdateFTo201205(ByVal tr As SqlTransaction)
        '20120502/03 打印工程方案模版
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_PROJTABLE"))
        ' F_CREATE_PROJTABLESORT follows F_CREATE_PROJTABLE, and F_Alter_Gljmanual runs last. None
        ' of the three is guarded. The step is reached by every foundation case from "" through
        ' "201009".
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_CREATE_PROJTABLESORT"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_Alter_Gljmanual"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo201008; only a guarded creation.
    ''' </summary>
    Public Shared Sub UpdateFTo201009(ByVal tr As SqlTransaction)
        Dim obj As Object
        obj = SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("F_Exists_FoundationRationBoundery"))
        ' Create only when the existence query yields Nothing or DBNull. A second run of this
        ' method leaves the database unchanged.
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_Create_FoundationRationBoundery"))
        End If
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo201007.
    ''' </summary>
    Public Shared Sub UpdateFTo201008(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "201007". For a stored "201007" it is
        ' the first of nine steps.
        Dim obj As Object

        ' This alter script runs unconditionally; only the trigger creation below is guarded.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_FAlterTableFoundationSort"))
        'Assort
        obj = SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("201007_ISExistinsretSort"))
        ' The trigger is created only when 201007_ISExistinsretSort yields Nothing or DBNull.
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_FCreateTableTriggerFoundationSortInsert"))
        End If
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo201006; everything in it is behind one guard.
    ''' </summary>
    Public Shared Sub UpdateFTo201007(ByVal tr As SqlTransaction)
        Dim obj As Object

        ' Reached by every foundation case from "" through "201006". Keys with the 201007_ prefix
        ' are split between this method and UpdateFTo201008, so a search for that prefix in the
        ' resources finds scripts from both steps.
        obj = SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("201007_ISExistFeeSort"))
        ' The foreign key change and the FeeSort seed data run only together with creating the
        ' table. A database that already passes the check gets none of the three scripts.
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            ' The three calls share the single guard result read above. If the create succeeds but
            ' the foreign-key script fails, the exception rolls back tr2 and the new table with
            ' it.
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_CreatetblFeeSort"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_Alter_FetchFeeSort_foreignKey"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201007_Prepare_FeeSortData"))
        End If


    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo201005; three unguarded scripts.
    ''' </summary>
    Public Shared Sub UpdateFTo201006(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "201005". For a stored "201005" it is
        ' the first of eleven steps. The third call uses a 201005_ key even though it sits in the
        ' 201006 step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201006_F_Ration_AddCol"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201006_F_Ration_SELECTALL"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_GljMachinePriceAddColumn"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200808; guarded creations are mixed with scripts that run
    ''' every time.
    ''' </summary>
    Public Shared Sub UpdateFTo201005(ByVal tr As SqlTransaction)
        ' Reached by the ten foundation cases from "" through "200808". It is step 10 of the
        ' 21-step chain for an empty stored version and the first step for a stored "200808".
        Dim obj As Object
        ' The three create scripts run together and only when 201003_F_ISExistGljMachinePrice
        ' yields Nothing or DBNull. If that check finds the object, the other two creates are
        ' skipped as well.
        obj = SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("201003_F_ISExistGljMachinePrice"))
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201003_F_CreateGljMachinePrice"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201003_F_CreateFundationAssortChangeMaterialRatio"))
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201003_F_CreateFundationAssortRationChange"))
        End If
        ' A separate guard, so GljTranslation is created independently of the check above.
        obj = SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("201005_F_IS_GljTranslation_Exist"))
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_CREATE_GljTranslation"))
        End If
        ' 添加FoundationRation_BasePrice
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_Add_FoundationRation_BasePrice"))

        ' The BasePrice script above and the scripts from here through the MachinePrice insert
        ' have no existence check; they run on every pass through this step.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_PR_GljMaterialCalTemplet_SelectAllWCalSortIDLogic"))

        ' 201005_F_MachinePrice_ADDColumn runs before the Select, Update and Insert keys for
        ' MachinePrice, so those three see the added column within tr2.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_MachinePrice_ADDColumn"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_MachinePrice_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_MachinePrice_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_MachinePrice_Insert"))

        ' MaterialPriceType and its detail table each have their own guard, so either one can
        ' be created without the other.
        obj = SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("201005_F_IsExistMaterialPriceType"))
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_CrrateMaterialPriceType"))
        End If
        obj = SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("201005_F_IsExistMaterialPriceTypeDetail"))
        If obj Is Nothing OrElse obj Is DBNull.Value Then
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("201005_F_CrrateMaterialPriceTypeDetail"))
        End If

    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200807, and the last one before the 201005 step.
    ''' </summary>
    Public Shared Sub UpdateFTo200808(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "200807". It is defined before
        ' UpdateFTo200806 and UpdateFTo200807 but always called after them, because only the order
        ' of the calls inside each case decides the sequence.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_ALTER_FOUNDATIONSELECTALL"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200805; the assort change precedes its update and insert
    ''' scripts.
    ''' </summary>
    Public Shared Sub UpdateFTo200806(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "200805". For a stored "200805" it is
        ' the first of fifteen steps.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20080704_AlterGljAssort"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20080704_AlterGljAssort_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20080704_AlterGljAssort_Insert"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200806; runs a single table creation.
    ''' </summary>
    Public Shared Sub UpdateFTo200807(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "200806". For a stored "200806" it is
        ' the first of fourteen steps.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080814_CREATE_TABLE_ASSORT"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200804; the machine change precedes its procedures.
    ''' </summary>
    Public Shared Sub UpdateFTo200805(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "200804". For a stored "200804" it is
        ' the first of sixteen steps.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20080624_AlterMachine"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20080624_AlterMachine_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20080624_AlterMachine_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F_20080624_AlterMachine_Select"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200803; the three table changes precede their procedures.
    ''' </summary>
    Public Shared Sub UpdateFTo200804(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "200803"; for a stored "200803" it is
        ' the first of seventeen steps. It has twelve F20080420_ keys: three Alter keys, then
        ' three procedure keys each for FetchFeeSort, Machine and Material.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_Alter_FetchFee"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_Alter_Machine"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_Alter_Material"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_FetchFeeSort_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_FetchFeeSort_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_FetchFeeSort_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_Machine_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_Machine_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_Machine_Select"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_Material_Update"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_Material_Insert"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F20080420_PR_Material_Select"))
    End Sub
    ''' <summary>
    ''' First foundation step, taken when no foundation version is recorded.
    ''' </summary>
    Public Shared Sub UpdateFTo200701(ByVal tr As SqlTransaction)
        ' Called only from the case for an empty stored version, where it is the first of 21
        ' steps. Its one key is F200701_Update01.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200701_Update01"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200701; the tables are created before the foundation data
    ''' preparation.
    ''' </summary>
    Public Shared Sub UpdateFTo200801(ByVal tr As SqlTransaction)
        ' Reached by the foundation cases "" and "200701"; for a stored "200701" it is the first
        ' of twenty steps. The six F200801_Create_table_ keys run before
        ' F200801_Prepare_Foundation_data.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200801_Create_table_PriceManualAppend"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200801_Create_table_PriceManualArea"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200801_Create_table_PriceManualAuxiliary"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200801_Create_table_PriceManualOther"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200801_Create_table_PriceManulCalFoundation"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200801_Create_table_PriceManualBase"))
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200801_Prepare_Foundation_data"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200801; runs a single data script.
    ''' </summary>
    Public Shared Sub UpdateFTo200802(ByVal tr As SqlTransaction)
        ' Reached by the foundation cases "", "200701" and "200801". Its key carries the F200801_
        ' prefix even though the step is named 200802.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200801_InsertSemiConstant"))
    End Sub
    ''' <summary>
    ''' Foundation step after UpdateFTo200802; runs a single script.
    ''' </summary>
    Public Shared Sub UpdateFTo200803(ByVal tr As SqlTransaction)
        ' Reached by every foundation case from "" through "200802". For a stored "200802" it is
        ' the first of eighteen steps.
        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("F200803_Manual_NoSelect"))
    End Sub
#End Region

#Region "更新版本信息"
    ''' <summary>
    ''' 更新数据库版本信息
    ''' </summary>
    ''' <returns>返回维护程序对应的版本号，主要用于更新时的判断。</returns>
    Public Shared Function UpdateVerInfo(ByVal conn As SqlConnection) As Int32
        ' The connection stays owned by the caller; this method neither opens nor closes it.
        Dim tr As SqlTransaction
        ' Stays 0 unless a case finishes or the Catch runs.
        Dim verIng As Int32 = 0
        ' The caller must pass an open connection that has no transaction of its own, since
        ' SqlConnection.BeginTransaction throws on a closed connection and ADO.NET allows only
        ' one transaction per SqlConnection. The version read, every step of the chosen chain
        ' and the version write all run in this single transaction. So the project database
        ' either moves fully to the new version or stays at the old one.
        tr = conn.BeginTransaction
        ' The version is read through tr because, while conn has a pending transaction,
        ' ADO.NET rejects any command on it that is not enlisted in that transaction.
        ' Convert.ToInt32 turns a Nothing result into 0, which matches no case below.
        VersionoldEst = Convert.ToInt32(SqlHelp.ExecuteScalar(tr, CommandType.Text, Resource.Items("GET_VERSION")))
        ' Only the steps are inside this Try. The version read above, and the version write and
        ' Commit below, sit outside it. An exception from any of those leaves the method directly
        ' instead of producing -1.
        Try
            ' Each case runs the steps after the stored version in ascending order and ends
            ' with UpdateTo201606. For example, a database stored at 201302 runs
            ' UpdateTo201303, UpdateTo201306, UpdateTo201311, UpdateTo201503, UpdateTo201511
            ' and UpdateTo201606. Adding a release takes several changes: a new constant, a
            ' new UpdateTo method appended to the end of every case, a new case for the
            ' previous newest version, and updates to both VersionNewEst and the value written
            ' on success.
            Select Case VersionoldEst
                ' 200502 is the oldest accepted version. There is no step method for it, so
                ' the chain starts at UpdateTo200504.
                Case Version200502 '200502
                    ' Step 1 of 47. Each call receives the same tr and returns normally only when
                    ' all of its scripts succeeded. The first exception jumps straight to the
                    ' Catch, so no later call in this case is made.
                    UpdateTo200504(tr)
                    UpdateTo200506(tr)
                    UpdateTo200508(tr)
                    UpdateTo200509(tr)
                    UpdateTo200510(tr)
                    UpdateTo200512(tr)
                    UpdateTo200601(tr)
                    UpdateTo200604(tr)
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    ' UpdateTo200801 is step 14 here. With 42 commands it ties UpdateTo200512 for
                    ' the most commands of any step, and the empty UpdateTo200802 follows it as
                    ' step 15.
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    ' Step 47 of 47. This same call ends every case except the 201606 case and
                    ' Case Else.
                    UpdateTo201606(tr)

                    ' verIng is set only after the last step returns. An exception in any step
                    ' skips this assignment and the Catch sets -1 instead.
                    verIng = Version201606
                ' A database stored at 200504 runs 46 steps, which is the 200502 chain without
                ' UpdateTo200504. Each later case starts at the step after its own version.
                Case Version200504 '200504
                    UpdateTo200506(tr)
                    UpdateTo200508(tr)
                    UpdateTo200509(tr)
                    UpdateTo200510(tr)
                    UpdateTo200512(tr)
                    UpdateTo200601(tr)
                    UpdateTo200604(tr)
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200506 runs 45 steps, starting with UpdateTo200508.
                Case Version200506 '200506
                    UpdateTo200508(tr)
                    UpdateTo200509(tr)
                    UpdateTo200510(tr)
                    UpdateTo200512(tr)
                    UpdateTo200601(tr)
                    UpdateTo200604(tr)
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200508 runs 44 steps, starting with the single-script
                ' UpdateTo200509.
                Case Version200508 '200508
                    UpdateTo200509(tr)
                    UpdateTo200510(tr)
                    UpdateTo200512(tr)
                    UpdateTo200601(tr)
                    UpdateTo200604(tr)
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200509 runs 43 steps, starting with UpdateTo200510's twelve
                ' scripts.
                Case Version200509 '200509
                    UpdateTo200510(tr)
                    UpdateTo200512(tr)
                    UpdateTo200601(tr)
                    UpdateTo200604(tr)
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200510 runs 42 steps. The first is UpdateTo200512, with its
                ' two tolerated drops.
                Case Version200510 '200510
                    UpdateTo200512(tr)
                    UpdateTo200601(tr)
                    UpdateTo200604(tr)
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200512 runs 41 steps, starting with UpdateTo200601.
                Case Version200512 '200512
                    UpdateTo200601(tr)
                    UpdateTo200604(tr)
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200601 runs all four scripts of UpdateTo200604 and 40 steps
                ' in total. A database stored at 200604, in the case below, runs at most one of
                ' those four scripts.
                Case Version200601
                    '20060106
                    UpdateTo200604(tr)
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200604 '200604
                    Dim objProc As Object
                    ' The lookup returns no row when PR_Report_SumProjPriceOnePrice is not in
                    ' sysobjects; ExecuteScalar then gives Nothing, and only in that case is
                    ' 200604_Update04 run again. When the object exists the script is skipped,
                    ' and the chain continues from UpdateTo200606 either way.
                    objProc = SqlHelp.ExecuteScalar(tr, CommandType.Text, "select id from dbo.sysobjects where name='PR_Report_SumProjPriceOnePrice'")
                    If objProc Is Nothing OrElse DBNull.Value Is objProc Then
                        SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("200604_Update04"))
                    End If
                    ' Step 1 of the 39 full steps for a stored 200604. The optional
                    ' 200604_Update04 above adds at most one command before it.
                    UpdateTo200606(tr)
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' There is no UpdateTo200608 step, so databases stored at 200606 and at 200608
                ' both continue with UpdateTo200609.
                Case Version200606, Version200608
                    UpdateTo200609(tr)
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' The 200609 case skips UpdateTo200609 itself, which the 200606/200608 case above
                ' runs as its first step.
                Case Version200609
                    UpdateTo200611(tr)
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200611 runs 36 steps, starting with the thirteen numbered
                ' scripts of UpdateTo200701.
                Case Version200611
                    UpdateTo200701(tr)
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200701
                    UpdateTo200710(tr)
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200710 runs 34 steps, starting with UpdateTo200801's 42
                ' commands.
                Case Version200710
                    UpdateTo200801(tr)
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200801 starts with the empty UpdateTo200802, so it receives
                ' exactly the same scripts as one stored at 200802. Only the step count differs:
                ' 33 here against 32 below.
                Case Version200801
                    UpdateTo200802(tr)
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200802
                    UpdateTo200803(tr)
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200803 runs 31 steps, starting with UpdateTo200804.
                Case Version200803
                    UpdateTo200804(tr)
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200804 runs 30 steps, starting with UpdateTo200805's eight
                ' 20080330_ keys.
                Case Version200804
                    UpdateTo200805(tr)
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200805 runs 29 steps, starting with UpdateTo200806.
                Case Version200805
                    UpdateTo200806(tr)
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200806
                    UpdateTo200807(tr)
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200807 runs 27 steps, starting with UpdateTo200808's
                ' thirteen scripts.
                Case Version200807
                    UpdateTo200808(tr)
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200808 runs 26 steps, starting with the sixteen-script
                ' UpdateTo200809.
                Case Version200808
                    UpdateTo200809(tr)
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200809
                    UpdateTo200810(tr)
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200810 runs 24 steps, starting with UpdateTo200811.
                Case Version200810
                    UpdateTo200811(tr)
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200811 runs 23 steps, starting with UpdateTo200812's
                ' trigger scripts.
                Case Version200811
                    UpdateTo200812(tr)
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200812
                    UpdateTo200813(tr)
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200813
                    UpdateTo200814(tr)
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200814
                    UpdateTo200815(tr)
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200815 runs 19 steps, starting with UpdateTo200816.
                Case Version200815
                    UpdateTo200816(tr)
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200816 runs 18 steps, starting with UpdateTo200817.
                Case Version200816
                    UpdateTo200817(tr)
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200817 runs 17 steps, starting with UpdateTo200818.
                Case Version200817
                    UpdateTo200818(tr)
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200818
                    UpdateTo200819(tr)
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200819 runs 15 steps, starting with UpdateTo200820.
                Case Version200819
                    UpdateTo200820(tr)
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 200820 runs 14 steps, starting with UpdateTo200821.
                Case Version200820
                    UpdateTo200821(tr)
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200821
                    UpdateTo200822(tr)
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version200822
                    UpdateTo201001(tr)
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201001 runs 11 steps, starting with UpdateTo201004 and its
                ' guarded create.
                Case Version201001
                    UpdateTo201004(tr)
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201004 runs 10 steps. As in every longer chain,
                ' UpdateTo201005 runs before UpdateTo201007.
                Case Version201004
                    UpdateTo201005(tr)
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201005 runs 9 steps, the same list as the 201006 case
                ' below.
                Case Version201005
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' As with 201005, a database stored at 201006 goes straight to UpdateTo201007,
                ' because no UpdateTo201006 step exists.
                Case Version201006
                    UpdateTo201007(tr)
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201007 runs 8 steps: the fixed tail from UpdateTo201211 to
                ' UpdateTo201606.
                Case Version201007
                    UpdateTo201211(tr)
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201211 runs 7 steps, starting with UpdateTo201302.
                Case Version201211
                    UpdateTo201302(tr)
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version201302
                    UpdateTo201303(tr)
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201303 runs 5 steps, starting with UpdateTo201306.
                Case Version201303
                    UpdateTo201306(tr)
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201306 runs 4 steps, starting with UpdateTo201311.
                Case Version201306
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version201311
                    UpdateTo201311(tr)
                    UpdateTo201503(tr)
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201503 runs 2 steps: UpdateTo201511, then UpdateTo201606.
                Case Version201503
                    UpdateTo201511(tr)
                    UpdateTo201606(tr)
                    verIng = Version201606
                ' A database stored at 201511 runs only UpdateTo201606.
                Case Version201511
                    UpdateTo201606(tr)
                    verIng = Version201606
                Case Version201606
                    '分离之后 工程总价无安装费
                    SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("20161116_ALterPR_Report_ProjPrice"))
                    ' Setting verIng here sends an up-to-date database down the commit path as
                    ' well, so UPDATE_VERSION is executed again with the same value it already
                    ' holds.
                    verIng = Version201606
                Case Else
                    ' verIng is still 0 at this point, so a stored version with no case
                    ' returns 0. No script runs, the version is not written, and the
                    ' transaction is rolled back.
                    verIng = -verIng
            End Select
        Catch ex As Exception
            ' Any exception from any step ends up here. The rest of the chain is skipped, -1
            ' is returned, and the rollback below undoes every earlier step of the chain too,
            ' table changes included, because SQL Server keeps DDL inside the transaction.
            verIng = -1
        End Try
        ' Only a positive verIng commits. The three outcomes are the new version after a full
        ' chain, -1 after an exception, and 0 for a stored version with no case; callers can
        ' tell them apart by sign alone.
        If verIng > 0 Then
            '成功就更新,否则不更新
            SqlHelp.ExecuteNonQuery(tr, CommandType.Text, Resource.Items("UPDATE_VERSION", VerInfo.Version201606))
            ' Resource.Items receives the UPDATE_VERSION key and Version201606, and its result
            ' runs as command text on tr before Commit. If this command throws, the exception
            ' leaves UpdateVerInfo with no Commit and no -1 result.
            tr.Commit()
        Else
            ' This Rollback serves both 0 and -1. For -1 it undoes every step that ran. For an
            ' unmatched stored version no step ran, so it only ends the transaction that the
            ' version read used.
            tr.Rollback()
        End If
        ' verIng is 201606 after a commit, -1 after a failed step and 0 for an unmatched stored
        ' version. VersionoldEst still holds the value read before the chain, for example 200812
        ' after upgrading a database stored at that version.
        Return verIng
    End Function
    ''' <summary>
    ''' conn is a connection string, not an open connection. The Options check and the final
    ''' FVer write go through SqlHelp with this string, while the steps run on the connection
    ''' opened below.
    ''' </summary>
    Public Shared Sub UpdateFoundation(ByVal conn As String) '同步基础数据
        '   基础数据库
        Dim [cstr] As String = ""
        ' objProc holds two lookups in turn: first the object_id of Options, then the FVer
        ' OptionValue. Both are read through the connection string, outside any transaction.
        Dim objProc As Object
        ' object_id returns NULL when there is no Options table, and that arrives here as
        ' DBNull. The table is then created and cstr stays empty, which selects the full
        ' foundation chain.
        objProc = SqlHelp.ExecuteScalar(conn, CommandType.Text, "select object_id('Options')")
        If objProc Is Nothing OrElse DBNull.Value Is objProc Then
            ' CREATE_OPTIONS runs through the connection string, outside tr2, so the new Options
            ' table remains even if the foundation steps later fail and roll back.
            SqlHelp.ExecuteNonQuery(conn, CommandType.Text, Resource.Items("CREATE_OPTIONS"))
        Else
            ' cstr also stays empty when the FVer row is missing or its value is NULL, so such
            ' a database gets every foundation step from UpdateFTo200701. A stored value is
            ' matched as exact text against the FoundationVer constants.
            objProc = SqlHelp.ExecuteScalar(conn, CommandType.Text, "SELECT OptionValue FROM DBO.Options WHERE OptionKey='FVer'")
            ' Any non-null OptionValue becomes cstr. A value that equals none of the FoundationVer
            ' strings reaches Case Else and runs no step, yet the FVer write at the end still
            ' stores FoundationVerNew.
            If objProc IsNot Nothing AndAlso objProc IsNot DBNull.Value Then
                ' ToString gives the text the Select Case below matches. For example, "201211"
                ' selects the case that runs four steps, UpdateFTo201303 through UpdateFTo201603.
                [cstr] = objProc.ToString
            End If
        End If
        ' This connection is built from the same string that the Options lookups used, so the
        ' steps run against that same database. It is not opened until after the SDFOUNDATION
        ' check.
        Dim foundation As New SqlClient.SqlConnection(conn)
        ' SqlConnection.Database reports the catalog named in the connection string even
        ' before Open; the name is compared trimmed and upper-cased. A database named
        ' SDFOUNDATION gets no foundation steps and no FVer write. The Options check above has
        ' already run against it by this point.
        If foundation.Database.ToUpper.Trim.Equals("SDFOUNDATION") Then Exit Sub
        ' Open and BeginTransaction come before the Try. A failure to connect therefore propagates
        ' directly, and there is no FVer write, although the Options table may already have been
        ' created.
        foundation.Open()
        ' All foundation steps share tr2 on their own connection. Each UpdateFTo method takes
        ' the transaction because commands on this connection must be enlisted in it while it
        ' is pending.
        Dim tr2 As SqlTransaction = foundation.BeginTransaction()
        ' The Try covers the case selection and the Commit. The Catch rolls back and rethrows, so
        ' no exception from a step is swallowed here, unlike the -1 result in UpdateVerInfo.
        Try
            ' The cases mirror the project-database chain: each runs the remaining UpdateFTo
            ' steps in ascending order and ends with UpdateFTo201603. For example, a stored
            ' "201303" runs UpdateFTo201306, UpdateFTo201503 and UpdateFTo201603. No
            ' foundation steps exist between 200808 and 201005. A new foundation step has to
            ' be appended to every case, and FoundationVerNew has to be moved to it.
            Select Case [cstr]
                ' Empty means no recorded foundation version, either because Options was just
                ' created or because FVer is absent or NULL; the full chain runs.
                Case ""
                    ' This is the only case that calls UpdateFTo200701. Its 21 steps run on tr2 in
                    ' the listed order.
                    UpdateFTo200701(tr2)
                    UpdateFTo200801(tr2)
                    UpdateFTo200802(tr2)
                    UpdateFTo200803(tr2)
                    UpdateFTo200804(tr2)
                    UpdateFTo200805(tr2)
                    UpdateFTo200806(tr2)
                    UpdateFTo200807(tr2)
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                ' A stored "200701" runs 20 steps, starting with UpdateFTo200801.
                Case FoundationVer200701
                    UpdateFTo200801(tr2)
                    UpdateFTo200802(tr2)
                    UpdateFTo200803(tr2)
                    UpdateFTo200804(tr2)
                    UpdateFTo200805(tr2)
                    UpdateFTo200806(tr2)
                    UpdateFTo200807(tr2)
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                ' A stored "200801" runs 19 steps, starting with UpdateFTo200802.
                Case FoundationVer200801
                    UpdateFTo200802(tr2)
                    UpdateFTo200803(tr2)
                    UpdateFTo200804(tr2)
                    UpdateFTo200805(tr2)
                    UpdateFTo200806(tr2)
                    UpdateFTo200807(tr2)
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer200802
                    UpdateFTo200803(tr2)
                    UpdateFTo200804(tr2)
                    UpdateFTo200805(tr2)
                    UpdateFTo200806(tr2)
                    UpdateFTo200807(tr2)
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer200803
                    UpdateFTo200804(tr2)
                    UpdateFTo200805(tr2)
                    UpdateFTo200806(tr2)
                    UpdateFTo200807(tr2)
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer200804
                    UpdateFTo200805(tr2)
                    UpdateFTo200806(tr2)
                    UpdateFTo200807(tr2)
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer200805
                    UpdateFTo200806(tr2)
                    UpdateFTo200807(tr2)
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer200806
                    UpdateFTo200807(tr2)
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                ' A stored "200807" runs 13 steps. It starts with UpdateFTo200808 and then moves
                ' straight to UpdateFTo201005.
                Case FoundationVer200807
                    UpdateFTo200808(tr2)
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer200808
                    UpdateFTo201005(tr2)
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer201005
                    UpdateFTo201006(tr2)
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                ' A stored "201006" runs 10 steps, starting with the guarded UpdateFTo201007.
                Case FoundationVer201006
                    UpdateFTo201007(tr2)
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer201007
                    UpdateFTo201008(tr2)
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                ' A stored "201008" runs 8 steps, starting with the guarded UpdateFTo201009.
                Case FoundationVer201008
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer201009
                    UpdateFTo201009(tr2)
                    UpdateFTo201205(tr2)
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer201205
                    UpdateFTo201209(tr2)
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                ' A stored "201209" runs 5 steps, starting with UpdateFTo201211.
                Case FoundationVer201209
                    UpdateFTo201211(tr2)
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer201211
                    UpdateFTo201303(tr2)
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer201303
                    UpdateFTo201306(tr2)
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                Case FoundationVer201306
                    UpdateFTo201503(tr2)
                    UpdateFTo201603(tr2)
                ' A stored "201503" runs only UpdateFTo201603. It still goes through the Commit
                ' and the FVer write below.
                Case FoundationVer201503
                    UpdateFTo201603(tr2)
                ' A foundation database already at 201603 runs UpdateFTo201603 again on every
                ' call, so that method has to stay rerunnable. Its seed inserts are guarded by
                ' the empty-table check for that reason.
                Case FoundationVer201603
                    UpdateFTo201603(tr2)
                ' A stored value that is not listed runs no foundation step.
                Case Else
            End Select
            ' Commit follows whichever case ran, Case Else included. A stored value with no case
            ' therefore commits an empty transaction and continues to the FVer write.
            tr2.Commit()
        Catch ex As Exception
            ' Rollback undoes every foundation step of this call, including any guarded creations.
            ' The FVer row is untouched because the Throw below leaves the method before the
            ' write.
            tr2.Rollback()
            ' Throw with no argument rethrows the caught exception with its original stack trace.
            ' UpdateFoundation returns nothing, so callers learn of a failed foundation upgrade
            ' only through this exception.
            Throw
        End Try
        ' Reached only when the Try completed. The connection opened above is closed before the
        ' Options write goes through the connection string.
        foundation.Close()

        ' The FVer row is written after the foundation connection is closed and through the
        ' connection string, so this write is not part of tr2. The UPDATE runs first; when no
        ' FVer row exists it affects 0 rows, and the INSERT adds the row. The value comes from
        ' FoundationVerNew.
        Dim i As Integer = SqlHelp.ExecuteNonQuery(conn, CommandType.Text, String.Format("UPDATE dbo.Options SET OptionValue='{0}' WHERE OptionKey='FVer'", FoundationVerNew))
        ' i is the affected row count from ExecuteNonQuery. With one FVer row it is 1 and the
        ' INSERT is skipped. With no row it is 0 and the INSERT creates the row. With several FVer
        ' rows, all of them are updated.
        If i <= 0 Then
            ' On a first run against a database without Options, CREATE_OPTIONS made the table,
            ' the empty cstr ran all 21 steps, the UPDATE matched 0 rows, and this INSERT stores
            ' "201603". The next call then reads "201603" and runs only UpdateFTo201603.
            SqlHelp.ExecuteNonQuery(conn, CommandType.Text, String.Format("INSERT dbo.Options (OptionKey, OptionValue) VALUES ('FVer','{0}')", FoundationVerNew))
        End If
    End Sub
#End Region

End Class
