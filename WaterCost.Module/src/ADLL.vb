' Declares two matching sets of native entry points, one bound to library A0 and one to A1, and a
' shared facade class that forwards each call to one set or the other, so callers use ADLL and
' never pick a library themselves. ADLL also holds status codes, user-ID bands, item-type flags
' and ration-sort codes. Itemtype combines the U result with ITEMSETUP.ITEMTYPE to classify the
' open project. GetHSRationsort maps ration-sort codes either to single-bit Long values or to
' display names. WriteRockey ORs the bits of the first six foundation ration sorts into one number
' and passes it to WDE as eight two-digit pieces.
Imports System.Data.SqlClient
Imports WaterCost.[Module]
Imports System.Reflection
Imports System.Runtime.InteropServices
''' <summary>
''' Entry points in native library A0, which ADLL reaches when FoundationConnstr.IsS is True;
''' compared with ADLLN it adds N and has no CL.
''' </summary>
Public Class ADLLS

    ''' <summary>
    ''' Declare without a charset modifier marshals every String argument as ANSI.
    ''' </summary>
    Public Declare Function II Lib "A0" Alias "II" (ByVal ServName As String, _
    ByVal UserName As String, ByVal PassWord As String) As Integer

    ''' <summary>
    ''' pFun hands a StepInFuc delegate to native code as a callback, so the delegate must stay
    ''' reachable for as long as the native side may call it, or the garbage collector can reclaim
    ''' it.
    ''' </summary>
    Public Declare Function A Lib "A0" Alias "A" (ByVal iMasterBility As Integer, _
    ByVal strLoginName As String, ByVal strItemName As String, _
    ByVal strDbName As String, ByVal strDir As String, _
    ByVal iRationSort As Integer, ByVal pFun As StepInFuc) As Integer

    Public Declare Function C Lib "A0" Alias "C" (ByVal strFormula As String) As Double
    Public Declare Function T Lib "A0" Alias "T" (ByVal dbName As String, ByVal iDig As Integer) As Integer
    Public Declare Function RDE Lib "A0" Alias "RDE" () As String
    ''' <summary>
    ''' WriteRockey fills these eight Integers with two-digit values from 0 to 99, cut in order from
    ''' one 16-digit number.
    ''' </summary>
    Public Declare Function WDE Lib "A0" Alias "WDE" (ByVal i1 As Integer, _
    ByVal i2 As Integer, _
    ByVal i3 As Integer, _
    ByVal i4 As Integer, _
    ByVal i5 As Integer, _
    ByVal i6 As Integer, _
    ByVal i7 As Integer, _
    ByVal i8 As Integer) As Integer

    Public Declare Function WriteCount Lib "A0" Alias "WriteCount" (ByVal i As Integer) As Integer
    Public Declare Function M Lib "A0" Alias "M" (ByVal dbName As String) As Integer
    Public Declare Function U Lib "A0" Alias "U" () As Integer
    Public Declare Function G Lib "A0" Alias "G" (ByVal dbName As String) As Integer
    Public Declare Function R Lib "A0" Alias "R" () As Integer
    Public Declare Function H Lib "A0" Alias "H" () As UInt32
    ''' <summary>
    ''' A Boolean return from a Declare is marshalled by default as a 4-byte Win32 BOOL, so any
    ''' nonzero result reads as True.
    ''' </summary>
    Public Declare Function W Lib "A0" Alias "W" (ByVal Version As String) As Boolean
    Public Declare Function WU Lib "A0" Alias "WU" (ByVal UserID As Integer) As Boolean
    ''' <summary>
    ''' ADLLN has no N, so ADLL.N can reach N only in this class.
    ''' </summary>
    Public Declare Function N Lib "A0" Alias "N" (ByVal dbName As String) As Boolean


End Class
''' <summary>
''' The same entry points bound to library A1, which ADLL uses when FoundationConnstr.IsS is False;
''' it adds CL and lacks N.
''' </summary>
Public Class ADLLN


    Public Declare Function II Lib "A1" Alias "II" (ByVal ServName As String, _
    ByVal UserName As String, ByVal PassWord As String) As Integer

    Public Declare Function A Lib "A1" Alias "A" (ByVal iMasterBility As Integer, _
    ByVal strLoginName As String, ByVal strItemName As String, _
    ByVal strDbName As String, ByVal strDir As String, _
    ByVal iRationSort As Integer, ByVal pFun As StepInFuc) As Integer

    Public Declare Function C Lib "A1" Alias "C" (ByVal strFormula As String) As Double
    Public Declare Function T Lib "A1" Alias "T" (ByVal dbName As String, ByVal iDig As Integer) As Integer
    Public Declare Function RDE Lib "A1" Alias "RDE" () As String
    Public Declare Function WDE Lib "A1" Alias "WDE" (ByVal i1 As Integer, _
    ByVal i2 As Integer, _
    ByVal i3 As Integer, _
    ByVal i4 As Integer, _
    ByVal i5 As Integer, _
    ByVal i6 As Integer, _
    ByVal i7 As Integer, _
    ByVal i8 As Integer) As Integer

    Public Declare Function WriteCount Lib "A1" Alias "WriteCount" (ByVal i As Integer) As Integer
    ''' <summary>
    ''' CL exists only here, so ADLL.CL does nothing when IsS is True.
    ''' </summary>
    Public Declare Sub CL Lib "A1" Alias "CL" ()
    Public Declare Function M Lib "A1" Alias "M" (ByVal dbName As String) As Integer
    Public Declare Function U Lib "A1" Alias "U" () As Integer
    Public Declare Function G Lib "A1" Alias "G" (ByVal dbName As String) As Integer
    Public Declare Function R Lib "A1" Alias "R" () As Integer
    Public Declare Function H Lib "A1" Alias "H" () As UInt32
    Public Declare Function W Lib "A1" Alias "W" (ByVal Version As String) As Boolean
    Public Declare Function WU Lib "A1" Alias "WU" (ByVal UserID As Integer) As Boolean


End Class


''' <summary>
''' Every wrapper in the ADLL region except N reads FoundationConnstr.IsS afresh on each call, so a
''' change to that flag sends the next call to the other library.
''' </summary>
Public Class ADLL
    ''' <summary>
    ''' Status codes run from 0 for success down through consecutive negatives, -1 to -5, for the
    ''' failure cases.
    ''' </summary>
    Public Const RUN_OK As Integer = 0
    Public Const RUN_ERROR As Integer = -1
    Public Const NO_RUCKEY As Integer = -2
    Public Const TIME_OUNT As Integer = -3
    Public Const ROCKEY_FULL As Integer = -4
    Public Const MAC_SOFT As Integer = -5


    Public Const Special_HardID As Integer = 1947034922
    Public Const InValide_HardID As Integer = 439041101


    Public Const SevenDepart_UserID As Integer = 666888070
    Public Const XB_UserID As Integer = 567894800
    Public Const SoftType As Integer = 0





    ''' <summary>
    ''' Itemtype returns this ITEMTYPE value unchanged before any band test, whatever U reports.
    ''' </summary>
    Public Const TalreliaUserID_Cost2List As Integer = -100
    Public Const TalreliaUserID_Cost As Integer = 0
    '0 ~800700000 综合0
    '800700000 ~ 800710000 工程报价
    '800710000~ 800720000 建安单价
    '800720000 ~800730000 公路工程
    '800730000 ~800740000 风电场
    '800740000 ~800750000 土地整理

    Public Const TalreliaUserID_Begn As Integer = 800700000
    ''' <summary>
    ''' For ITEMTYPE, Itemtype treats each band as lower-inclusive and upper-exclusive. For example,
    ''' 800715000 lies in [800710000, 800720000), the List band.
    ''' </summary>
    Public Const TalreliaUserID_List As Integer = 800710000
    Public Const TalreliaUserID_Road As Integer = 800720000
    Public Const TalreliaUserID_Wind As Integer = 800730000
    Public Const TalreliaUserID_Grou As Integer = 800740000
    Public Const TalreliaUserID_Iend As Integer = 800750000


    ''' <summary>
    ''' These are the first five digits of a nine-digit user ID: CStr(800712345).Substring(0, 5)
    ''' gives "80071", and CInt of that equals TalreliaUserID_ListPre.
    ''' </summary>
    Public Const TalreliaUserID_ListPre As Integer = 80071         '头5位
    Public Const TalreliaUserID_RoadPre As Integer = 80072         '头5位
    Public Const TalreliaUserID_WindPre As Integer = 80073         '头5位
    Public Const TalreliaUserID_GrouPre As Integer = 80074         '头5位

    Public Const TalreliaItemType_Cost As String = "工程报价项目"
    Public Const TalreliaItemType_List As String = "清单计价项目"
    Public Const TalreliaItemType_Road As String = "公路工程项目"
    Public Const TalreliaItemType_Wind As String = "风电工程项目"
    Public Const TalreliaItemType_Grou As String = "土地整改项目"

    ''' <summary>
    ''' Each flag is a distinct power of two, so no two share a bit; Other is zero and so sets no
    ''' bit.
    ''' </summary>
    Public Const IsTalreliaItemType_Cost As Integer = 1 '简单工程报价项目
    Public Const IsTalreliaItemType_List As Integer = 2 '内部清单计价项目
    Public Const IsTalreliaItemType_Road As Integer = 4 '公路工程报价项目
    Public Const IsTalreliaItemType_Wind As Integer = 8 '风电工程报价项目
    Public Const IsTalreliaItemType_Grou As Integer = 16 '土地整改报价项目
    Public Const IsTalreliaItemType_Other As Integer = 0 '其它数据库


    ''' <summary>
    ''' Several of these codes reappear as keys in GetHSRationsort: hs5, hs18, hs19, hs21 and hs27.
    ''' </summary>
    Public Const RationSortRoad2007 As Integer = 2008001
    Public Const RationSortRoad92 As Integer = 11111
    Public Const RationSortWind As Integer = 780002
    Public Const RationSortGround As Integer = 20071221
    Public Const RationSortGUIZHOU As Integer = 2008060
    ''' <summary>
    ''' Returns TalreliaUserID_Cost2List, or one IsTalreliaItemType value chosen from the key's user
    ''' ID (U) and the project's ITEMTYPE.
    ''' </summary>
    Public Shared Function Itemtype(ByVal conn As SqlConnection) As Integer
        ' ExecuteScalar yields the first column of the first row, so if ITEMSETUP has several
        ' rows, only one counts; the result is converted to Integer implicitly.
        Dim strsql As String = "SELECT ITEMTYPE FROM DBO.ITEMSETUP"
        Dim LoadItemTYPE As Integer = SqlHelper.ExecuteScalar(conn, CommandType.Text, strsql)
        ' U is read from the native library on every call, and IsS decides which library answers.
        Dim workId As Integer = ADLL.U

        If LoadItemTYPE = TalreliaUserID_Cost2List Then
            Return TalreliaUserID_Cost2List
        End If

        ' Both comparisons are strict, so an ID of exactly 800700000 or 800750000, or one outside
        ' that range, returns Cost without looking at ITEMTYPE.
        If workId > TalreliaUserID_Begn And workId < TalreliaUserID_Iend Then
            ' Inside the range every ID has nine digits, so the first five pick the band. For
            ' example, workId 800735000 gives 80073, the Wind case runs, and ITEMTYPE must lie in
            ' [800730000, 800740000).
            Select Case CInt(CStr(workId).Substring(0, 5))
                Case TalreliaUserID_ListPre
                    ' ITEMTYPE must lie in the same band as the key's prefix. Otherwise the Select
                    ' ends without returning and the function gives IsTalreliaItemType_Other.
                    If LoadItemTYPE >= TalreliaUserID_List And LoadItemTYPE < TalreliaUserID_Road Then
                        Return IsTalreliaItemType_List
                    End If
                Case TalreliaUserID_RoadPre
                    If LoadItemTYPE >= TalreliaUserID_Road And LoadItemTYPE < TalreliaUserID_Wind Then
                        Return IsTalreliaItemType_Road
                    End If
                Case TalreliaUserID_WindPre
                    If LoadItemTYPE >= TalreliaUserID_Wind And LoadItemTYPE < TalreliaUserID_Grou Then
                        Return IsTalreliaItemType_Wind
                    End If
                Case TalreliaUserID_GrouPre
                    If LoadItemTYPE >= TalreliaUserID_Grou And LoadItemTYPE < TalreliaUserID_Iend Then
                        Return IsTalreliaItemType_Grou
                    End If
                ' Only prefix 80070 reaches here, that is IDs 800700001 to 800709999, and it
                ' returns Cost with no ITEMTYPE check.
                Case Else
                    Return IsTalreliaItemType_Cost
            End Select
           
        Else
            Return IsTalreliaItemType_Cost
        End If
        Return IsTalreliaItemType_Other
        
    End Function
   

    ''' <summary>
    ''' Builds a Long bitmask from the first six foundation ration sorts, using the bit values from
    ''' GetHSRationsort(False). It pads the mask to 16 decimal digits and hands it to WDE as eight
    ''' two-digit numbers; the WDE result is not passed back.
    ''' </summary>
    Public Shared Sub WriteRockey()
        Dim hs_name2value As Hashtable = GetHSRationsort(False)
        Dim reader As SqlDataReader
        Dim rationsort As Long = 0
        Dim strrationsort As String
        ' TOP 6 with ORDER BY SORTINDEX takes the six lowest-indexed rows; fewer rows simply set
        ' fewer bits.
        Dim strsql As String = "SELECT TOP 6 RATIONSORT FROM DBO.FOUNDATIONRATIONSORT ORDER BY SORTINDEX"
        reader = SqlHelper.ExecuteReader(FoundationConnstr.ConnStr, CommandType.Text, strsql)
        While reader.Read
            ' Bits are ORed together, so a repeated ration sort adds nothing. A code absent from
            ' the table looks up as Nothing, which CLng turns into 0, so it also adds no bit.
            rationsort = rationsort Or CLng(hs_name2value(reader.GetValue(0)))
        End While
        ' Left-pads with zeros to 16 digits. A mask of 5 (rs1 Or rs3) becomes "0000000000000005",
        ' so WDE receives 0 seven times and 5 last. Any mask built from the 51 bits is below 2^51
        ' = 2251799813685248, which has 16 digits, so the Substring length is never negative.
        strrationsort = "0000000000000000".Substring(0, 16 - rationsort.ToString.Length) + rationsort.ToString
        ' The first argument carries the two highest decimal digits and the last carries the two
        ' lowest, and each one is between 0 and 99.
        WDE(CInt(strrationsort.Substring(0, 2)), _
            CInt(strrationsort.Substring(2, 2)), _
            CInt(strrationsort.Substring(4, 2)), _
            CInt(strrationsort.Substring(6, 2)), _
            CInt(strrationsort.Substring(8, 2)), _
            CInt(strrationsort.Substring(10, 2)), _
            CInt(strrationsort.Substring(12, 2)), _
            CInt(strrationsort.Substring(14, 2)))
    End Sub
    ''' <summary>
    ''' With isName False, returns a table from each ration-sort code (boxed Integer) to its own
    ''' single-bit Long. With isName True, returns a table from code to display name. The name table
    ''' has 47 entries against 51 in the bit table, because hs48, hs49, hs50 and hs51 get no name.
    ''' </summary>
    Public Shared Function GetHSRationsort(ByVal isName As Boolean) As Hashtable
        ' The values need Long because the bits reach rs51 = 2^50, which is beyond the Integer
        ' range.
        Dim rs1, rs2, rs3, rs4, rs5, rs6, rs7, rs8, rs9, rs10, rs11, rs12, rs13, rs14, rs15, rs16, rs17, rs18 As Long
        Dim rs19, rs20, rs21, rs22, rs23, rs24, rs25, rs26, rs27, rs28, rs29, rs30, rs31, rs32, rs33, rs34, rs35, rs36, rs37 As Long
        Dim rs38, rs39, rs40, rs41, rs42, rs43, rs44, rs45, rs46, rs47, rs48, rs49, rs50, rs51 As Long
        Dim hs1, hs2, hs3, hs4, hs5, hs6, hs7, hs8, hs9, hs10, hs11, hs12, hs13, hs14, hs15, hs16, hs17, hs18 As Integer
        Dim hs19, hs20, hs21, hs22, hs23, hs24, hs25, hs26, hs27, hs28, hs29, hs30, hs31, hs32, hs33, hs34, hs35, hs36, hs37 As Integer
        Dim hs38, hs39, hs40, hs41, hs42, hs43, hs44, hs45, hs46, hs47, hs48, hs49, hs50, hs51 As Integer

        ' All 51 codes must differ, because Hashtable.Add throws ArgumentException on a duplicate
        ' key; an added code has to avoid every existing one.
        hs1 = 1
        hs2 = 2
        hs3 = 4
        hs4 = 5
        hs5 = ADLL.RationSortRoad92
        hs6 = 55000
        hs7 = 56000
        hs8 = 83000
        hs9 = 100000
        hs10 = 200000
        hs11 = 500000
        hs12 = 567800
        hs13 = 567801
        hs14 = 567802


        hs15 = 770000
        hs16 = 780000
        hs17 = 780001
        hs18 = ADLL.RationSortWind


        hs19 = ADLL.RationSortRoad2007
        hs20 = 20071220
        hs21 = ADLL.RationSortGround

        hs22 = 2008010
        hs23 = 2008020
        hs24 = 2008030
        hs25 = 2008040
        hs26 = 2008050
        hs27 = ADLL.RationSortGUIZHOU
        hs28 = 2008070
        hs29 = 2008080
        hs30 = 2008090
        hs31 = 2008110
        hs32 = 2008120
        hs33 = 2008130
        hs34 = 2008140
        hs35 = 2008150
        hs36 = 2008160
        hs37 = 2008170
        hs38 = 2008180
        hs39 = 2008230
        hs40 = 2008240
        hs41 = 2008250
        hs42 = 2008260
        hs43 = 2008270
        hs44 = 2008280
        hs45 = 2008290
        hs46 = 20071222
        hs47 = 2008190
        hs48 = 2008210
        hs49 = 2008220
        hs50 = 20090001
        hs51 = 20090003

        ' Each rs doubles the one before, so rsK = 2^(K-1). For example, rs10 = 512 and rs51 =
        ' 1125899906842624.
        rs1 = 1
        rs2 = 2 * rs1
        rs3 = 2 * rs2
        rs4 = 2 * rs3
        rs5 = 2 * rs4
        rs6 = 2 * rs5
        rs7 = 2 * rs6
        rs8 = 2 * rs7
        rs9 = 2 * rs8
        rs10 = 2 * rs9
        rs11 = 2 * rs10
        rs12 = 2 * rs11
        rs13 = 2 * rs12
        rs14 = 2 * rs13
        rs15 = 2 * rs14
        rs16 = 2 * rs15
        rs17 = 2 * rs16
        rs18 = 2 * rs17
        rs19 = 2 * rs18
        rs20 = 2 * rs19
        rs21 = 2 * rs20
        rs22 = 2 * rs21
        rs23 = 2 * rs22
        rs24 = 2 * rs23
        rs25 = 2 * rs24
        rs26 = 2 * rs25
        rs27 = 2 * rs26
        rs28 = 2 * rs27
        rs29 = 2 * rs28
        rs30 = 2 * rs29
        rs31 = 2 * rs30
        rs32 = 2 * rs31
        rs33 = 2 * rs32
        rs34 = 2 * rs33
        rs35 = 2 * rs34
        rs36 = 2 * rs35
        rs37 = 2 * rs36

        rs38 = 2 * rs37
        rs39 = 2 * rs38
        rs40 = 2 * rs39
        rs41 = 2 * rs40
        rs42 = 2 * rs41
        rs43 = 2 * rs42
        rs44 = 2 * rs43
        rs45 = 2 * rs44
        rs46 = 2 * rs45
        rs47 = 2 * rs46
        rs48 = 2 * rs47
        rs49 = 2 * rs48
        rs50 = 2 * rs49
        rs51 = 2 * rs50

        Dim hd As New Hashtable
        hd.Add(hs1, rs1)
        hd.Add(hs2, rs2)
        hd.Add(hs3, rs3)
        hd.Add(hs4, rs4)
        hd.Add(hs5, rs5)
        hd.Add(hs6, rs6)
        hd.Add(hs7, rs7)
        hd.Add(hs8, rs8)
        hd.Add(hs9, rs9)
        hd.Add(hs10, rs10)
        hd.Add(hs11, rs11)
        hd.Add(hs12, rs12)
        hd.Add(hs13, rs13)
        hd.Add(hs14, rs14)
        hd.Add(hs15, rs15)
        hd.Add(hs16, rs16)
        hd.Add(hs17, rs17)
        hd.Add(hs18, rs18)
        hd.Add(hs19, rs19)
        hd.Add(hs20, rs20)
        hd.Add(hs21, rs21)
        hd.Add(hs22, rs22)
        hd.Add(hs23, rs23)
        hd.Add(hs24, rs24)
        hd.Add(hs25, rs25)
        hd.Add(hs26, rs26)
        hd.Add(hs27, rs27)
        hd.Add(hs28, rs28)
        hd.Add(hs29, rs29)
        hd.Add(hs30, rs30)
        hd.Add(hs31, rs31)
        hd.Add(hs32, rs32)
        hd.Add(hs33, rs33)
        hd.Add(hs34, rs34)
        hd.Add(hs35, rs35)
        hd.Add(hs36, rs36)
        hd.Add(hs37, rs37)
        hd.Add(hs38, rs38)
        ' From here the bits no longer follow the hs numbers: hs47, hs48 and hs49 take rs39 to
        ' rs41, and hs39 to hs46 take rs42 to rs49. Changing this Add order changes the mask that
        ' WriteRockey produces for the same ration sorts.
        hd.Add(hs47, rs39)
        hd.Add(hs48, rs40)
        hd.Add(hs49, rs41)
        hd.Add(hs39, rs42)
        hd.Add(hs40, rs43)
        hd.Add(hs41, rs44)
        hd.Add(hs42, rs45)
        hd.Add(hs43, rs46)
        hd.Add(hs44, rs47)
        hd.Add(hs45, rs48)
        hd.Add(hs46, rs49)
        hd.Add(hs50, rs50)
        hd.Add(hs51, rs51)

        ' The names are keyed by the same codes as hd, so a code can be looked up in either table.
        Dim name2value As New Hashtable
        name2value.Add(hs1, "水力发电建筑概算定额[1997]、安装概算定额[2000]")
        name2value.Add(hs2, "贵州[90]青海[93]部颁[86、94补充、92中小型]")
        name2value.Add(hs3, "水土保持工程概算定额[2003]")
        name2value.Add(hs4, "水利部[2002]河北(2004)安徽(2008)新疆(2005)")
        name2value.Add(hs5, "公路定额(1992)")
        name2value.Add(hs6, "湖南省水利水电建筑工程预算定额(1992)")
        name2value.Add(hs7, "四川省(重庆市)水利水电建筑工程预算定额(1997)")
        name2value.Add(hs8, "广西定额2008")
        name2value.Add(hs9, "广东省水利水电预算定额(1998)")
        name2value.Add(hs10, "福建省定额(2011、1997)")
        name2value.Add(hs11, "水电建筑预算定额(2004)安装预算定额[2003]")

        name2value.Add(hs12, "陕西省水利水电工程预算定额(2000年)")
        name2value.Add(hs13, "广东省水利水电工程概预算定额(2006年)")
        name2value.Add(hs14, "重庆市水利建筑工程预算定额(2005)")

        name2value.Add(hs15, "水力发电安装工程预算定额(1999 试行)")
        name2value.Add(hs16, "山东省水利水电工程预算定额(2000及2005补充)")
        name2value.Add(hs17, "全国统一安装工程预算定额(GYD-201-2000)")

        name2value.Add(hs18, "风电场工程概算定额 (2011年)")

        name2value.Add(hs19, "公路定额(2007)")
        name2value.Add(hs20, "四川省水利建筑预算定额[2007]及设备安装概预算定额[1999]")

        name2value.Add(hs21, "西藏自治区水利工程定额(2003)")


        name2value.Add(hs22, "水电建筑工程概算定额(2007)安装概预算(2003)")
        name2value.Add(hs23, "河南省水利建筑概预算定额[2007]及设备安装概预算定额[2007]")
        name2value.Add(hs24, "风电场工程概算定额 (2007年 )")
        name2value.Add(hs25, "甘肃定额(1990预、1996概)")
        name2value.Add(hs26, "青海省水利水电建筑工程预算定额(2010年)")
        name2value.Add(hs27, "贵州省水利水电建筑及设备安装工程概算、预算定额(2011版)")
        name2value.Add(hs28, "海南定额2000年")
        name2value.Add(hs29, "国土开发整理预算定额(2012)及山东(2007)")
        name2value.Add(hs30, "江苏省水利工程预算定额（2010）")

        name2value.Add(hs31, "全统建筑工程基础定额(GJD-101-95)")
        name2value.Add(hs32, "全国统一建筑装饰装修工程消耗量定额 GYD-901-2002")
        name2value.Add(hs33, "浙江定额2010年")
        name2value.Add(hs34, "国土开发整理预算定额(2005)")
        name2value.Add(hs35, "水利部[2002]、隧洞掘进定额(TBM)、河北(2004)安徽(2008)新疆(2005)、水文")
        name2value.Add(hs36, "江西省水利水电建筑工程定额 2006")
        name2value.Add(hs37, "山东省水利水电工程预算定额(2015)")
        name2value.Add(hs38, "山东省土地开发整理项目预算定额(2015)")
        name2value.Add(hs47, "湖南省水利水电建筑安装工程概预算定额(2015)")
        name2value.Add(hs39, "辽宁省水利水电定额(2007)")
        name2value.Add(hs40, "全国统一市政工程预算定额(2000年)")
        name2value.Add(hs41, "宁夏水利建筑工程预算定额2009")
        name2value.Add(hs42, "甘肃省水利水电建筑工程预算定额(2013)")
        name2value.Add(hs43, "浙江定额(1998)")
        name2value.Add(hs44, "城市轨道交通工程预算定额(2008)")
        name2value.Add(hs45, "黑龙江定额(2011年)")
        name2value.Add(hs46, "安徽土地开发整理项目预算定额标准(2010年)")

        ' Both tables are built on every call whichever is requested, and each call returns a new
        ' Hashtable.
        If isName Then
            Return name2value
        End If
        Return hd
    End Function

#Region "ADLL"
    ''' <summary>
    ''' Only the dispatch is done here: IsS True sends the call to A0, otherwise to A1, with the
    ''' arguments passed on unchanged.
    ''' </summary>
    Public Overloads Shared Function II(ByVal ServName As String, ByVal UserName As String, ByVal PassWord As String) As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.II(ServName, UserName, PassWord)
        End If
        Return ADLLN.II(ServName, UserName, PassWord)
    End Function

    ''' <summary>
    ''' pFun is passed straight through, so the reachability rule for the native callback applies to
    ''' the caller's delegate.
    ''' </summary>
    Public Overloads Shared Function A(ByVal iMasterBility As Integer, ByVal strLoginName As String, ByVal strItemName As String, _
    ByVal strDbName As String, ByVal strDir As String, _
    ByVal iRationSort As Integer, ByVal pFun As StepInFuc) As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.A(iMasterBility, strLoginName, strItemName, strDbName, strDir, iRationSort, pFun)
        End If
        Return ADLLN.A(iMasterBility, strLoginName, strItemName, strDbName, strDir, iRationSort, pFun)
    End Function
    Public Overloads Shared Function C(ByVal strFormula As String) As Double
        If FoundationConnstr.IsS Then
            Return ADLLS.C(strFormula)
        End If
        Return ADLLN.C(strFormula)
    End Function
    Public Overloads Shared Function T(ByVal dbName As String, ByVal iDig As Integer) As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.T(dbName, iDig)
        End If
        Return ADLLN.T(dbName, iDig)
    End Function
    Public Overloads Shared Function RDE() As String
        If FoundationConnstr.IsS Then
            Return ADLLS.RDE()
        End If
        Return ADLLN.RDE()
    End Function
    Public Overloads Shared Function WDE(ByVal i1 As Integer, _
   ByVal i2 As Integer, _
   ByVal i3 As Integer, _
   ByVal i4 As Integer, _
   ByVal i5 As Integer, _
   ByVal i6 As Integer, _
   ByVal i7 As Integer, _
   ByVal i8 As Integer) As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.WDE(i1, i2, i3, i4, i5, i6, i7, i8)
        End If
        Return ADLLN.WDE(i1, i2, i3, i4, i5, i6, i7, i8)
    End Function
    Public Overloads Shared Function WriteCount(ByVal i As Integer) As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.WriteCount(i)
        End If
        Return ADLLN.WriteCount(i)
    End Function
    ''' <summary>
    ''' With IsS True the call does nothing, since library A0 declares no CL.
    ''' </summary>
    Public Overloads Shared Sub CL()
        If FoundationConnstr.IsS Then
           
        Else
            ADLLN.CL()
        End If
    End Sub
    Public Overloads Shared Function M(ByVal dbName As String) As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.M(dbName)
        End If
        Return ADLLN.M(dbName)
    End Function
    Public Overloads Shared Function U() As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.U()
        End If
        Return ADLLN.U()
    End Function
    Public Overloads Shared Function G(ByVal dbName As String) As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.G(dbName)
        End If
        Return ADLLN.G(dbName)
    End Function
    Public Overloads Shared Function R() As Integer
        If FoundationConnstr.IsS Then
            Return ADLLS.R()
        End If
        Return ADLLN.R()
    End Function
    ''' <summary>
    ''' Keeps the UInt32 type of the native return rather than converting it to Integer.
    ''' </summary>
    Public Overloads Shared Function H() As UInt32
        If FoundationConnstr.IsS Then
            Return ADLLS.H()
        End If
        Return ADLLN.H()
    End Function
    Public Overloads Shared Function W(ByVal Version As String) As Boolean
        If FoundationConnstr.IsS Then
            Return ADLLS.W(Version)
        End If
        Return ADLLN.W(Version)
    End Function
    Public Overloads Shared Function WU(ByVal UserID As Integer) As Boolean
        If FoundationConnstr.IsS Then
            Return ADLLS.WU(UserID)
        End If
        Return ADLLN.WU(UserID)
    End Function
    ''' <summary>
    ''' Unlike the other wrappers, the choice comes from the ISS argument, not
    ''' FoundationConnstr.IsS. With ISS False it returns False without calling any native code,
    ''' because only ADLLS declares N.
    ''' </summary>
    Public Overloads Shared Function N(ByVal dbName As String, ByVal ISS As Boolean) As Boolean
        If ISS Then
            Return ADLLS.N(dbName)
        End If
        Return False
    End Function

#End Region
End Class
