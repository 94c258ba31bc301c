-- A project (ITEM<32 hex>) database at version 201606: its tables, one ItemSetup row, and the procedures
-- the project table classes of WaterCost.Module call. Run on a connection to a new empty database.
-- SelectAll procedures return their columns in the order of the calling class's Col* constants.
CREATE TABLE dbo.ItemSetup (VerInfo int NOT NULL, ItemName varchar(500) NULL, RationSort int NULL, ItemType int NULL,
    is2014 bit NULL, IsSemi bit NULL, LimitMaterialPrice bit NULL, EditUnit varchar(200) NULL, ConstructUnit varchar(200) NULL,
    EditerName varchar(50) NULL, CheckerName varchar(50) NULL, ContractCode varchar(100) NULL, EditTime datetime NULL,
    TableDig int NULL, PRICEDIG int NULL, GljAmountDig int NULL, GljPriceDig int NULL, MaterialCalFormula varchar(500) NULL,
    PageCounts int NULL, isShowAllReport bit NULL, TotalFee decimal(25,2) NULL, FixtureTotalFee decimal(25,2) NULL)
GO
INSERT dbo.ItemSetup VALUES (201606, '', 0, 0, 0, 0, 0, '', '', '', '', '', GETDATE(), 2, 2, 3, 2, '', 0, 0, 0, 0)
GO
CREATE TABLE dbo.ItemUser (UserName varchar(50) NOT NULL PRIMARY KEY, Ability int NOT NULL DEFAULT 0)
GO
CREATE TABLE dbo.ItemReports (Name varchar(100) NOT NULL PRIMARY KEY, SmallOrder int NULL, IsPrint bit NULL, PageBeginID int NULL DEFAULT 0,
    PageSum int NULL DEFAULT 0, exportFileName nvarchar(200) NULL DEFAULT '', TempDataFile varchar(200) NULL, ParAdd nvarchar(500) NULL,
    ReportFile image NULL, OptionObject image NULL)
GO
CREATE TABLE dbo.ItemFetchFeeSort (FeeSortID int IDENTITY(1,1) NOT NULL, FeeSort varchar(50) NULL, CalFormula varchar(200) NULL,
    ManualNum decimal(18,4) NOT NULL DEFAULT 1, MaterialNum decimal(18,4) NOT NULL DEFAULT 1, MachineNum decimal(18,4) NOT NULL DEFAULT 1,
    FetchFeeSortType int NOT NULL DEFAULT 0)
GO
CREATE TABLE dbo.ItemFetchFee (TreeID int IDENTITY(1,1) NOT NULL, FeeSortID int NOT NULL, TreeCode varchar(100) NULL, UserCode varchar(50) NULL,
    Name varchar(50) NULL, Unit varchar(20) NULL, CalBase varchar(200) NULL, Fee decimal(18,4) NULL, IsShow bit NULL)
GO
CREATE TABLE dbo.AppendRation (AppendRationCode varchar(20) NOT NULL PRIMARY KEY, Name varchar(200) NULL, Spell varchar(200) NULL, Unit varchar(40) NULL)
GO
CREATE TABLE dbo.AppendRationDetail (GljId int IDENTITY(1,1) NOT NULL, AppendRationCode varchar(20) NOT NULL, DetailCode varchar(20) NULL,
    Unit varchar(20) NULL, Amount decimal(18,4) NULL, GljType int NULL)
GO
CREATE TABLE dbo.PriceManual (AllowDelete bit NOT NULL DEFAULT 1, ManualCode varchar(20) NOT NULL PRIMARY KEY, Name varchar(100) NULL,
    Spell varchar(100) NULL, AreaKind int NULL, EngineeType int NULL, Grade int NULL, Unit varchar(20) NULL, Price decimal(18,4) NOT NULL DEFAULT 0,
    LimitPrice decimal(18,4) NOT NULL DEFAULT 0, Memo varchar(200) NULL, Amount decimal(18,4) NOT NULL DEFAULT 0)
GO
-- PriceMaterialCalFormula adds one decimal column per formula item after these (PR_PriceMaterialCalFormula_*).
CREATE TABLE dbo.PriceMaterial (AllowDelete bit NOT NULL DEFAULT 1, TreeId int NULL, MaterialCode nvarchar(20) NOT NULL PRIMARY KEY,
    Name nvarchar(100) NULL, NameNew nvarchar(100) NULL, NameSort nvarchar(100) NULL, Spell nvarchar(100) NULL, Unit nvarchar(20) NULL,
    Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0, IsMainMaterial bit NOT NULL DEFAULT 0,
    MasterGive bit NOT NULL DEFAULT 0, NotAdjust bit NOT NULL DEFAULT 0, Memo nvarchar(200) NULL, Amount decimal(18,4) NOT NULL DEFAULT 0,
    iscomp bit NOT NULL DEFAULT 0)
GO
CREATE TABLE dbo.PriceMaterialCalFormula (ItemID int NOT NULL, ItemName varchar(50) NOT NULL PRIMARY KEY, Unit varchar(50) NULL)
GO
CREATE TABLE dbo.CompMaterial (MaterialCode varchar(20) NOT NULL, DetailCode varchar(20) NOT NULL, Amount decimal(18,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE dbo.PriceMachineSort (TreeID int NOT NULL PRIMARY KEY, TreeCode varchar(100) NULL, Name varchar(100) NULL, ItemPriceNum decimal(18,4) NOT NULL DEFAULT 1)
GO
CREATE TABLE dbo.PriceMachine (AllowDelete bit NOT NULL DEFAULT 1, TreeId int NULL, MachineCode varchar(20) NOT NULL PRIMARY KEY,
    Name varchar(100) NULL, GGName varchar(100) NULL, GGNumberName varchar(100) NULL, Spell varchar(100) NULL, IsMainMaterial bit NOT NULL DEFAULT 0,
    Unit varchar(20) NULL, Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0,
    OneTotol decimal(18,4) NOT NULL DEFAULT 0, TwoTotol decimal(18,4) NOT NULL DEFAULT 0, ThreeTotol decimal(18,4) NOT NULL DEFAULT 0,
    OneTotolLimit decimal(18,4) NOT NULL DEFAULT 0, TwoTotolLimit decimal(18,4) NOT NULL DEFAULT 0, ThreeTotolLimit decimal(18,4) NOT NULL DEFAULT 0,
    PthirdFee decimal(18,4) NOT NULL DEFAULT 0, MachineType varchar(100) NULL, MachineYear int NULL, Amount decimal(18,4) NOT NULL DEFAULT 0,
    Memo varchar(200) NULL)
GO
CREATE TABLE dbo.PriceMachineDetail (MachineCode varchar(20) NOT NULL, DetailCode varchar(20) NOT NULL, Unit varchar(20) NULL,
    Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0, OldAmount decimal(24,4) NULL, ChangeFormula varchar(50) NULL,
    NewAmount decimal(24,4) NULL, Type int NULL, PRIMARY KEY (MachineCode, DetailCode))
GO
CREATE TABLE dbo.PriceAssort (AssortCode varchar(20) NOT NULL PRIMARY KEY, Name varchar(100) NULL, EngineerDepart varchar(100) NULL,
    ConcreteGrade varchar(100) NULL, CementGrade varchar(100) NULL, MixtureRatio varchar(100) NULL, WaterCementRatio varchar(100) NULL,
    DiposeRatio varchar(100) NULL, Spell varchar(100) NULL, Unit varchar(20) NULL, Price decimal(18,4) NOT NULL DEFAULT 0,
    LimitPrice decimal(18,4) NOT NULL DEFAULT 0, Memo varchar(200) NULL, ToPrinter bit NOT NULL DEFAULT 1, Amount decimal(18,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE dbo.PriceAssortDetail (AssortCode varchar(20) NOT NULL, DetailCode varchar(20) NOT NULL, Unit varchar(20) NULL,
    Price decimal(18,4) NOT NULL DEFAULT 0, LimitPrice decimal(18,4) NOT NULL DEFAULT 0, OldAmount decimal(24,4) NULL, ChangeFormula varchar(50) NULL,
    NewAmount decimal(24,4) NULL, PRIMARY KEY (AssortCode, DetailCode))
GO
CREATE TABLE dbo.PriceManualAppend (id int NOT NULL PRIMARY KEY, item nvarchar(20) NULL, GzAndAdvance decimal(18,4) NULL, Cj decimal(18,4) NULL)
GO
CREATE TABLE dbo.PriceManualArea (ID int NOT NULL PRIMARY KEY, AreaName varchar(20) NULL, AreaQuotiety float NULL)
GO
-- The areas a labour's 地区类别 picks (PriceManual.ManualAreaDic; new labour gets 1), with a plain coefficient.
INSERT dbo.PriceManualArea (ID, AreaName, AreaQuotiety) VALUES (1, '一类地区', 1), (2, '二类地区', 1), (3, '三类地区', 1), (4, '四类地区', 1), (5, '五类地区', 1)
GO
CREATE TABLE dbo.PriceManualAuxiliary (id int NOT NULL PRIMARY KEY, item varchar(20) NULL, Hinge float NULL, WaterAndRiver float NULL)
GO
CREATE TABLE dbo.PriceManualBase (ID int NOT NULL PRIMARY KEY, GljCode varchar(20) NULL, Name varchar(20) NULL, Unit varchar(20) NULL,
    Hinge float NULL, WaterAndRiver float NULL)
GO
CREATE TABLE dbo.PriceManualOther (id int NOT NULL PRIMARY KEY, name varchar(20) NULL, value float NULL)
GO
CREATE TABLE dbo.PriceManualCal (TreeID int IDENTITY(1,1) NOT NULL, TreeCode nvarchar(50) NULL, GljCode nvarchar(20) NULL, UserCode nvarchar(50) NULL,
    Name nvarchar(150) NULL, Unit nvarchar(20) NULL, Formula nvarchar(100) NULL, CalBase nvarchar(100) NULL, Price decimal(18,4) NULL,
    IsPrice bit NULL, Memo nvarchar(250) NULL)
GO
CREATE TABLE dbo.PriceMaterialFSD (KEY_D varchar(15) NOT NULL PRIMARY KEY, Numb decimal(18,4) NULL)
GO
CREATE TABLE dbo.PriceMaterialFSDDetail (MachineCode varchar(20) NOT NULL, Unit varchar(20) NULL, Amount decimal(18,3) NULL,
    Capablity decimal(18,3) NULL, FSDType varchar(2) NOT NULL, SmallType varchar(10) NULL)
GO
CREATE TABLE dbo.PriceTime (GljID int IDENTITY(1,1) NOT NULL, SmallOrderID int NULL, Code varchar(50) NULL, Name varchar(50) NULL,
    GGName varchar(200) NULL, GGNumeric varchar(200) NULL, Unit varchar(50) NULL, Price decimal(18,2) NULL, AdjustNum decimal(18,4) NULL,
    TimePrice decimal(18,2) NULL, Amount decimal(18,2) NULL, GljSort int NULL, Memo varchar(200) NULL)
GO
CREATE TABLE dbo.PriceType (PriceType int NOT NULL, TypeName varchar(50) NULL, Sort int NULL, SmallOrder int NULL)
GO
CREATE TABLE dbo.ProjPrice (PriceID int IDENTITY(1,1) NOT NULL, PriceCode varchar(20) NULL, Name varchar(200) NULL, Unit varchar(50) NULL,
    Price decimal(25,4) NOT NULL DEFAULT 0, FeeSortID int NULL, ConstructPlan varchar(500) NULL, UserName varchar(50) NULL, SmallOrder int NULL)
GO
CREATE TABLE dbo.ProjRation (RationID int IDENTITY(1,1) NOT NULL, RationCode varchar(50) NULL, Name varchar(200) NULL, Spell varchar(200) NULL,
    Unit varchar(50) NULL, ManualNum decimal(18,2) NULL, MaterialNum decimal(18,2) NULL, MachineNum decimal(18,2) NULL,
    RationSumFee decimal(25,4) NOT NULL DEFAULT 0, Sort int NULL, Memo varchar(100) NULL, SubPrice bit NOT NULL DEFAULT 0, UserName varchar(50) NULL)
GO
-- A ration can belong to several prices; its formula and amount are per price.
CREATE TABLE dbo.ProjPriceAndRation (PriceID int NOT NULL, RationID int NOT NULL, ChangeFormula varchar(100) NULL, Amount decimal(18,4) NULL,
    PRIMARY KEY (PriceID, RationID))
GO
-- Symbol 4 marks a deleted line kept for the delete log; the *Log columns hold the line as first inserted.
CREATE TABLE dbo.ProjRationDetail (GljID int IDENTITY(1,1) NOT NULL, RationID int NOT NULL, SmallOrder int NULL, GljCode varchar(20) NULL,
    Unit varchar(20) NULL, Price decimal(18,4) NULL, LimitPrice decimal(18,4) NULL, OldAmount decimal(24,4) NULL, ChangeFormula varchar(100) NULL,
    NewAmount decimal(24,4) NULL, FeeRate decimal(18,4) NULL, Team varchar(20) NULL, CalState bit NULL, Memo varchar(100) NULL, GljSort int NULL,
    Symbol int NOT NULL DEFAULT 0, GljCodeLog varchar(20) NULL, UnitLog varchar(20) NULL, ChangeFormulaLog varchar(100) NULL,
    NewAmountLog decimal(24,4) NULL, GljSortLog int NULL)
GO
CREATE TABLE dbo.ProjPriceDetail (GljId int IDENTITY(1,1) NOT NULL, PriceID int NOT NULL, GljCode varchar(20) NULL, Unit varchar(20) NULL,
    Price decimal(18,4) NULL, LimitPrice decimal(18,4) NULL, Amount decimal(24,4) NULL, GljSort int NULL, SmallOrder int NULL)
GO
CREATE TABLE dbo.ProjPriceFee (PriceId int NOT NULL, FeeTreeId int NOT NULL, FeeSum decimal(25,4) NULL)
GO
CREATE TABLE dbo.ProjSemiPrice (PriceCode varchar(20) NOT NULL PRIMARY KEY, Name nvarchar(200) NULL, Spell varchar(200) NULL, Unit nvarchar(50) NULL,
    Price decimal(25,4) NOT NULL DEFAULT 0, LimitPrice decimal(25,4) NOT NULL DEFAULT 0, FeeSortID int NULL, ConstructPlan nvarchar(500) NULL,
    ManualNum decimal(18,2) NULL, MaterialNum decimal(18,2) NULL, MachineNum decimal(18,2) NULL, Memo nvarchar(100) NULL,
    Amount decimal(18,4) NOT NULL DEFAULT 0)
GO
CREATE TABLE dbo.ProjSemiRation (RationID int IDENTITY(1,1) NOT NULL, PriceCode varchar(20) NOT NULL, RationCode nvarchar(50) NULL,
    Name nvarchar(200) NULL, Unit nvarchar(50) NULL, ChangeFormula nvarchar(100) NULL, Amount decimal(18,4) NULL, ManualNum decimal(18,2) NULL,
    MaterialNum decimal(18,2) NULL, MachineNum decimal(18,2) NULL, Memo nvarchar(100) NULL)
GO
CREATE TABLE dbo.ProjSemiRationDetail (GljID int IDENTITY(1,1) NOT NULL, RationID int NOT NULL, SmallOrder int NULL, GljCode varchar(20) NULL,
    Unit varchar(20) NULL, Price decimal(18,4) NULL, LimitPrice decimal(18,4) NULL, OldAmount decimal(24,4) NULL, ChangeFormula varchar(100) NULL,
    NewAmount decimal(24,4) NULL, Team varchar(20) NULL, CalState bit NULL, Memo varchar(100) NULL, GljSort int NULL,
    Symbol int NOT NULL DEFAULT 0, GljCodeLog varchar(20) NULL)
GO
CREATE TABLE dbo.ProjTableSort (SortID int IDENTITY(1,1) NOT NULL, UserName varchar(50) NOT NULL DEFAULT '', SmallOrder int NULL,
    SortCode varchar(50) NULL, SortName varchar(120) NULL, SortTotalProce decimal(18,2) NOT NULL DEFAULT 0, IsFixture bit NOT NULL DEFAULT 0,
    SortFixtureTotal decimal(18,2) NOT NULL DEFAULT 0, IsDrive bit NOT NULL DEFAULT 0, SortDriveTotal decimal(18,2) NOT NULL DEFAULT 0,
    IsOther bit NOT NULL DEFAULT 0, SortOtherTotal decimal(18,2) NOT NULL DEFAULT 0, IsTypeName bit NOT NULL DEFAULT 0, SortType int NOT NULL DEFAULT 0,
    RowBegin int NOT NULL DEFAULT -1, RowEnd int NOT NULL DEFAULT -1, ColCode int NOT NULL DEFAULT -1, ColName int NOT NULL DEFAULT -1,
    ColUnit int NOT NULL DEFAULT -1, ColAmount int NOT NULL DEFAULT -1, ColPrice int NOT NULL DEFAULT -1, ColSum int NOT NULL DEFAULT -1,
    ColMemo int NOT NULL DEFAULT -1, WorkSheet image NULL)
GO
-- The bill of quantities of one ProjTableSort; TreeCode has four characters per level.
CREATE TABLE dbo.ProjTable (TreeID int IDENTITY(1,1) NOT NULL, SortID int NOT NULL, TreeCode varchar(50) NULL, Code varchar(50) NULL,
    ItemCode varchar(500) NULL, Name varchar(500) NULL, Unit varchar(50) NULL, TypeName varchar(50) NULL, Amount decimal(18,4) NULL,
    FixturePrice decimal(19,2) NULL, DrivePrice decimal(19,2) NULL, OtherPrice decimal(19,2) NULL, Price decimal(19,2) NULL,
    FixtureTotal decimal(25,2) NULL, DriveTotal decimal(19,2) NULL, OtherTotal decimal(19,2) NULL, Total decimal(25,2) NULL, Memo varchar(500) NULL,
    Contract bit NULL, PriceID int NULL, Sort varchar(50) NULL, IsSum bit NULL, MainTechCode varchar(500) NULL)
GO
CREATE TABLE dbo.XMLFeeMatch (trueName varchar(100) NULL, FixCol varchar(50) NULL)
GO
CREATE TABLE dbo.XMLBQItem (UnitProjectID int NULL, BQItemID int NULL, treecode varchar(50) NULL, code varchar(50) NULL, name varchar(500) NULL,
    Feature varchar(500) NULL, unit varchar(50) NULL, Quantity decimal(18,4) NULL, rate decimal(19,2) NULL, total decimal(25,2) NULL,
    ZYJSTKBM varchar(500) NULL, Remark varchar(500) NULL, IsPriceCeiling bit NULL, TopUnitPrice decimal(19,2) NULL, Sequence int NULL,
    LaborRate decimal(18,4) NULL, MaterialRate decimal(18,4) NULL, MachineRate decimal(18,4) NULL, OtherRate decimal(18,4) NULL,
    SiteRate decimal(18,4) NULL, IndirectRate decimal(18,4) NULL, ProfitRate decimal(18,4) NULL, TaxRate decimal(18,4) NULL, FixtrueRate decimal(18,4) NULL)
GO
CREATE TABLE dbo.XMLNormsItem (UnitProjectID int NULL, Priceid int NULL, RationID int NULL, treeid int NULL, NormItemID int NULL,
    Code varchar(50) NULL, Name varchar(200) NULL, Unit varchar(50) NULL, Quantity decimal(18,4) NULL, Rate decimal(19,2) NULL, Total decimal(25,2) NULL,
    Remark varchar(500) NULL, StandardCode varchar(50) NULL, NormLibrary varchar(100) NULL, FeeFileID int NULL, Sequence int NULL,
    LaborRate decimal(18,4) NULL, MaterialRate decimal(18,4) NULL, MachineRate decimal(18,4) NULL, OtherRate decimal(18,4) NULL,
    SiteRate decimal(18,4) NULL, IndirectRate decimal(18,4) NULL, ProfitRate decimal(18,4) NULL, TaxRate decimal(18,4) NULL, FixtrueRate decimal(18,4) NULL)
GO

-- Functions called from the classes' text commands. The spelling (pinyin initials) is not computed: empty text.
CREATE FUNCTION dbo.fun_getspell (@name nvarchar(200)) RETURNS varchar(200) AS BEGIN RETURN '' END
GO
CREATE FUNCTION dbo.FUN_GetIsNode (@SortId int, @TreeCode varchar(50)) RETURNS bit AS
BEGIN
    IF EXISTS (SELECT * FROM dbo.ProjTable WHERE SortID = @SortId AND LEN(TreeCode) > LEN(@TreeCode) AND LEFT(TreeCode, LEN(@TreeCode)) = @TreeCode) RETURN 1
    RETURN 0
END
GO
CREATE FUNCTION dbo.FUN_PriceIsPercent (@PriceID int) RETURNS bit AS
BEGIN
    IF EXISTS (SELECT * FROM dbo.ProjPrice WHERE PriceID = @PriceID AND Unit = '%') RETURN 1
    RETURN 0
END
GO

-- Prices of labour, materials, machines, mixes and semi-products by code. G in the procedures below is this union.
CREATE PROCEDURE dbo.PR_GetPrice @CODE varchar(20), @UNIT varchar(20) AS
SELECT CAST(ISNULL((SELECT TOP 1 Price FROM (SELECT ManualCode AS Code, Price FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Price FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Price FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Price FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Price FROM dbo.ProjSemiPrice) G WHERE Code = @CODE), 0) AS decimal(18,4))
GO
CREATE PROCEDURE dbo.PR_GetLimitPrice @CODE varchar(20), @UNIT varchar(20) AS
SELECT CAST(ISNULL((SELECT TOP 1 LimitPrice FROM (SELECT ManualCode AS Code, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, LimitPrice FROM dbo.ProjSemiPrice) G WHERE Code = @CODE), 0) AS decimal(18,4))
GO

-- ItemUser: users of this project; each change is mirrored into master..TalreliaDetail.
CREATE PROCEDURE dbo.PR_ItemUser_SelectAll @Master int AS
SELECT UserName, Ability FROM dbo.ItemUser WHERE Ability <> @Master ORDER BY UserName
GO
CREATE PROCEDURE dbo.PR_ItemUser_SelectAllAdd AS
SELECT UserName FROM WATERCOSTFOUNDATION.dbo.SoftUser WHERE UserName NOT IN (SELECT UserName FROM dbo.ItemUser) ORDER BY UserName
GO
CREATE PROCEDURE dbo.PR_ItemUser_Insert @UserName varchar(50), @Ability int AS
INSERT dbo.ItemUser (UserName, Ability) VALUES (@UserName, @Ability)
DELETE master.dbo.TalreliaDetail WHERE ItemDBName = DB_NAME() AND UserName = @UserName
INSERT master.dbo.TalreliaDetail (ItemDBName, UserName, Ability) VALUES (DB_NAME(), @UserName, @Ability)
GO
CREATE PROCEDURE dbo.PR_ItemUser_Update @UserName varchar(50), @Ability int AS
UPDATE dbo.ItemUser SET Ability = @Ability WHERE UserName = @UserName
UPDATE master.dbo.TalreliaDetail SET Ability = @Ability WHERE ItemDBName = DB_NAME() AND UserName = @UserName
GO
CREATE PROCEDURE dbo.PR_ItemUser_Delete @UserName varchar(50) AS
DELETE dbo.ItemUser WHERE UserName = @UserName
DELETE master.dbo.TalreliaDetail WHERE ItemDBName = DB_NAME() AND UserName = @UserName
GO

-- ItemFetchFeeSort (FeeSortID, FeeSort, CalFormula, ManualNum, MaterialNum, MachineNum, FetchFeeSortType) and its ItemFetchFee tree.
CREATE PROCEDURE dbo.PR_ItemFetchFeeSort_SelectAll AS
SELECT FeeSortID, FeeSort, CalFormula, ManualNum, MaterialNum, MachineNum, FetchFeeSortType FROM dbo.ItemFetchFeeSort ORDER BY FeeSortID
GO
CREATE PROCEDURE dbo.PR_ItemFetchFeeSort_GetFormula @FeeSortID int AS
SELECT ISNULL((SELECT CalFormula FROM dbo.ItemFetchFeeSort WHERE FeeSortID = @FeeSortID), '')
GO
CREATE PROCEDURE dbo.PR_ItemFetchFeeSort_Insert @FeeSortID int OUTPUT, @FeeSort varchar(50), @CalFormula varchar(200), @ManualNum decimal(18,4),
    @MaterialNum decimal(18,4), @MachineNum decimal(18,4), @FetchFeeSortType int AS
INSERT dbo.ItemFetchFeeSort (FeeSort, CalFormula, ManualNum, MaterialNum, MachineNum, FetchFeeSortType)
VALUES (@FeeSort, @CalFormula, @ManualNum, @MaterialNum, @MachineNum, @FetchFeeSortType)
SET @FeeSortID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_ItemFetchFeeSort_Update @FeeSortID int, @FeeSort varchar(50), @CalFormula varchar(200), @ManualNum decimal(18,4),
    @MaterialNum decimal(18,4), @MachineNum decimal(18,4), @FetchFeeSortType int AS
UPDATE dbo.ItemFetchFeeSort SET FeeSort = @FeeSort, CalFormula = @CalFormula, ManualNum = @ManualNum, MaterialNum = @MaterialNum,
    MachineNum = @MachineNum, FetchFeeSortType = @FetchFeeSortType WHERE FeeSortID = @FeeSortID
GO
CREATE PROCEDURE dbo.PR_ItemFetchFeeSort_Delete @FeeSortID int AS
DELETE dbo.ItemFetchFeeSort WHERE FeeSortID = @FeeSortID
DELETE dbo.ItemFetchFee WHERE FeeSortID = @FeeSortID
GO
CREATE PROCEDURE dbo.PR_ItemFetchFee_SelectAllWFeeSortIDLogic @FeeSortID int AS
SELECT TreeID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow FROM dbo.ItemFetchFee WHERE FeeSortID = @FeeSortID ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_ItemFetchFee_GetMaxLevel @FeeSortID int AS
SELECT MAX(LEN(TreeCode)) / 4 FROM dbo.ItemFetchFee WHERE FeeSortID = @FeeSortID
GO
CREATE PROCEDURE dbo.PR_ItemFetchFee_Insert @FeeSortID int, @TreeCode varchar(100), @UserCode varchar(50), @Name varchar(50), @Unit varchar(20),
    @CalBase varchar(200), @Fee decimal(18,4), @IsShow bit, @TreeID int OUTPUT AS
INSERT dbo.ItemFetchFee (FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow) VALUES (@FeeSortID, @TreeCode, @UserCode, @Name, @Unit, @CalBase, @Fee, @IsShow)
SET @TreeID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_ItemFetchFee_Update @TreeID int, @TreeCode varchar(100), @UserCode varchar(50), @Name varchar(50), @Unit varchar(20),
    @CalBase varchar(200), @Fee decimal(18,4), @IsShow bit AS
UPDATE dbo.ItemFetchFee SET TreeCode = @TreeCode, UserCode = @UserCode, Name = @Name, Unit = @Unit, CalBase = @CalBase, Fee = @Fee, IsShow = @IsShow
WHERE TreeID = @TreeID
GO
CREATE PROCEDURE dbo.PR_ItemFetchFee_Delete @TreeID int AS
DELETE dbo.ItemFetchFee WHERE TreeID = @TreeID
GO
-- Copies the selected category's details (matched by name) to the other categories of its type.
CREATE PROCEDURE dbo.MATCH_ITEMFETCHFEE @SelectFeeSortID int, @FeeSortType int AS
UPDATE B SET B.UserCode = A.UserCode, B.Unit = A.Unit, B.CalBase = A.CalBase, B.Fee = A.Fee, B.IsShow = A.IsShow
FROM dbo.ItemFetchFee A, dbo.ItemFetchFee B, dbo.ItemFetchFeeSort S
WHERE A.FeeSortID = @SelectFeeSortID AND B.FeeSortID = S.FeeSortID AND S.FetchFeeSortType = @FeeSortType
    AND S.FeeSortID <> @SelectFeeSortID AND A.Name = B.Name
GO
-- One row per category (FeeSortID, code, name, type), then one column per fee name holding its rate.
CREATE PROCEDURE dbo.PR_FetchFee_Match_SHOW AS
DECLARE @sql varchar(8000), @n varchar(50)
SET @sql = 'SELECT S.FeeSortID, CAST(S.FeeSortID AS varchar(20)) AS Code, S.FeeSort AS Name, S.FetchFeeSortType'
DECLARE c CURSOR FOR SELECT DISTINCT Name FROM dbo.ItemFetchFee WHERE Unit = '%' ORDER BY Name
OPEN c
FETCH NEXT FROM c INTO @n
WHILE @@FETCH_STATUS = 0
BEGIN
    SET @sql = @sql + ', (SELECT MAX(Fee) FROM dbo.ItemFetchFee F WHERE F.FeeSortID = S.FeeSortID AND F.Name = ''' + REPLACE(@n, '''', '''''') + ''') AS [' + @n + ']'
    FETCH NEXT FROM c INTO @n
END
CLOSE c
DEALLOCATE c
EXEC (@sql + ' FROM dbo.ItemFetchFeeSort S ORDER BY S.FeeSortID')
GO

-- AppendRation (AppendRationCode, Name, Spell, Unit) and its details.
CREATE PROCEDURE dbo.PR_AppendRation_SelectAll AS
SELECT AppendRationCode, Name, Spell, Unit FROM dbo.AppendRation ORDER BY AppendRationCode
GO
CREATE PROCEDURE dbo.PR_AppendRation_Insert @AppendRationCode varchar(20), @Name varchar(200), @Unit varchar(40) AS
INSERT dbo.AppendRation (AppendRationCode, Name, Spell, Unit) VALUES (@AppendRationCode, @Name, dbo.fun_getspell(@Name), @Unit)
GO
CREATE PROCEDURE dbo.PR_AppendRation_Update @AppendRationCode varchar(20), @Name varchar(200), @Unit varchar(40), @AppendRationCodeOld varchar(20) AS
UPDATE dbo.AppendRation SET AppendRationCode = @AppendRationCode, Name = @Name, Spell = dbo.fun_getspell(@Name), Unit = @Unit
WHERE AppendRationCode = @AppendRationCodeOld
IF @AppendRationCode <> @AppendRationCodeOld
    UPDATE dbo.AppendRationDetail SET AppendRationCode = @AppendRationCode WHERE AppendRationCode = @AppendRationCodeOld
GO
CREATE PROCEDURE dbo.PR_AppendRation_Delete @AppendRationCode varchar(20) AS
DELETE dbo.AppendRation WHERE AppendRationCode = @AppendRationCode
DELETE dbo.AppendRationDetail WHERE AppendRationCode = @AppendRationCode
GO
CREATE PROCEDURE dbo.PR_AppendRationDetail_SelectAllWAppendRationCodeLogic @AppendRationCode varchar(20) AS
SELECT D.GljId, D.AppendRationCode, D.DetailCode, G.Name, D.Unit, D.Amount, D.GljType
FROM dbo.AppendRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.DetailCode
WHERE D.AppendRationCode = @AppendRationCode ORDER BY D.GljId
GO
CREATE PROCEDURE dbo.PR_AppendRationDetail_Insert @AppendRationCode varchar(20), @DetailCode varchar(20), @Unit varchar(20), @Amount decimal(18,4),
    @GljType int, @GljID int OUTPUT AS
INSERT dbo.AppendRationDetail (AppendRationCode, DetailCode, Unit, Amount, GljType) VALUES (@AppendRationCode, @DetailCode, @Unit, @Amount, @GljType)
SET @GljID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_AppendRationDetail_Update @GljID int, @Unit varchar(20), @Amount decimal(18,4), @GljType int AS
UPDATE dbo.AppendRationDetail SET Unit = @Unit, Amount = @Amount, GljType = @GljType WHERE GljId = @GljID
GO
CREATE PROCEDURE dbo.PR_AppendRationDetail_Replace @GljId int, @DetailCode varchar(20), @Unit varchar(20), @GljType int AS
UPDATE dbo.AppendRationDetail SET DetailCode = @DetailCode, Unit = @Unit, GljType = @GljType WHERE GljId = @GljId
GO
CREATE PROCEDURE dbo.PR_AppendRationDetail_Delete @GljID int AS
DELETE dbo.AppendRationDetail WHERE GljId = @GljID
GO

-- PriceManual (AllowDelete, ManualCode, Name, Spell, AreaKind, EngineeType, Grade, Unit, Price, LimitPrice, Memo, Amount).
CREATE PROCEDURE dbo.PR_PriceManual_SelectAll AS
SELECT AllowDelete, ManualCode, Name, Spell, AreaKind, EngineeType, Grade, Unit, Price, LimitPrice, Memo, Amount FROM dbo.PriceManual ORDER BY ManualCode
GO
CREATE PROCEDURE dbo.PR_PriceManual_Insert @ManualCode varchar(20), @Name varchar(100), @Unit varchar(20), @grade int, @areakind int,
    @engineetype int, @Price decimal(18,4), @limitPrice decimal(18,4), @Memo varchar(200) AS
INSERT dbo.PriceManual (AllowDelete, ManualCode, Name, Spell, AreaKind, EngineeType, Grade, Unit, Price, LimitPrice, Memo)
VALUES (1, @ManualCode, @Name, dbo.fun_getspell(@Name), @areakind, @engineetype, @grade, @Unit, @Price, @limitPrice, @Memo)
GO
CREATE PROCEDURE dbo.PR_PriceManual_Update @ManualCode varchar(20), @Name varchar(100), @Unit varchar(20), @grade int, @areakind int,
    @engineetype int, @Price decimal(18,4), @limitPrice decimal(18,4), @Memo varchar(200), @ManualCodeOld varchar(20) AS
UPDATE dbo.PriceManual SET ManualCode = @ManualCode, Name = @Name, Spell = dbo.fun_getspell(@Name), Unit = @Unit, Grade = @grade, AreaKind = @areakind,
    EngineeType = @engineetype, Price = @Price, LimitPrice = @limitPrice, Memo = @Memo WHERE ManualCode = @ManualCodeOld
GO
CREATE PROCEDURE dbo.PR_PriceManual_Delete @ManualCode varchar(20) AS
DELETE dbo.PriceManual WHERE ManualCode = @ManualCode AND AllowDelete = 1
GO

-- Manual-price computation tables (rows come with the project; only updates are made).
CREATE PROCEDURE dbo.Gs_Manual_Other_Select AS
SELECT id, name, value FROM dbo.PriceManualOther ORDER BY id
GO
CREATE PROCEDURE dbo.Gs_Manual_Other_Update @id int, @name varchar(20), @value float AS
UPDATE dbo.PriceManualOther SET name = @name, value = @value WHERE id = @id
GO
CREATE PROCEDURE dbo.Gs_Manual_Base_select AS
SELECT ID, GljCode, Name, Unit, Hinge, WaterAndRiver FROM dbo.PriceManualBase ORDER BY ID
GO
CREATE PROCEDURE dbo.Gs_Manual_Base_Update @id int, @GljCode varchar(20), @name varchar(20), @unit varchar(20), @hinge float, @WaterAndRiver float AS
UPDATE dbo.PriceManualBase SET GljCode = @GljCode, Name = @name, Unit = @unit, Hinge = @hinge, WaterAndRiver = @WaterAndRiver WHERE ID = @id
GO
CREATE PROCEDURE dbo.GS_Manual_Auxiliary_Select AS
SELECT id, item, Hinge, WaterAndRiver FROM dbo.PriceManualAuxiliary ORDER BY id
GO
CREATE PROCEDURE dbo.Gs_Manual_Auxiliary_Update @id int, @item varchar(20), @Hinge float, @WaterAndRiver float AS
UPDATE dbo.PriceManualAuxiliary SET item = @item, Hinge = @Hinge, WaterAndRiver = @WaterAndRiver WHERE id = @id
GO
CREATE PROCEDURE dbo.Gs_Manual_Area_select AS
SELECT ID, AreaName, AreaQuotiety FROM dbo.PriceManualArea ORDER BY ID
GO
CREATE PROCEDURE dbo.Gs_Manual_Area_Update @id int, @AreaName varchar(20), @AreaQuotiety float AS
UPDATE dbo.PriceManualArea SET AreaName = @AreaName, AreaQuotiety = @AreaQuotiety WHERE ID = @id
GO
CREATE PROCEDURE dbo.Gs_Manual_Append_select AS
SELECT id, item, GzAndAdvance, Cj FROM dbo.PriceManualAppend ORDER BY id
GO
CREATE PROCEDURE dbo.Gs_Manual_Append_Update @id int, @item nvarchar(20), @GzAndAdvance decimal(18,4), @Cj decimal(18,4) AS
UPDATE dbo.PriceManualAppend SET item = @item, GzAndAdvance = @GzAndAdvance, Cj = @Cj WHERE id = @id
GO
-- The constants of one labour grade, engineering type (1 hinge, else water and river works) and area, as name/value rows.
CREATE PROCEDURE dbo.PR_MANUAL_CONST_Get @Grade int, @EngineeType int, @AreaCode int AS
SELECT name, value FROM dbo.PriceManualOther
UNION ALL SELECT AreaName, AreaQuotiety FROM dbo.PriceManualArea WHERE ID = @AreaCode
UNION ALL SELECT Name, CASE @EngineeType WHEN 1 THEN Hinge ELSE WaterAndRiver END FROM dbo.PriceManualBase WHERE ID = @Grade
UNION ALL SELECT item, CASE @EngineeType WHEN 1 THEN Hinge ELSE WaterAndRiver END FROM dbo.PriceManualAuxiliary
UNION ALL SELECT item, CASE @EngineeType WHEN 1 THEN GzAndAdvance ELSE Cj END FROM dbo.PriceManualAppend
GO
-- PriceManualCal (TreeID, TreeCode, GljCode, UserCode, Name, Unit, Formula, CalBase, Price, IsPrice, Memo): the hand computation of one price.
CREATE PROCEDURE dbo.GS_ManualCal_Select @gljcode nvarchar(50) AS
SELECT TreeID, TreeCode, GljCode, UserCode, Name, Unit, Formula, CalBase, Price, IsPrice, Memo FROM dbo.PriceManualCal WHERE GljCode = @gljcode ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_ManualCal_GetMaxLevel @gljcode nvarchar(50) AS
SELECT MAX(LEN(TreeCode)) / 4 FROM dbo.PriceManualCal WHERE GljCode = @gljcode
GO
CREATE PROCEDURE dbo.GS_ManualCal_Insert @TreeID int OUTPUT, @GLjCode nvarchar(20), @TreeCode nvarchar(50), @UserCode nvarchar(50), @Name nvarchar(150),
    @Unit nvarchar(20), @Formula nvarchar(100), @Price decimal(18,4), @IsPrice bit, @Memo nvarchar(250) AS
INSERT dbo.PriceManualCal (TreeCode, GljCode, UserCode, Name, Unit, Formula, CalBase, Price, IsPrice, Memo)
VALUES (@TreeCode, @GLjCode, @UserCode, @Name, @Unit, @Formula, '', @Price, @IsPrice, @Memo)
SET @TreeID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.GS_ManualCal_Update @TreeID int, @calbase nvarchar(100), @TreeCode nvarchar(50), @UserCode nvarchar(50), @Name nvarchar(150),
    @Unit nvarchar(20), @Formula nvarchar(100), @Price decimal(18,4), @IsPrice bit, @Memo nvarchar(250) AS
UPDATE dbo.PriceManualCal SET CalBase = @calbase, TreeCode = @TreeCode, UserCode = @UserCode, Name = @Name, Unit = @Unit, Formula = @Formula,
    Price = @Price, IsPrice = @IsPrice, Memo = @Memo WHERE TreeID = @TreeID
GO
CREATE PROCEDURE dbo.GS_ManualCal_Delete @treeid int AS
DELETE dbo.PriceManualCal WHERE TreeID = @treeid
GO

-- PriceMaterialCalFormula (ItemID, ItemName, Unit): each item is also a decimal column of PriceMaterial named after it.
CREATE PROCEDURE dbo.PR_PriceMaterialCalFormula_SelectAll AS
SELECT ItemID, ItemName, ISNULL(Unit, '') AS Unit FROM dbo.PriceMaterialCalFormula ORDER BY ItemID
GO
CREATE PROCEDURE dbo.PR_PriceMaterialCalFormula_Insert @ItemID int, @ItemName varchar(50), @Unit varchar(50) AS
INSERT dbo.PriceMaterialCalFormula (ItemID, ItemName, Unit) VALUES (@ItemID, @ItemName, @Unit)
EXEC ('ALTER TABLE dbo.PriceMaterial ADD [' + @ItemName + '] decimal(18,4) NOT NULL DEFAULT 0')
GO
CREATE PROCEDURE dbo.PR_PriceMaterialCalFormula_Update @ItemID int, @ItemName varchar(50), @Unit varchar(50), @ItemNameOld varchar(50) AS
UPDATE dbo.PriceMaterialCalFormula SET ItemID = @ItemID, ItemName = @ItemName, Unit = @Unit WHERE ItemName = @ItemNameOld
IF @ItemName <> @ItemNameOld
BEGIN
    DECLARE @col varchar(200)
    SET @col = 'PriceMaterial.[' + @ItemNameOld + ']'
    EXEC sp_rename @col, @ItemName, 'COLUMN'
END
GO
CREATE PROCEDURE dbo.PR_PriceMaterialCalFormula_Delete @ItemName varchar(50) AS
DELETE dbo.PriceMaterialCalFormula WHERE ItemName = @ItemName
EXEC ('ALTER TABLE dbo.PriceMaterial DROP COLUMN [' + @ItemName + ']')
GO

-- PriceMachineSort (TreeID, TreeCode, Name, ItemPriceNum).
CREATE PROCEDURE dbo.PR_PriceMachineSort_SelectAll AS
SELECT TreeID, TreeCode, Name, ItemPriceNum FROM dbo.PriceMachineSort ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_PriceMachineSort_Update @TreeID int, @ItemPriceNum decimal(18,4) AS
UPDATE dbo.PriceMachineSort SET ItemPriceNum = @ItemPriceNum WHERE TreeID = @TreeID
GO
-- PriceMachine (AllowDelete, TreeId, MachineCode, Name, GGName, GGNumberName, Spell, IsMainMaterial, Unit, Price, LimitPrice, OneTotol, TwoTotol,
-- ThreeTotol, OneTotolLimit, TwoTotolLimit, ThreeTotolLimit, PthirdFee, MachineType, MachineYear, Amount, Memo); the totals come from the compute.
CREATE PROCEDURE dbo.PR_PriceMachine_SelectAll AS
SELECT AllowDelete, TreeId, MachineCode, Name, GGName, GGNumberName, Spell, IsMainMaterial, Unit, Price, LimitPrice, OneTotol, TwoTotol, ThreeTotol,
    OneTotolLimit, TwoTotolLimit, ThreeTotolLimit, PthirdFee, MachineType, MachineYear, Amount, Memo FROM dbo.PriceMachine ORDER BY MachineCode
GO
-- Insert (@TreeId, @MachineCode, @Name, @GGName, @GGNumberName, @IsMainMaterial, @Unit, @Price, @LimitPrice, @PthirdFee, @MachineType, @MachineYear, @Memo).
CREATE PROCEDURE dbo.PR_PriceMachine_Insert @TreeId int, @MachineCode varchar(20), @Name varchar(100), @GGName varchar(100), @GGNumberName varchar(100),
    @IsMainMaterial bit, @Unit varchar(20), @Price decimal(18,4), @LimitPrice decimal(18,4), @PthirdFee decimal(18,4), @MachineType varchar(100),
    @MachineYear int, @Memo varchar(200) AS
INSERT dbo.PriceMachine (AllowDelete, TreeId, MachineCode, Name, GGName, GGNumberName, Spell, IsMainMaterial, Unit, Price, LimitPrice, PthirdFee,
    MachineType, MachineYear, Memo)
VALUES (1, @TreeId, @MachineCode, @Name, @GGName, @GGNumberName, dbo.fun_getspell(@Name), @IsMainMaterial, @Unit, @Price, @LimitPrice, @PthirdFee,
    @MachineType, @MachineYear, @Memo)
GO
-- Update: the Insert parameters and @MachineCodeOld; a new code is carried into PriceMachineDetail.
CREATE PROCEDURE dbo.PR_PriceMachine_Update @TreeId int, @MachineCode varchar(20), @Name varchar(100), @GGName varchar(100), @GGNumberName varchar(100),
    @IsMainMaterial bit, @Unit varchar(20), @Price decimal(18,4), @LimitPrice decimal(18,4), @PthirdFee decimal(18,4), @MachineType varchar(100),
    @MachineYear int, @Memo varchar(200), @MachineCodeOld varchar(20) AS
UPDATE dbo.PriceMachine SET TreeId = @TreeId, MachineCode = @MachineCode, Name = @Name, GGName = @GGName, GGNumberName = @GGNumberName,
    Spell = dbo.fun_getspell(@Name), IsMainMaterial = @IsMainMaterial, Unit = @Unit, Price = @Price, LimitPrice = @LimitPrice, PthirdFee = @PthirdFee,
    MachineType = @MachineType, MachineYear = @MachineYear, Memo = @Memo WHERE MachineCode = @MachineCodeOld
IF @MachineCode <> @MachineCodeOld
    UPDATE dbo.PriceMachineDetail SET MachineCode = @MachineCode WHERE MachineCode = @MachineCodeOld
GO
-- Delete (@MachineCode): the machine and its details.
CREATE PROCEDURE dbo.PR_PriceMachine_Delete @MachineCode varchar(20) AS
DELETE dbo.PriceMachine WHERE MachineCode = @MachineCode AND AllowDelete = 1
DELETE dbo.PriceMachineDetail WHERE MachineCode = @MachineCode AND MachineCode NOT IN (SELECT MachineCode FROM dbo.PriceMachine)
GO
-- PriceMachineDetail (MachineCode, DetailCode, Name, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, Type).
CREATE PROCEDURE dbo.PR_PriceMachineDetail_SelectAllWMachineCodeLogic @MachineCode varchar(20) AS
SELECT D.MachineCode, D.DetailCode, G.Name, D.Unit, D.Price, D.LimitPrice, D.OldAmount, D.ChangeFormula, D.NewAmount, D.Type
FROM dbo.PriceMachineDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.DetailCode
WHERE D.MachineCode = @MachineCode ORDER BY D.Type, D.DetailCode
GO
CREATE PROCEDURE dbo.PR_PriceMachineDetail_Insert @MachineCode varchar(20), @DetailCode varchar(20), @Unit varchar(20), @Price decimal(18,4),
    @LimitPrice decimal(18,4), @OldAmount decimal(24,4), @NewAmount decimal(24,4), @ChangeFormula varchar(50), @Type int AS
INSERT dbo.PriceMachineDetail (MachineCode, DetailCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, Type)
VALUES (@MachineCode, @DetailCode, @Unit, ISNULL(@Price, 0), ISNULL(@LimitPrice, 0), @OldAmount, @ChangeFormula, @NewAmount, @Type)
GO
CREATE PROCEDURE dbo.PR_PriceMachineDetail_Update @MachineCode varchar(20), @DetailCode varchar(20), @NewAmount decimal(24,4), @ChangeFormula varchar(50),
    @Type int AS
UPDATE dbo.PriceMachineDetail SET NewAmount = @NewAmount, ChangeFormula = @ChangeFormula, Type = @Type WHERE MachineCode = @MachineCode AND DetailCode = @DetailCode
GO
CREATE PROCEDURE dbo.PR_PriceMachineDetail_Delete @MachineCode varchar(20), @DetailCode varchar(20) AS
DELETE dbo.PriceMachineDetail WHERE MachineCode = @MachineCode AND DetailCode = @DetailCode
GO
-- A NULL @MachineCode replaces the code in every machine.
CREATE PROCEDURE dbo.PR_PriceMachineDetail_Replace @MachineCode varchar(20), @DetailCodeOld varchar(20), @DetailCodeNew varchar(20), @Unit varchar(20),
    @Type int AS
UPDATE dbo.PriceMachineDetail SET DetailCode = @DetailCodeNew, Unit = @Unit, Type = @Type,
    Price = ISNULL((SELECT TOP 1 Price FROM (SELECT ManualCode AS Code, Price FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Price FROM dbo.PriceMaterial
        UNION ALL SELECT MachineCode, Price FROM dbo.PriceMachine) G WHERE Code = @DetailCodeNew), 0),
    LimitPrice = ISNULL((SELECT TOP 1 LimitPrice FROM (SELECT ManualCode AS Code, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, LimitPrice FROM dbo.PriceMaterial
        UNION ALL SELECT MachineCode, LimitPrice FROM dbo.PriceMachine) G WHERE Code = @DetailCodeNew), 0)
WHERE DetailCode = @DetailCodeOld AND (@MachineCode IS NULL OR MachineCode = @MachineCode)
GO

-- PriceAssort (AssortCode, Name, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio, DiposeRatio, Spell, Unit, Price,
-- LimitPrice, Memo, ToPrinter, Amount): concrete and mortar mixes.
CREATE PROCEDURE dbo.PR_PriceAssort_SelectAll AS
SELECT AssortCode, Name, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio, DiposeRatio, Spell, Unit, Price, LimitPrice,
    Memo, ToPrinter, Amount FROM dbo.PriceAssort ORDER BY AssortCode
GO
CREATE PROCEDURE dbo.PR_PriceAssort_SelectAll_Used AS
SELECT AssortCode, Name, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio, DiposeRatio, Spell, Unit, Price, LimitPrice,
    Memo, ToPrinter, Amount FROM dbo.PriceAssort
WHERE AssortCode IN (SELECT DetailCode FROM dbo.AppendRationDetail UNION SELECT GljCode FROM dbo.ProjRationDetail WHERE Symbol <> 4
    UNION SELECT GljCode FROM dbo.ProjSemiRationDetail)
ORDER BY AssortCode
GO
CREATE PROCEDURE dbo.PR_PriceAssort_Insert @AssortCode varchar(20), @Name varchar(100), @EngineerDepart varchar(100), @ConcreteGrade varchar(100),
    @CementGrade varchar(100), @MixtureRatio varchar(100), @WaterCementRatio varchar(100), @DiposeRatio varchar(100), @Unit varchar(20),
    @Price decimal(18,4), @LimitPrice decimal(18,4), @Memo varchar(200), @ToPrinter bit AS
INSERT dbo.PriceAssort (AssortCode, Name, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio, DiposeRatio, Spell, Unit,
    Price, LimitPrice, Memo, ToPrinter)
VALUES (@AssortCode, @Name, @EngineerDepart, @ConcreteGrade, @CementGrade, @MixtureRatio, @WaterCementRatio, @DiposeRatio, dbo.fun_getspell(@Name),
    @Unit, @Price, @LimitPrice, @Memo, @ToPrinter)
GO
CREATE PROCEDURE dbo.PR_PriceAssort_Update @AssortCode varchar(20), @Name varchar(100), @EngineerDepart varchar(100), @ConcreteGrade varchar(100),
    @CementGrade varchar(100), @MixtureRatio varchar(100), @WaterCementRatio varchar(100), @DiposeRatio varchar(100), @Unit varchar(20),
    @Price decimal(18,4), @LimitPrice decimal(18,4), @Memo varchar(200), @ToPrinter bit, @AssortCodeOld varchar(20) AS
UPDATE dbo.PriceAssort SET AssortCode = @AssortCode, Name = @Name, EngineerDepart = @EngineerDepart, ConcreteGrade = @ConcreteGrade,
    CementGrade = @CementGrade, MixtureRatio = @MixtureRatio, WaterCementRatio = @WaterCementRatio, DiposeRatio = @DiposeRatio,
    Spell = dbo.fun_getspell(@Name), Unit = @Unit, Price = @Price, LimitPrice = @LimitPrice, Memo = @Memo, ToPrinter = @ToPrinter
WHERE AssortCode = @AssortCodeOld
IF @AssortCode <> @AssortCodeOld
    UPDATE dbo.PriceAssortDetail SET AssortCode = @AssortCode WHERE AssortCode = @AssortCodeOld
GO
CREATE PROCEDURE dbo.PR_PriceAssort_Delete @AssortCode varchar(20) AS
DELETE dbo.PriceAssort WHERE AssortCode = @AssortCode
DELETE dbo.PriceAssortDetail WHERE AssortCode = @AssortCode
GO
-- Copies mix @AssortCode of ration library @RationId from the foundation; an existing code fails with 2627, which the caller skips.
CREATE PROCEDURE dbo.PR_PriceAssort_ImportsRation @RationId int, @AssortCode varchar(20) AS
INSERT dbo.PriceAssort (AssortCode, Name, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio, DiposeRatio, Spell, Unit,
    Price, Memo, ToPrinter)
SELECT GljCode, Name, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio, DiposeRatio, dbo.fun_getspell(Name), Unit,
    ISNULL(Price, 0), Memo, 1 FROM WATERCOSTFOUNDATION.dbo.GljAssort WHERE RationSort = @RationId AND GljCode = @AssortCode
INSERT dbo.PriceAssortDetail (AssortCode, DetailCode, Unit, OldAmount, ChangeFormula, NewAmount)
SELECT AssortCode, DetailCode, Unit, Amount, '*1', Amount FROM WATERCOSTFOUNDATION.dbo.GljAssortDetail WHERE RationSort = @RationId AND AssortCode = @AssortCode
GO
-- PriceAssortDetail (AssortCode, DetailCode, Name, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount): the lines of one mix.
CREATE PROCEDURE dbo.PR_PriceAssortDetail_SelectAll @AssortCode varchar(20) AS
SELECT D.AssortCode, D.DetailCode, G.Name, D.Unit, D.Price, D.LimitPrice, D.OldAmount, D.ChangeFormula, D.NewAmount
FROM dbo.PriceAssortDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.DetailCode
WHERE D.AssortCode = @AssortCode ORDER BY D.DetailCode
GO
-- Insert (@AssortCode, @DetailCode, @Unit, @Price, @LimitPrice, @OldAmount, @ChangeFormula, @NewAmount).
CREATE PROCEDURE dbo.PR_PriceAssortDetail_Insert @AssortCode varchar(20), @DetailCode varchar(20), @Unit varchar(20), @Price decimal(18,4),
    @LimitPrice decimal(18,4), @OldAmount decimal(24,4), @ChangeFormula varchar(50), @NewAmount decimal(24,4) AS
INSERT dbo.PriceAssortDetail (AssortCode, DetailCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount)
VALUES (@AssortCode, @DetailCode, @Unit, ISNULL(@Price, 0), ISNULL(@LimitPrice, 0), @OldAmount, @ChangeFormula, @NewAmount)
GO
-- Update: the Insert parameters and @DetailCodeOld, so a line can also take another code (Replace).
CREATE PROCEDURE dbo.PR_PriceAssortDetail_Update @AssortCode varchar(20), @DetailCode varchar(20), @Unit varchar(20), @Price decimal(18,4),
    @LimitPrice decimal(18,4), @OldAmount decimal(24,4), @ChangeFormula varchar(50), @NewAmount decimal(24,4), @DetailCodeOld varchar(20) AS
UPDATE dbo.PriceAssortDetail SET DetailCode = @DetailCode, Unit = @Unit, Price = ISNULL(@Price, 0), LimitPrice = ISNULL(@LimitPrice, 0),
    OldAmount = @OldAmount, ChangeFormula = @ChangeFormula, NewAmount = @NewAmount
WHERE AssortCode = @AssortCode AND DetailCode = @DetailCodeOld
GO
-- Delete (@AssortCode, @DetailCode).
CREATE PROCEDURE dbo.PR_PriceAssortDetail_Delete @AssortCode varchar(20), @DetailCode varchar(20) AS
DELETE dbo.PriceAssortDetail WHERE AssortCode = @AssortCode AND DetailCode = @DetailCode
GO

-- PriceMaterialFSD: named parameters of the FSD computation; PriceMaterialFSDDetail: its machines per FSD type.
CREATE PROCEDURE dbo.PR_PriceMaterialFSD_Update @Key_D varchar(15), @Numb decimal(18,4) AS
UPDATE dbo.PriceMaterialFSD SET Numb = @Numb WHERE KEY_D = @Key_D
IF @@ROWCOUNT = 0 INSERT dbo.PriceMaterialFSD (KEY_D, Numb) VALUES (@Key_D, @Numb)
GO
-- (MachineCode, Name, Unit, Capablity, LimitPrice, Amount, AllPrice)
CREATE PROCEDURE dbo.PR_PriceMaterialFSDDEtail_Select @FSDType varchar(2), @SmallType varchar(10) AS
SELECT D.MachineCode, M.Name, D.Unit, D.Capablity, CAST(ISNULL(M.LimitPrice, 0) AS decimal(18,4)) AS LimitPrice, D.Amount,
    CAST(D.Amount * ISNULL(M.LimitPrice, 0) AS decimal(18,4)) AS AllPrice
FROM dbo.PriceMaterialFSDDetail D LEFT JOIN dbo.PriceMachine M ON M.MachineCode = D.MachineCode
WHERE D.FSDType = @FSDType AND ISNULL(D.SmallType, '') = ISNULL(@SmallType, '') ORDER BY D.MachineCode
GO
CREATE PROCEDURE dbo.PR_PriceMaterialFSDDEtail_Insert @MachineCode varchar(20), @Unit varchar(20), @Amount decimal(18,3), @Capablity decimal(18,3),
    @FSDType varchar(2), @SmallType varchar(10) AS
INSERT dbo.PriceMaterialFSDDetail (MachineCode, Unit, Amount, Capablity, FSDType, SmallType) VALUES (@MachineCode, @Unit, @Amount, @Capablity, @FSDType, @SmallType)
GO
CREATE PROCEDURE dbo.PR_PriceMaterialFSDDEtail_Update @MachineCode varchar(20), @Unit varchar(20), @Amount decimal(18,3), @Capablity decimal(18,3),
    @FSDType varchar(2) AS
UPDATE dbo.PriceMaterialFSDDetail SET Unit = @Unit, Amount = @Amount, Capablity = @Capablity WHERE MachineCode = @MachineCode AND FSDType = @FSDType
GO
CREATE PROCEDURE dbo.PR_PriceMaterialFSDDEtail_Delete @MachineCode varchar(20), @FSDType varchar(2) AS
DELETE dbo.PriceMaterialFSDDetail WHERE MachineCode = @MachineCode AND FSDType = @FSDType
GO

-- PriceTime: day-work prices. The pick lists are (代号, 名称, 规格名称, 规格型号, 单位, 预算单价, Spell) of labour, materials and machines.
CREATE PROCEDURE dbo.PR_PriceTime_SelectGlj AS
SELECT ManualCode AS 代号, Name AS 名称, Name AS 规格名称, CAST('' AS varchar(100)) AS 规格型号, Unit AS 单位, Price AS 预算单价, Spell FROM dbo.PriceManual
UNION ALL SELECT MaterialCode, Name, NameNew, NameSort, Unit, Price, Spell FROM dbo.PriceMaterial
UNION ALL SELECT MachineCode, Name, GGName, GGNumberName, Unit, Price, Spell FROM dbo.PriceMachine
ORDER BY 1
GO
CREATE PROCEDURE dbo.PR_PriceTime_SelectUsedGlj AS
SELECT ManualCode AS 代号, Name AS 名称, Name AS 规格名称, CAST('' AS varchar(100)) AS 规格型号, Unit AS 单位, Price AS 预算单价, Spell FROM dbo.PriceManual
    WHERE ManualCode IN (SELECT GljCode FROM dbo.ProjRationDetail WHERE Symbol <> 4 UNION SELECT GljCode FROM dbo.ProjSemiRationDetail)
UNION ALL SELECT MaterialCode, Name, NameNew, NameSort, Unit, Price, Spell FROM dbo.PriceMaterial
    WHERE MaterialCode IN (SELECT GljCode FROM dbo.ProjRationDetail WHERE Symbol <> 4 UNION SELECT GljCode FROM dbo.ProjSemiRationDetail)
UNION ALL SELECT MachineCode, Name, GGName, GGNumberName, Unit, Price, Spell FROM dbo.PriceMachine
    WHERE MachineCode IN (SELECT GljCode FROM dbo.ProjRationDetail WHERE Symbol <> 4 UNION SELECT GljCode FROM dbo.ProjSemiRationDetail)
ORDER BY 1
GO
CREATE PROCEDURE dbo.PR_PriceTime_Insert @GljSort int, @SmallOrderID int, @Code varchar(50), @Name varchar(50), @GGName varchar(200),
    @GGNumeric varchar(200), @Memo varchar(200), @Unit varchar(50), @Price decimal(18,2), @TimePrice decimal(18,2), @Amount decimal(18,2),
    @AdjustNum decimal(18,4), @GljID int OUTPUT AS
INSERT dbo.PriceTime (SmallOrderID, Code, Name, GGName, GGNumeric, Unit, Price, AdjustNum, TimePrice, Amount, GljSort, Memo)
VALUES (@SmallOrderID, @Code, @Name, @GGName, @GGNumeric, @Unit, @Price, @AdjustNum, @TimePrice, @Amount, @GljSort, @Memo)
SET @GljID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_PriceTime_Update @GljID int, @GljSort int, @SmallOrderID int, @Code varchar(50), @Memo varchar(200), @GGName varchar(200),
    @GGNumeric varchar(200), @Name varchar(50), @Unit varchar(50), @Price decimal(18,2), @TimePrice decimal(18,2), @AdjustNum decimal(18,4),
    @Amount decimal(18,2) AS
UPDATE dbo.PriceTime SET GljSort = @GljSort, SmallOrderID = @SmallOrderID, Code = @Code, Memo = @Memo, GGName = @GGName, GGNumeric = @GGNumeric,
    Name = @Name, Unit = @Unit, Price = @Price, TimePrice = @TimePrice, AdjustNum = @AdjustNum, Amount = @Amount WHERE GljID = @GljID
GO
CREATE PROCEDURE dbo.PR_PriceTime_Delete @GljID int AS
DELETE dbo.PriceTime WHERE GljID = @GljID
GO

-- ProjPrice: unit prices. UserName holds the user editing a price (and its rations); AllowEdit = held by @UserName.
CREATE PROCEDURE dbo.PR_ProjPrice_SelectAll @UserName varchar(50) AS
SELECT CAST(CASE WHEN UserName = @UserName THEN 1 ELSE 0 END AS bit) AS AllowEdit, PriceID, PriceCode, Name, Unit, Price, FeeSortID, ConstructPlan
FROM dbo.ProjPrice ORDER BY PriceID
GO
CREATE PROCEDURE dbo.PR_ProjPrice_Insert @UserName varchar(50), @PriceCode varchar(20), @Name varchar(200), @Unit varchar(50), @Price decimal(19,4),
    @FeeSortID int, @ConstructPlan varchar(500), @PriceID int OUTPUT AS
INSERT dbo.ProjPrice (PriceCode, Name, Unit, Price, FeeSortID, ConstructPlan, UserName) VALUES (@PriceCode, @Name, @Unit, @Price, @FeeSortID, @ConstructPlan, @UserName)
SET @PriceID = SCOPE_IDENTITY()
UPDATE dbo.ProjPrice SET SmallOrder = @PriceID WHERE PriceID = @PriceID
GO
CREATE PROCEDURE dbo.PR_ProjPrice_Update @UserName varchar(50), @PriceID int, @PriceCode varchar(20), @Name varchar(200), @Unit varchar(50),
    @Price decimal(19,4), @FeeSortID int, @ConstructPlan varchar(500) AS
UPDATE dbo.ProjPrice SET PriceCode = @PriceCode, Name = @Name, Unit = @Unit, Price = @Price, FeeSortID = @FeeSortID, ConstructPlan = @ConstructPlan
WHERE PriceID = @PriceID AND (ISNULL(UserName, '') = '' OR UserName = @UserName)
GO
CREATE PROCEDURE dbo.PR_ProjPrice_Delete @PriceID int, @UserName varchar(50) AS
DELETE dbo.ProjPrice WHERE PriceID = @PriceID AND (ISNULL(UserName, '') = '' OR UserName = @UserName)
IF @@ROWCOUNT > 0
BEGIN
    DELETE dbo.ProjPriceAndRation WHERE PriceID = @PriceID
    DELETE dbo.ProjPriceDetail WHERE PriceID = @PriceID
    DELETE dbo.ProjPriceFee WHERE PriceId = @PriceID
END
GO
-- Rations (and their lines) no price uses any more.
CREATE PROCEDURE dbo.PR_ProjPrice_ClearRation AS
DELETE dbo.ProjRationDetail WHERE RationID NOT IN (SELECT RationID FROM dbo.ProjPriceAndRation)
DELETE dbo.ProjRation WHERE RationID NOT IN (SELECT RationID FROM dbo.ProjPriceAndRation)
GO
CREATE PROCEDURE dbo.PR_ProjPrice_ChangeAllowEdit @UserName varchar(50), @PriceID int, @AllowEdit bit, @Ok bit OUTPUT AS
IF @AllowEdit = 1
BEGIN
    UPDATE dbo.ProjPrice SET UserName = @UserName WHERE PriceID = @PriceID AND (ISNULL(UserName, '') = '' OR UserName = @UserName)
    SET @Ok = CASE WHEN @@ROWCOUNT > 0 THEN 1 ELSE 0 END
    -- The price's rations are taken with it (the ration and detail commands need both).
    IF @Ok = 1 UPDATE dbo.ProjRation SET UserName = @UserName WHERE ISNULL(UserName, '') = ''
        AND RationID IN (SELECT RationID FROM dbo.ProjPriceAndRation WHERE PriceID = @PriceID)
END
ELSE
BEGIN
    UPDATE dbo.ProjPrice SET UserName = '' WHERE PriceID = @PriceID AND UserName = @UserName
    SET @Ok = 1
END
GO
CREATE PROCEDURE dbo.PR_ProjPrice_UpdateAllowEdit @UserName varchar(50) AS
UPDATE dbo.ProjPrice SET UserName = '' WHERE UserName = @UserName
UPDATE dbo.ProjRation SET UserName = '' WHERE UserName = @UserName
GO
CREATE PROCEDURE dbo.PR_ProjPrice_UpdatePrice @PriceID int, @Price decimal(25,2) AS
UPDATE dbo.ProjPrice SET Price = @Price WHERE PriceID = @PriceID
GO
-- The hidden fees of a price given by hand (Name, FeeSum); the others are computed like the shown ones.
CREATE PROCEDURE dbo.PR_ProjPrice_GetNotShowFee @PriceId int AS
SELECT F.Name, CAST(ISNULL(PF.FeeSum, 0) AS decimal(25,4)) AS FeeSum FROM dbo.ProjPrice P JOIN dbo.ItemFetchFee F ON F.FeeSortID = P.FeeSortID
    JOIN dbo.ProjPriceFee PF ON PF.PriceId = P.PriceID AND PF.FeeTreeId = F.TreeID
WHERE P.PriceID = @PriceId AND F.IsShow = 0 ORDER BY F.TreeCode
GO
-- Checks before computing: prices with a line priced 0; semi-prices likewise; prices using a semi-price (GljSort 16) whose fees have no
-- {中间单价} item (-1 alone when none).
CREATE PROCEDURE dbo.Proj_ProjPrice_computeFault AS
SELECT DISTINCT PR.PriceID FROM dbo.ProjPriceAndRation PR, dbo.ProjRationDetail D
WHERE D.RationID = PR.RationID AND D.Symbol <> 4 AND ISNULL(D.Price, 0) = 0 AND D.Unit NOT IN ('%', '元') AND NOT (D.CalState = 0 AND RTRIM(ISNULL(D.Team, '')) <> '')
GO
CREATE PROCEDURE dbo.Proj_ProjSemiPrice_computeFault AS
SELECT DISTINCT R.PriceCode FROM dbo.ProjSemiRation R, dbo.ProjSemiRationDetail D
WHERE D.RationID = R.RationID AND ISNULL(D.Price, 0) = 0 AND D.Unit NOT IN ('%', '元') AND NOT (D.CalState = 0 AND RTRIM(ISNULL(D.Team, '')) <> '')
GO
CREATE PROCEDURE dbo.Proj_Get_GsFeeWrong_Fetchfee AS
DECLARE @t TABLE (PriceID int)
INSERT @t SELECT DISTINCT P.PriceID FROM dbo.ProjPrice P, dbo.ProjPriceAndRation PR, dbo.ProjRationDetail D
WHERE PR.PriceID = P.PriceID AND D.RationID = PR.RationID AND D.GljSort = 16 AND D.Symbol <> 4
    AND NOT EXISTS (SELECT * FROM dbo.ItemFetchFee F WHERE F.FeeSortID = P.FeeSortID AND F.CalBase LIKE '%中间单价%')
IF EXISTS (SELECT * FROM @t) SELECT PriceID FROM @t ORDER BY PriceID ELSE SELECT -1 AS PriceID
GO

-- ProjRation (PriceID, RationID, AllowEdit, RationCode, Name, Spell, Unit, ChangeFormula, Amount, ManualNum, MaterialNum, MachineNum,
-- RationSumFee, Sort, Memo, SubPrice, LinkAmount = number of prices using the ration).
CREATE PROCEDURE dbo.PR_ProjRation_SelectAll @PriceID int, @UserName varchar(50) AS
SELECT PR.PriceID, R.RationID, CAST(CASE WHEN R.UserName = @UserName THEN 1 ELSE 0 END AS bit) AS AllowEdit, R.RationCode, R.Name, R.Spell, R.Unit,
    PR.ChangeFormula, PR.Amount, R.ManualNum, R.MaterialNum, R.MachineNum, R.RationSumFee, R.Sort, R.Memo, R.SubPrice,
    (SELECT COUNT(*) FROM dbo.ProjPriceAndRation L WHERE L.RationID = R.RationID) AS LinkAmount
FROM dbo.ProjPriceAndRation PR JOIN dbo.ProjRation R ON R.RationID = PR.RationID WHERE PR.PriceID = @PriceID ORDER BY R.RationID
GO
CREATE PROCEDURE dbo.PR_ProjRation_GetSubPrice AS
SELECT RationID, RationCode, Name, Spell, Unit, ManualNum, MaterialNum, MachineNum, Memo FROM dbo.ProjRation WHERE SubPrice = 1 ORDER BY RationCode
GO
-- An existing @RationID is only linked to @PriceID (a shared sub-price); otherwise a new ration is made.
CREATE PROCEDURE dbo.PR_ProjRation_Insert @PriceID int, @ChangeFormula varchar(100), @Amount decimal(18,4), @UserName varchar(50),
    @RationCode varchar(50), @Name varchar(200), @Unit varchar(50), @ManualNum decimal(18,2), @MaterialNum decimal(18,2), @MachineNum decimal(18,2),
    @sort int, @Memo varchar(100), @SubPrice bit, @RationID int OUTPUT AS
IF @RationID IS NULL OR NOT EXISTS (SELECT * FROM dbo.ProjRation WHERE RationID = @RationID)
BEGIN
    INSERT dbo.ProjRation (RationCode, Name, Spell, Unit, ManualNum, MaterialNum, MachineNum, Sort, Memo, SubPrice, UserName)
    VALUES (@RationCode, @Name, dbo.fun_getspell(@Name), @Unit, @ManualNum, @MaterialNum, @MachineNum, @sort, @Memo, ISNULL(@SubPrice, 0), @UserName)
    SET @RationID = SCOPE_IDENTITY()
END
INSERT dbo.ProjPriceAndRation (PriceID, RationID, ChangeFormula, Amount) VALUES (@PriceID, @RationID, @ChangeFormula, @Amount)
GO
CREATE PROCEDURE dbo.PR_ProjRation_Update @PriceID int, @RationID int, @ChangeFormula varchar(100), @Amount decimal(18,4), @UserName varchar(50),
    @RationCode varchar(50), @Name varchar(200), @Unit varchar(50), @ManualNum decimal(18,2), @MaterialNum decimal(18,2), @MachineNum decimal(18,2),
    @sort int, @Memo varchar(100), @SubPrice bit AS
UPDATE dbo.ProjRation SET RationCode = @RationCode, Name = @Name, Spell = dbo.fun_getspell(@Name), Unit = @Unit, ManualNum = @ManualNum,
    MaterialNum = @MaterialNum, MachineNum = @MachineNum, Sort = @sort, Memo = @Memo, SubPrice = ISNULL(@SubPrice, 0), UserName = @UserName
WHERE RationID = @RationID
UPDATE dbo.ProjPriceAndRation SET ChangeFormula = @ChangeFormula, Amount = @Amount WHERE PriceID = @PriceID AND RationID = @RationID
GO
-- Unlinks the ration from the price and deletes it once no price uses it.
CREATE PROCEDURE dbo.PR_ProjRation_Delete @PriceID int, @RationID int AS
DELETE dbo.ProjPriceAndRation WHERE PriceID = @PriceID AND RationID = @RationID
IF NOT EXISTS (SELECT * FROM dbo.ProjPriceAndRation WHERE RationID = @RationID)
BEGIN
    DELETE dbo.ProjRationDetail WHERE RationID = @RationID
    DELETE dbo.ProjRation WHERE RationID = @RationID
END
GO
-- The lines of a ration picked from the ration library, from supplementary rations, or copied from a sub-price.
CREATE PROCEDURE dbo.PR_InsertRationDetail_Base @RationId int, @RationSort int, @RationCode varchar(20) AS
INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Team, CalState, Memo, GljSort,
    GljCodeLog, UnitLog, ChangeFormulaLog, NewAmountLog, GljSortLog)
SELECT @RationId, F.DetailCode, ISNULL(G.Unit, ISNULL(F.Unit, '')), ISNULL(G.Price, 0), ISNULL(G.LimitPrice, 0), F.Amount, '*1', F.Amount, 1, ISNULL(F.Team, ''),
    CASE WHEN ISNULL(F.Team, '') = '' THEN 1 ELSE 0 END, '', F.GljType, F.DetailCode, ISNULL(G.Unit, ISNULL(F.Unit, '')), '*1', F.Amount, F.GljType
FROM WATERCOSTFOUNDATION.dbo.FoundationRationDetail F
    LEFT JOIN (SELECT ManualCode AS Code, Unit, Price, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Unit, Price, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Unit, Price, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Unit, Price, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Unit, Price, LimitPrice FROM dbo.ProjSemiPrice) G ON G.Code = F.DetailCode
WHERE F.RationSort = @RationSort AND F.RationCode = @RationCode
UPDATE dbo.ProjRationDetail SET CalState = 1 WHERE GljID IN (SELECT MIN(GljID) FROM dbo.ProjRationDetail WHERE RationID = @RationId AND Team <> '' GROUP BY Team)
UPDATE dbo.ProjRationDetail SET SmallOrder = GljID WHERE RationID = @RationId AND SmallOrder IS NULL
GO
CREATE PROCEDURE dbo.PR_InsertRationDetail_Append @RationId int, @RationCode varchar(20) AS
INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Team, CalState, Memo, GljSort,
    GljCodeLog, UnitLog, ChangeFormulaLog, NewAmountLog, GljSortLog)
SELECT @RationId, A.DetailCode, A.Unit, ISNULL(G.Price, 0), ISNULL(G.LimitPrice, 0), A.Amount, '*1', A.Amount, 1, '', 1, '', A.GljType,
    A.DetailCode, A.Unit, '*1', A.Amount, A.GljType
FROM dbo.AppendRationDetail A
    LEFT JOIN (SELECT ManualCode AS Code, Price, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Price, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Price, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Price, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Price, LimitPrice FROM dbo.ProjSemiPrice) G ON G.Code = A.DetailCode
WHERE A.AppendRationCode = @RationCode ORDER BY A.GljId
UPDATE dbo.ProjRationDetail SET SmallOrder = GljID WHERE RationID = @RationId AND SmallOrder IS NULL
GO
CREATE PROCEDURE dbo.PR_InsertRationDetail_SubPrice @NewRationId int, @FromRationId int AS
INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Team, CalState, Memo, GljSort,
    GljCodeLog, UnitLog, ChangeFormulaLog, NewAmountLog, GljSortLog)
SELECT @NewRationId, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Team, CalState, Memo, GljSort,
    GljCode, Unit, ChangeFormula, NewAmount, GljSort
FROM dbo.ProjRationDetail WHERE RationID = @FromRationId AND Symbol <> 4 ORDER BY SmallOrder
UPDATE dbo.ProjRationDetail SET SmallOrder = GljID WHERE RationID = @NewRationId AND SmallOrder IS NULL
GO
-- ProjRationDetail (SmallOrder, GljID, GljCode, Name, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, CalState, Memo,
-- GljSort, Team); lines marked deleted (Symbol 4) are left out.
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectAllWRationIDLogic @RationID int AS
SELECT D.SmallOrder, D.GljID, D.GljCode, G.Name, D.Unit, D.Price, D.LimitPrice, D.OldAmount, D.ChangeFormula, D.NewAmount, D.FeeRate, D.CalState,
    D.Memo, D.GljSort, D.Team
FROM dbo.ProjRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
WHERE D.RationID = @RationID AND D.Symbol <> 4 ORDER BY D.SmallOrder
GO
CREATE PROCEDURE dbo.PR_ProjRationDetail_Insert @RationID int, @SmallOrder int, @GljCode varchar(20), @Unit varchar(20), @Price decimal(18,4),
    @LimitPrice decimal(18,4), @OldAmount decimal(24,4), @ChangeFormula varchar(100), @NewAmount decimal(24,4), @FeeRate decimal(18,4),
    @Team varchar(20), @CalState bit, @Memo varchar(100), @GljSort int, @GljID int OUTPUT AS
INSERT dbo.ProjRationDetail (RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Team, CalState,
    Memo, GljSort, GljCodeLog, UnitLog, ChangeFormulaLog, NewAmountLog, GljSortLog)
VALUES (@RationID, @SmallOrder, @GljCode, @Unit, @Price, @LimitPrice, @OldAmount, @ChangeFormula, @NewAmount, @FeeRate, @Team, @CalState,
    @Memo, @GljSort, @GljCode, @Unit, @ChangeFormula, @NewAmount, @GljSort)
SET @GljID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_ProjRationDetail_Update @SmallOrder int, @GljID int, @GljCode varchar(20), @Unit varchar(20), @Price decimal(18,4),
    @LimitPrice decimal(18,4), @OldAmount decimal(24,4), @ChangeFormula varchar(100), @NewAmount decimal(24,4), @FeeRate decimal(18,4),
    @Memo varchar(100), @GljSort int AS
UPDATE dbo.ProjRationDetail SET SmallOrder = @SmallOrder, GljCode = @GljCode, Unit = @Unit, Price = @Price, LimitPrice = @LimitPrice,
    OldAmount = @OldAmount, ChangeFormula = @ChangeFormula, NewAmount = @NewAmount, FeeRate = @FeeRate, Memo = @Memo, GljSort = @GljSort
WHERE GljID = @GljID
GO
-- @Remove 0 keeps the line in the delete log (Symbol 4); 1 removes it.
CREATE PROCEDURE dbo.PR_ProjRationDetail_Delete @GljID int, @Remove bit AS
IF @Remove = 1 DELETE dbo.ProjRationDetail WHERE GljID = @GljID
ELSE UPDATE dbo.ProjRationDetail SET Symbol = 4 WHERE GljID = @GljID
GO
CREATE PROCEDURE dbo.PR_ProjRationDetail_Restore @GljID int AS
UPDATE dbo.ProjRationDetail SET Symbol = 0 WHERE GljID = @GljID
GO
CREATE PROCEDURE dbo.PR_ProjRationDetail_UpdateOrder AS
UPDATE dbo.ProjRationDetail SET SmallOrder = GljID WHERE SmallOrder IS NULL OR SmallOrder = 0
GO
-- Every line takes the current price of its code.
CREATE PROCEDURE dbo.PR_ProjRationDetail_UpdatePrice AS
UPDATE D SET D.Price = G.Price, D.LimitPrice = G.LimitPrice
FROM dbo.ProjRationDetail D, (SELECT ManualCode AS Code, Price, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Price, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Price, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Price, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Price, LimitPrice FROM dbo.ProjSemiPrice) G
WHERE G.Code = D.GljCode
GO
-- The alternatives of one team (GljCode, Name, Unit, Price, NewAmount, GljId); UpdateTeam makes @GljID the one computed.
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectTeam @RationID int, @Team varchar(20) AS
SELECT D.GljCode, G.Name, D.Unit, D.Price, D.NewAmount, D.GljID
FROM dbo.ProjRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
WHERE D.RationID = @RationID AND D.Team = @Team AND D.Symbol <> 4 ORDER BY D.SmallOrder
GO
CREATE PROCEDURE dbo.PR_ProjRationDetail_UpdateTeam @RationID int, @GljID int AS
UPDATE dbo.ProjRationDetail SET CalState = CASE WHEN GljID = @GljID THEN 1 ELSE 0 END
WHERE RationID = @RationID AND Team = (SELECT Team FROM dbo.ProjRationDetail WHERE GljID = @GljID)
GO
-- Logs: edited lines (GljId, GljCode, Name, Unit, UnitLog, ChangeFormula, ChangeFormulaLog, NewAmount, NewAmountLog), replaced lines
-- (GljId, GljCode, Name, Unit, GljCodeLog, NameLog, UnitLog) and deleted lines (GljId, GljCode, Name, Unit, ChangeFormula, NewAmount).
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectLogEdit @RationID int AS
SELECT D.GljID, D.GljCode, G.Name, D.Unit, D.UnitLog, D.ChangeFormula, D.ChangeFormulaLog, D.NewAmount, D.NewAmountLog
FROM dbo.ProjRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
WHERE D.RationID = @RationID AND D.Symbol <> 4 AND D.GljCode = D.GljCodeLog
    AND (D.Unit <> D.UnitLog OR D.ChangeFormula <> D.ChangeFormulaLog OR D.NewAmount <> D.NewAmountLog) ORDER BY D.SmallOrder
GO
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectLogReplace @RationID int AS
SELECT D.GljID, D.GljCode, G.Name, D.Unit, D.GljCodeLog, L.Name AS NameLog, D.UnitLog
FROM dbo.ProjRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
    LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) L ON L.Code = D.GljCodeLog
WHERE D.RationID = @RationID AND D.Symbol <> 4 AND D.GljCode <> D.GljCodeLog ORDER BY D.SmallOrder
GO
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectLogDelete @RationID int AS
SELECT D.GljID, D.GljCode, G.Name, D.Unit, D.ChangeFormula, D.NewAmount
FROM dbo.ProjRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
WHERE D.RationID = @RationID AND D.Symbol = 4 ORDER BY D.SmallOrder
GO

-- ProjSemiPrice (PriceCode, Name, Spell, Unit, Price, LimitPrice, FeeSortID, ConstructPlan, ManualNum, MaterialNum, MachineNum, Memo, Amount):
-- semi-products (中间单价); each has rations (ProjSemiRation) with lines (ProjSemiRationDetail).
CREATE PROCEDURE dbo.PR_ProjSemiPrice_SelectAll AS
SELECT PriceCode, Name, Spell, Unit, Price, LimitPrice, FeeSortID, ConstructPlan, ManualNum, MaterialNum, MachineNum, Memo, Amount
FROM dbo.ProjSemiPrice ORDER BY PriceCode
GO
CREATE PROCEDURE dbo.PR_ProjSemiPrice_Insert @PriceCode nvarchar(20), @Name nvarchar(200), @Unit nvarchar(50), @Price decimal(19,4),
    @LimitPrice decimal(18,2), @FeeSortID int, @ConstructPlan nvarchar(500), @ManualNum decimal(18,2), @MaterialNum decimal(18,2),
    @MachineNum decimal(18,2), @Memo nvarchar(100) AS
INSERT dbo.ProjSemiPrice (PriceCode, Name, Spell, Unit, Price, LimitPrice, FeeSortID, ConstructPlan, ManualNum, MaterialNum, MachineNum, Memo)
VALUES (@PriceCode, @Name, dbo.fun_getspell(@Name), @Unit, @Price, @LimitPrice, @FeeSortID, @ConstructPlan, @ManualNum, @MaterialNum, @MachineNum, @Memo)
GO
CREATE PROCEDURE dbo.PR_ProjSemiPrice_Update @PriceCode nvarchar(20), @Name nvarchar(200), @Unit nvarchar(50), @Price decimal(19,4),
    @LimitPrice decimal(18,2), @FeeSortID int, @ConstructPlan nvarchar(500), @ManualNum decimal(18,2), @MaterialNum decimal(18,2),
    @MachineNum decimal(18,2), @Memo nvarchar(100), @PriceCodeOld nvarchar(20) AS
UPDATE dbo.ProjSemiPrice SET PriceCode = @PriceCode, Name = @Name, Spell = dbo.fun_getspell(@Name), Unit = @Unit, Price = @Price,
    LimitPrice = @LimitPrice, FeeSortID = @FeeSortID, ConstructPlan = @ConstructPlan, ManualNum = @ManualNum, MaterialNum = @MaterialNum,
    MachineNum = @MachineNum, Memo = @Memo WHERE PriceCode = @PriceCodeOld
IF @PriceCode <> @PriceCodeOld
    UPDATE dbo.ProjSemiRation SET PriceCode = @PriceCode WHERE PriceCode = @PriceCodeOld
GO
CREATE PROCEDURE dbo.PR_ProjSemiPrice_Delete @PriceCode nvarchar(20) AS
DELETE dbo.ProjSemiPrice WHERE PriceCode = @PriceCode
DELETE dbo.ProjSemiRationDetail WHERE RationID IN (SELECT RationID FROM dbo.ProjSemiRation WHERE PriceCode = @PriceCode)
DELETE dbo.ProjSemiRation WHERE PriceCode = @PriceCode
GO
CREATE PROCEDURE dbo.PR_ProjSemiPrice_UpdatePrice @PriceCode char(20), @Price decimal(25,2), @LimitPrice decimal(25,2) AS
UPDATE dbo.ProjSemiPrice SET Price = @Price, LimitPrice = @LimitPrice WHERE PriceCode = RTRIM(@PriceCode)
GO
-- ProjSemiRation (RationID, PriceCode, RationCode, Name, Unit, ChangeFormula, Amount, ManualNum, MaterialNum, MachineNum, Memo).
CREATE PROCEDURE dbo.PR_ProjSemiRation_SelectAllWPriceCodeLogic @PriceCode nvarchar(20) AS
SELECT RationID, PriceCode, RationCode, Name, Unit, ChangeFormula, Amount, ManualNum, MaterialNum, MachineNum, Memo
FROM dbo.ProjSemiRation WHERE PriceCode = @PriceCode ORDER BY RationID
GO
CREATE PROCEDURE dbo.PR_ProjSemiRation_Insert @PriceCode nvarchar(20), @RationCode nvarchar(50), @Name nvarchar(200), @Unit nvarchar(50),
    @ChangeFormula nvarchar(100), @Amount decimal(18,4), @ManualNum decimal(18,2), @MaterialNum decimal(18,2), @MachineNum decimal(18,2),
    @Memo nvarchar(100), @RationID int OUTPUT AS
INSERT dbo.ProjSemiRation (PriceCode, RationCode, Name, Unit, ChangeFormula, Amount, ManualNum, MaterialNum, MachineNum, Memo)
VALUES (@PriceCode, @RationCode, @Name, @Unit, @ChangeFormula, @Amount, @ManualNum, @MaterialNum, @MachineNum, @Memo)
SET @RationID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_ProjSemiRation_Update @RationID int, @RationCode nvarchar(50), @Name nvarchar(200), @Unit nvarchar(50),
    @ChangeFormula nvarchar(50), @Amount decimal(18,4), @ManualNum decimal(18,2), @MaterialNum decimal(18,2), @MachineNum decimal(18,2),
    @Memo nvarchar(100) AS
UPDATE dbo.ProjSemiRation SET RationCode = @RationCode, Name = @Name, Unit = @Unit, ChangeFormula = @ChangeFormula, Amount = @Amount,
    ManualNum = @ManualNum, MaterialNum = @MaterialNum, MachineNum = @MachineNum, Memo = @Memo WHERE RationID = @RationID
GO
CREATE PROCEDURE dbo.PR_ProjSemiRation_Delete @RationID int AS
DELETE dbo.ProjSemiRation WHERE RationID = @RationID
DELETE dbo.ProjSemiRationDetail WHERE RationID = @RationID
GO
CREATE PROCEDURE dbo.PR_SemiInsertRationDetail_Base @RationId int, @RationSort int, @RationCode nvarchar(20) AS
INSERT dbo.ProjSemiRationDetail (RationID, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, Team, CalState, Memo, GljSort, GljCodeLog)
SELECT @RationId, F.DetailCode, ISNULL(G.Unit, ISNULL(F.Unit, '')), ISNULL(G.Price, 0), ISNULL(G.LimitPrice, 0), F.Amount, '*1', F.Amount, ISNULL(F.Team, ''),
    CASE WHEN ISNULL(F.Team, '') = '' THEN 1 ELSE 0 END, '', F.GljType, F.DetailCode
FROM WATERCOSTFOUNDATION.dbo.FoundationRationDetail F
    LEFT JOIN (SELECT ManualCode AS Code, Unit, Price, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Unit, Price, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Unit, Price, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Unit, Price, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Unit, Price, LimitPrice FROM dbo.ProjSemiPrice) G ON G.Code = F.DetailCode
WHERE F.RationSort = @RationSort AND F.RationCode = @RationCode
UPDATE dbo.ProjSemiRationDetail SET CalState = 1 WHERE GljID IN (SELECT MIN(GljID) FROM dbo.ProjSemiRationDetail WHERE RationID = @RationId AND Team <> '' GROUP BY Team)
UPDATE dbo.ProjSemiRationDetail SET SmallOrder = GljID WHERE RationID = @RationId AND SmallOrder IS NULL
GO
CREATE PROCEDURE dbo.PR_SemiInsertRationDetail_Append @RationId int, @RationCode nvarchar(20) AS
INSERT dbo.ProjSemiRationDetail (RationID, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, Team, CalState, Memo, GljSort, GljCodeLog)
SELECT @RationId, A.DetailCode, A.Unit, ISNULL(G.Price, 0), ISNULL(G.LimitPrice, 0), A.Amount, '*1', A.Amount, '', 1, '', A.GljType, A.DetailCode
FROM dbo.AppendRationDetail A
    LEFT JOIN (SELECT ManualCode AS Code, Price, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Price, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Price, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Price, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Price, LimitPrice FROM dbo.ProjSemiPrice) G ON G.Code = A.DetailCode
WHERE A.AppendRationCode = @RationCode ORDER BY A.GljId
UPDATE dbo.ProjSemiRationDetail SET SmallOrder = GljID WHERE RationID = @RationId AND SmallOrder IS NULL
GO
-- ProjSemiRationDetail (SmallOrder, GljId, GljCode, Name, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, CalState, Memo, GljSort, Team).
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_SelectAllWRationIDLogic @RationID int AS
SELECT D.SmallOrder, D.GljID AS GljId, D.GljCode, G.Name, D.Unit, D.Price, D.LimitPrice, D.OldAmount, D.ChangeFormula, D.NewAmount, D.CalState,
    D.Memo, D.GljSort, D.Team
FROM dbo.ProjSemiRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
WHERE D.RationID = @RationID ORDER BY D.SmallOrder
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_Insert @RationID int, @SmallOrder int, @GljCode varchar(20), @Unit varchar(20), @Price decimal(18,4),
    @LimitPrice decimal(18,4), @OldAmount decimal(24,4), @ChangeFormula varchar(100), @NewAmount decimal(24,4), @Team varchar(20), @CalState bit,
    @Memo varchar(100), @GljSort int, @GljId int OUTPUT AS
INSERT dbo.ProjSemiRationDetail (RationID, SmallOrder, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, Team, CalState, Memo,
    GljSort, GljCodeLog)
VALUES (@RationID, @SmallOrder, @GljCode, @Unit, @Price, @LimitPrice, @OldAmount, @ChangeFormula, @NewAmount, @Team, @CalState, @Memo, @GljSort, @GljCode)
SET @GljId = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_Update @RationID int, @SmallOrder int, @GljID int, @GljCode varchar(20), @Unit varchar(20),
    @Price decimal(18,4), @LimitPrice decimal(18,4), @OldAmount decimal(24,4), @ChangeFormula varchar(100), @NewAmount decimal(24,4),
    @Team varchar(20), @CalState bit, @Memo varchar(100), @GljSort int AS
UPDATE dbo.ProjSemiRationDetail SET SmallOrder = @SmallOrder, GljCode = @GljCode, Unit = @Unit, Price = @Price, LimitPrice = @LimitPrice,
    OldAmount = @OldAmount, ChangeFormula = @ChangeFormula, NewAmount = @NewAmount, Team = @Team, CalState = @CalState, Memo = @Memo,
    GljSort = @GljSort WHERE GljID = @GljID
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_Delete @GljID int AS
DELETE dbo.ProjSemiRationDetail WHERE GljID = @GljID
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_UpdateOrder AS
UPDATE dbo.ProjSemiRationDetail SET SmallOrder = GljID WHERE SmallOrder IS NULL OR SmallOrder = 0
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_SelectTeam @RationID int, @Team varchar(20) AS
SELECT D.GljCode, G.Name, D.Unit, D.Price, D.NewAmount, D.GljID AS GljId
FROM dbo.ProjSemiRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
WHERE D.RationID = @RationID AND D.Team = @Team ORDER BY D.SmallOrder
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_UpdateTeam @RationID int, @GljID int AS
UPDATE dbo.ProjSemiRationDetail SET CalState = CASE WHEN GljID = @GljID THEN 1 ELSE 0 END
WHERE RationID = @RationID AND Team = (SELECT Team FROM dbo.ProjSemiRationDetail WHERE GljID = @GljID)
GO

-- ProjTableSort (AllowEdit, SortID, SmallOrder, SortCode, SortName, SortTotalProce, IsFixture, SortFixtureTotal, IsDrive, SortDriveTotal,
-- IsOther, SortOtherTotal, IsTypeName, SortType): the sections of the bill; UserName holds the user editing one.
CREATE PROCEDURE dbo.PR_ProjTableSort_SelectAll @UserName varchar(50) AS
SELECT CAST(CASE WHEN UserName = @UserName THEN 1 ELSE 0 END AS bit) AS AllowEdit, SortID, SmallOrder, SortCode, SortName, SortTotalProce,
    IsFixture, SortFixtureTotal, IsDrive, SortDriveTotal, IsOther, SortOtherTotal, IsTypeName, SortType FROM dbo.ProjTableSort ORDER BY SmallOrder
GO
CREATE PROCEDURE dbo.PR_ProjTableSort_Insert @UserName varchar(50), @SmallOrder int, @SortCode varchar(50), @SortName varchar(120),
    @SortTotalProce decimal(18,2), @IsFixture bit, @SortFixtureTotal decimal(18,2), @IsDrive bit, @SortDriveTotal decimal(18,2), @IsOther bit,
    @SortOtherTotal decimal(18,2), @IsTypeName bit, @SortType int, @SortID int OUTPUT AS
INSERT dbo.ProjTableSort (UserName, SmallOrder, SortCode, SortName, SortTotalProce, IsFixture, SortFixtureTotal, IsDrive, SortDriveTotal, IsOther,
    SortOtherTotal, IsTypeName, SortType)
VALUES (ISNULL(@UserName, ''), @SmallOrder, @SortCode, @SortName, @SortTotalProce, @IsFixture, @SortFixtureTotal, @IsDrive, @SortDriveTotal, @IsOther,
    @SortOtherTotal, @IsTypeName, @SortType)
SET @SortID = SCOPE_IDENTITY()
-- A new list comes last (the list management moves lists by SmallOrder).
UPDATE dbo.ProjTableSort SET SmallOrder = @SortID WHERE SortID = @SortID AND ISNULL(SmallOrder, 0) = 0
GO
CREATE PROCEDURE dbo.PR_ProjTableSort_Update @UserName varchar(50), @SortID int, @SmallOrder int, @SortCode varchar(50), @SortName varchar(120),
    @SortTotalProce decimal(18,2), @IsFixture bit, @SortFixtureTotal decimal(18,2), @IsDrive bit, @SortDriveTotal decimal(18,2), @IsOther bit,
    @SortOtherTotal decimal(18,2), @SortType int, @IsTypeName bit AS
UPDATE dbo.ProjTableSort SET SmallOrder = @SmallOrder, SortCode = @SortCode, SortName = @SortName, SortTotalProce = @SortTotalProce,
    IsFixture = @IsFixture, SortFixtureTotal = @SortFixtureTotal, IsDrive = @IsDrive, SortDriveTotal = @SortDriveTotal, IsOther = @IsOther,
    SortOtherTotal = @SortOtherTotal, SortType = @SortType, IsTypeName = @IsTypeName WHERE SortID = @SortID
GO
CREATE PROCEDURE dbo.PR_ProjTableSort_Delete @SortID int AS
DELETE dbo.ProjTableSort WHERE SortID = @SortID
DELETE dbo.ProjTable WHERE SortID = @SortID
GO
-- The Excel sheet a section was read from and where its columns were (RowBegin … ColMemo, WorkSheet).
CREATE PROCEDURE dbo.PR_ProjTableSort_UpdateExcel @UserName varchar(50), @SortID int, @RowBegin int, @RowEnd int, @ColCode int, @ColName int,
    @ColUnit int, @ColAmount int, @ColPrice int, @ColSum int, @ColMemo int, @WorkSheet image AS
UPDATE dbo.ProjTableSort SET RowBegin = @RowBegin, RowEnd = @RowEnd, ColCode = @ColCode, ColName = @ColName, ColUnit = @ColUnit,
    ColAmount = @ColAmount, ColPrice = @ColPrice, ColSum = @ColSum, ColMemo = @ColMemo, WorkSheet = @WorkSheet WHERE SortID = @SortID
GO
CREATE PROCEDURE dbo.PR_ProjTableSort_SelectExcel @SortID int AS
SELECT RowBegin, RowEnd, ColCode, ColName, ColUnit, ColAmount, ColPrice, ColSum, ColMemo, WorkSheet FROM dbo.ProjTableSort WHERE SortID = @SortID
GO
-- ProjTable (TreeID, TreeCode, Code, ItemCode, Name, Unit, TypeName, Amount, FixturePrice, DrivePrice, OtherPrice, Price, FixtureTotal,
-- DriveTotal, OtherTotal, Total, Memo, Contract, PriceID, Sort, PriceCode, IsSum, MainTechCode).
CREATE PROCEDURE dbo.PR_ProjTable_SelectAllWSortIDLogic @SortID int AS
SELECT T.TreeID, T.TreeCode, T.Code, T.ItemCode, T.Name, T.Unit, T.TypeName, T.Amount, T.FixturePrice, T.DrivePrice, T.OtherPrice, T.Price,
    T.FixtureTotal, T.DriveTotal, T.OtherTotal, T.Total, T.Memo, T.Contract, T.PriceID, T.Sort, P.PriceCode, T.IsSum, T.MainTechCode
FROM dbo.ProjTable T LEFT JOIN dbo.ProjPrice P ON P.PriceID = T.PriceID WHERE T.SortID = @SortID ORDER BY T.TreeCode
GO
CREATE PROCEDURE dbo.PR_ProjTable_GetMaxLevel @SortId int AS
SELECT MAX(LEN(TreeCode)) / 4 FROM dbo.ProjTable WHERE SortID = @SortId
GO
CREATE PROCEDURE dbo.PR_ProjTable_Insert @SortID int, @TreeCode varchar(50), @Code varchar(50), @Name varchar(500), @Unit varchar(50),
    @TypeName varchar(50), @Amount decimal(18,4), @Price decimal(19,2), @FixturePrice decimal(19,2), @DrivePrice decimal(19,2),
    @OtherPrice decimal(19,2), @Total decimal(25,2), @FixtureTotal decimal(25,2), @DriveTotal decimal(19,2), @OtherTotal decimal(19,2),
    @Memo varchar(500), @ItemCode varchar(500), @MainTechCode varchar(500), @Contract bit, @PriceID int, @Sort varchar(50), @IsSum bit,
    @TreeID int OUTPUT AS
INSERT dbo.ProjTable (SortID, TreeCode, Code, ItemCode, Name, Unit, TypeName, Amount, FixturePrice, DrivePrice, OtherPrice, Price, FixtureTotal,
    DriveTotal, OtherTotal, Total, Memo, Contract, PriceID, Sort, IsSum, MainTechCode)
VALUES (@SortID, @TreeCode, @Code, @ItemCode, @Name, @Unit, @TypeName, @Amount, @FixturePrice, @DrivePrice, @OtherPrice, @Price, @FixtureTotal,
    @DriveTotal, @OtherTotal, @Total, @Memo, @Contract, @PriceID, @Sort, @IsSum, @MainTechCode)
SET @TreeID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_ProjTable_Update @SortID int, @TreeID int, @TreeCode varchar(50), @Code varchar(50), @Name varchar(500), @Unit varchar(50),
    @TypeName varchar(50), @Amount decimal(18,4), @Price decimal(19,2), @FixturePrice decimal(19,2), @DrivePrice decimal(19,2),
    @OtherPrice decimal(19,2), @Total decimal(19,2), @FixtureTotal decimal(25,2), @DriveTotal decimal(19,2), @OtherTotal decimal(19,2),
    @Memo varchar(500), @ItemCode varchar(500), @MainTechCode varchar(500), @Contract bit, @PriceID int, @Sort varchar(50), @IsSum bit AS
UPDATE dbo.ProjTable SET SortID = @SortID, TreeCode = @TreeCode, Code = @Code, ItemCode = @ItemCode, Name = @Name, Unit = @Unit, TypeName = @TypeName,
    Amount = @Amount, FixturePrice = @FixturePrice, DrivePrice = @DrivePrice, OtherPrice = @OtherPrice, Price = @Price, FixtureTotal = @FixtureTotal,
    DriveTotal = @DriveTotal, OtherTotal = @OtherTotal, Total = @Total, Memo = @Memo, Contract = @Contract, PriceID = @PriceID, Sort = @Sort,
    IsSum = @IsSum, MainTechCode = @MainTechCode WHERE TreeID = @TreeID
GO
CREATE PROCEDURE dbo.PR_ProjTable_Delete @TreeID int AS
DELETE dbo.ProjTable WHERE TreeID = @TreeID
GO

-- Machine prices (台时费): each line takes its labour or material price; a machine with lines gets its
-- first, second and third class totals (Type 1, 2, 3) of NewAmount × price, at price and at limit price.
-- the limit totals the same at the limit price (the price where that is 0), and Price and LimitPrice their sums.
CREATE PROCEDURE dbo.PR_PriceMachine_ComputeAllPrice AS
UPDATE D SET D.Price = G.Price, D.LimitPrice = G.LimitPrice
FROM dbo.PriceMachineDetail D, (SELECT ManualCode AS Code, Price, LimitPrice FROM dbo.PriceManual
    UNION ALL SELECT MaterialCode, Price, LimitPrice FROM dbo.PriceMaterial) G
WHERE G.Code = D.DetailCode
UPDATE M SET
    OneTotol = ISNULL((SELECT SUM(ISNULL(D.NewAmount, 0) * D.Price) FROM dbo.PriceMachineDetail D WHERE D.MachineCode = M.MachineCode AND D.Type = 1), 0),
    TwoTotol = ISNULL((SELECT SUM(ISNULL(D.NewAmount, 0) * D.Price) FROM dbo.PriceMachineDetail D WHERE D.MachineCode = M.MachineCode AND D.Type = 2), 0),
    ThreeTotol = ISNULL((SELECT SUM(ISNULL(D.NewAmount, 0) * D.Price) FROM dbo.PriceMachineDetail D WHERE D.MachineCode = M.MachineCode AND D.Type = 3), 0),
    OneTotolLimit = ISNULL((SELECT SUM(ISNULL(D.NewAmount, 0) * CASE D.LimitPrice WHEN 0 THEN D.Price ELSE D.LimitPrice END)
        FROM dbo.PriceMachineDetail D WHERE D.MachineCode = M.MachineCode AND D.Type = 1), 0),
    TwoTotolLimit = ISNULL((SELECT SUM(ISNULL(D.NewAmount, 0) * CASE D.LimitPrice WHEN 0 THEN D.Price ELSE D.LimitPrice END)
        FROM dbo.PriceMachineDetail D WHERE D.MachineCode = M.MachineCode AND D.Type = 2), 0),
    ThreeTotolLimit = ISNULL((SELECT SUM(ISNULL(D.NewAmount, 0) * CASE D.LimitPrice WHEN 0 THEN D.Price ELSE D.LimitPrice END)
        FROM dbo.PriceMachineDetail D WHERE D.MachineCode = M.MachineCode AND D.Type = 3), 0)
FROM dbo.PriceMachine M
WHERE M.MachineCode IN (SELECT MachineCode FROM dbo.PriceMachineDetail)
UPDATE dbo.PriceMachine SET Price = OneTotol + TwoTotol + ThreeTotol, LimitPrice = OneTotolLimit + TwoTotolLimit + ThreeTotolLimit
WHERE MachineCode IN (SELECT MachineCode FROM dbo.PriceMachineDetail)
GO
-- ItemReports (ReportBase): the report's place in the list.
CREATE PROCEDURE dbo.PR_ItemReports_GetSmallOrder @Name varchar(100) AS
SELECT SmallOrder FROM dbo.ItemReports WHERE Name = @Name
GO
-- ItemReports: the report list order.
CREATE PROCEDURE dbo.PR_ItemReports_UpdateSmallOrder @Name varchar(100), @SmallOrder int AS
UPDATE dbo.ItemReports SET SmallOrder = @SmallOrder WHERE Name = @Name
GO
-- ItemReports: the report's template file.
CREATE PROCEDURE dbo.PR_ItemReports_SaveReportFile @Name varchar(100), @ReportFile image AS
UPDATE dbo.ItemReports SET ReportFile = @ReportFile WHERE Name = @Name
GO
-- ItemReports: the report's serialized options.
CREATE PROCEDURE dbo.PR_ItemReports_GetOption @Name varchar(100) AS
SELECT OptionObject FROM dbo.ItemReports WHERE Name = @Name
GO
-- ItemReports: save the report's serialized options.
CREATE PROCEDURE dbo.PR_ItemReports_SetOption @Name varchar(100), @OptionObject image AS
UPDATE dbo.ItemReports SET OptionObject = @OptionObject WHERE Name = @Name
GO

-- ReplaceGlj: the rations queued in #ReplaceRation (RationID, RationSort, RationCode) come from another ration library; #ReplaceGlj
-- (RationSort, OldCode, NewCode, Rate, GljType) holds the resource each of their codes is replaced by. Both are made by ReplaceGlj.
-- One row per code of the queued rations: RationSort, OldCode, OldName, OldUnit, then the saved replacement into library @RationSort
-- while its code is in the project's lists: NewCode, NewName, NewUnit, Rate, GljTypeNew.
CREATE PROCEDURE dbo.PR_ReplaceGlj_Select @RationSort int AS
SELECT D.RationSort, D.DetailCode AS OldCode, CAST(CASE D.GljType
        WHEN 1 THEN (SELECT Name FROM WATERCOSTFOUNDATION.dbo.GljManual M WHERE M.RationSort = D.RationSort AND M.GljCode = D.DetailCode)
        WHEN 2 THEN (SELECT Name FROM WATERCOSTFOUNDATION.dbo.GljMaterial M WHERE M.GljCode = D.DetailCode)
        WHEN 4 THEN (SELECT Name FROM WATERCOSTFOUNDATION.dbo.GljMachine M WHERE M.RationSort = D.RationSort AND M.GljCode = D.DetailCode)
        WHEN 64 THEN (SELECT Name FROM WATERCOSTFOUNDATION.dbo.GljSemi M WHERE M.RationSort = D.RationSort AND M.GljCode = D.DetailCode)
        ELSE (SELECT MAX(Name) FROM WATERCOSTFOUNDATION.dbo.GljConst M WHERE M.GljCode = D.DetailCode) END AS varchar(100)) AS OldName,
    D.Unit AS OldUnit, P.Code AS NewCode, P.Name AS NewName, P.Unit AS NewUnit, T.Rate, P.GljSort AS GljTypeNew
FROM (SELECT F.RationSort, F.DetailCode, MAX(F.Unit) AS Unit, MAX(F.GljType) AS GljType
      FROM #ReplaceRation R JOIN WATERCOSTFOUNDATION.dbo.FoundationRationDetail F ON F.RationSort = R.RationSort AND F.RationCode = R.RationCode
      GROUP BY F.RationSort, F.DetailCode) D
    LEFT JOIN WATERCOSTFOUNDATION.dbo.GljTranslation T ON T.RationSortFrom = D.RationSort AND T.GljCodeFrom = D.DetailCode AND T.RationSortTo = @RationSort
    LEFT JOIN (SELECT ManualCode AS Code, Name, Unit, 1 AS GljSort FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name, Unit, 2 FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name, Unit, 4 FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name, Unit, 2 FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name, Unit, 16 FROM dbo.ProjSemiPrice) P ON P.Code = T.GljCodeTo
ORDER BY D.RationSort, D.DetailCode
GO
-- Keeps the replacements of #ReplaceGlj for library @RationSort.
CREATE PROCEDURE dbo.PR_ReplaceGlj_SaveMap @RationSort int AS
DELETE WATERCOSTFOUNDATION.dbo.GljTranslation WHERE RationSortTo = @RationSort
    AND EXISTS (SELECT * FROM #ReplaceGlj R WHERE R.RationSort = GljTranslation.RationSortFrom AND R.OldCode = GljTranslation.GljCodeFrom)
INSERT WATERCOSTFOUNDATION.dbo.GljTranslation (RationSortFrom, GljCodeFrom, RationSortTo, GljCodeTo, Rate)
SELECT RationSort, OldCode, @RationSort, NewCode, Rate FROM #ReplaceGlj
GO
-- The lines of the queued rations as PR_InsertRationDetail_Base copies them, each code replaced per #ReplaceGlj and its amount times
-- Rate; codes without a replacement are left out.
CREATE PROCEDURE dbo.PR_InsertRationDetail_Replaced AS
INSERT dbo.ProjRationDetail (RationID, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, FeeRate, Team, CalState, Memo, GljSort,
    GljCodeLog, UnitLog, ChangeFormulaLog, NewAmountLog, GljSortLog)
SELECT R.RationID, T.NewCode, ISNULL(G.Unit, ''), ISNULL(G.Price, 0), ISNULL(G.LimitPrice, 0), F.Amount * ISNULL(T.Rate, 1), '*1',
    F.Amount * ISNULL(T.Rate, 1), 1, ISNULL(F.Team, ''), CASE WHEN ISNULL(F.Team, '') = '' THEN 1 ELSE 0 END, '', T.GljType,
    T.NewCode, ISNULL(G.Unit, ''), '*1', F.Amount * ISNULL(T.Rate, 1), T.GljType
FROM #ReplaceRation R JOIN WATERCOSTFOUNDATION.dbo.FoundationRationDetail F ON F.RationSort = R.RationSort AND F.RationCode = R.RationCode
    JOIN #ReplaceGlj T ON T.RationSort = F.RationSort AND T.OldCode = F.DetailCode
    LEFT JOIN (SELECT ManualCode AS Code, Unit, Price, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Unit, Price, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Unit, Price, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Unit, Price, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Unit, Price, LimitPrice FROM dbo.ProjSemiPrice) G ON G.Code = T.NewCode
ORDER BY R.RationID, F.ID
UPDATE dbo.ProjRationDetail SET CalState = 1 WHERE GljID IN (SELECT MIN(GljID) FROM dbo.ProjRationDetail
    WHERE RationID IN (SELECT RationID FROM #ReplaceRation) AND Team <> '' GROUP BY RationID, Team)
UPDATE dbo.ProjRationDetail SET SmallOrder = GljID WHERE RationID IN (SELECT RationID FROM #ReplaceRation) AND SmallOrder IS NULL
GO
CREATE PROCEDURE dbo.PR_SemiInsertRationDetail_Replaced AS
INSERT dbo.ProjSemiRationDetail (RationID, GljCode, Unit, Price, LimitPrice, OldAmount, ChangeFormula, NewAmount, Team, CalState, Memo, GljSort, GljCodeLog)
SELECT R.RationID, T.NewCode, ISNULL(G.Unit, ''), ISNULL(G.Price, 0), ISNULL(G.LimitPrice, 0), F.Amount * ISNULL(T.Rate, 1), '*1',
    F.Amount * ISNULL(T.Rate, 1), ISNULL(F.Team, ''), CASE WHEN ISNULL(F.Team, '') = '' THEN 1 ELSE 0 END, '', T.GljType, T.NewCode
FROM #ReplaceRation R JOIN WATERCOSTFOUNDATION.dbo.FoundationRationDetail F ON F.RationSort = R.RationSort AND F.RationCode = R.RationCode
    JOIN #ReplaceGlj T ON T.RationSort = F.RationSort AND T.OldCode = F.DetailCode
    LEFT JOIN (SELECT ManualCode AS Code, Unit, Price, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Unit, Price, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Unit, Price, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Unit, Price, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Unit, Price, LimitPrice FROM dbo.ProjSemiPrice) G ON G.Code = T.NewCode
ORDER BY R.RationID, F.ID
UPDATE dbo.ProjSemiRationDetail SET CalState = 1 WHERE GljID IN (SELECT MIN(GljID) FROM dbo.ProjSemiRationDetail
    WHERE RationID IN (SELECT RationID FROM #ReplaceRation) AND Team <> '' GROUP BY RationID, Team)
UPDATE dbo.ProjSemiRationDetail SET SmallOrder = GljID WHERE RationID IN (SELECT RationID FROM #ReplaceRation) AND SmallOrder IS NULL
GO

-- compute and fee engine (ProjFee and the compute chain) and FSD
-- The number a unit starts with: '100m3' gives 100, 'm3' (no number) 1.
CREATE FUNCTION dbo.FUN_GetUnitPreNum (@Unit varchar(50)) RETURNS decimal(18,4) AS
BEGIN
    DECLARE @i int
    SET @i = 0
    WHILE @i < LEN(ISNULL(@Unit, '')) AND CHARINDEX(SUBSTRING(@Unit, @i + 1, 1), '0123456789.') > 0 SET @i = @i + 1
    IF @i = 0 RETURN 1
    RETURN CAST(LEFT(@Unit, @i) AS decimal(18,4))
END
GO
-- The lines of a price (ProjPriceDetail: its rations' lines summed by code, unit, sort and price, amount × ration amount);
-- a code keeps the place (SmallOrder) the price analysis saved for it. Lines of a team not chosen (CalState 0) are not counted.
CREATE PROCEDURE dbo.PR_ProjPriceDetail_Refresh @PriceId int AS
DECLARE @o TABLE (GljCode varchar(20), SmallOrder int)
INSERT @o SELECT GljCode, MIN(SmallOrder) FROM dbo.ProjPriceDetail WHERE PriceID = @PriceId GROUP BY GljCode
DELETE dbo.ProjPriceDetail WHERE PriceID = @PriceId
INSERT dbo.ProjPriceDetail (PriceID, GljCode, Unit, Price, LimitPrice, Amount, GljSort, SmallOrder)
SELECT @PriceId, D.GljCode, D.Unit, ISNULL(D.Price, 0), ISNULL(D.LimitPrice, 0), SUM(ISNULL(D.NewAmount, 0) * ISNULL(PR.Amount, 0)), D.GljSort,
    (SELECT O.SmallOrder FROM @o O WHERE O.GljCode = D.GljCode)
FROM dbo.ProjPriceAndRation PR, dbo.ProjRationDetail D
WHERE PR.PriceID = @PriceId AND D.RationID = PR.RationID AND D.Symbol <> 4 AND NOT (D.CalState = 0 AND RTRIM(ISNULL(D.Team, '')) <> '')
GROUP BY D.GljCode, D.Unit, ISNULL(D.Price, 0), ISNULL(D.LimitPrice, 0), D.GljSort
GO
-- The bases of the fee formulas over the lines of a price (@PriceId), of one ration (@RationId), of a semi-price (@PriceCode) or of
-- one of its rations (@PriceCode, @RationId): Σ amount × price by GljSort (1 labour, 2 material, 4/8 machine and 256 large machine
-- unless the project lists semi-prices apart, 64 other, 32 device material not priced, 16 semi-price), and the price difference.
CREATE PROCEDURE dbo.PR_Fee_SumLines @PriceId int, @RationId int, @PriceCode varchar(20), @DiffPrice decimal(18,4) OUTPUT,
    @ManualTotal decimal(18,4) OUTPUT, @MaterialTotal decimal(18,4) OUTPUT, @MachineTotal decimal(18,4) OUTPUT, @OtherTotal decimal(18,4) OUTPUT,
    @NotFeeMaterial decimal(18,4) OUTPUT, @SemiFee decimal(18,4) OUTPUT AS
DECLARE @L TABLE (GljSort int, Price decimal(18,4), LimitPrice decimal(18,4), Amount decimal(24,4))
IF @PriceCode IS NOT NULL
    INSERT @L SELECT D.GljSort, ISNULL(D.Price, 0), ISNULL(D.LimitPrice, 0), ISNULL(D.NewAmount, 0) * CASE WHEN @RationId IS NULL THEN ISNULL(R.Amount, 0) ELSE 1 END
    FROM dbo.ProjSemiRation R, dbo.ProjSemiRationDetail D
    WHERE R.PriceCode = RTRIM(@PriceCode) AND D.RationID = R.RationID AND (@RationId IS NULL OR R.RationID = @RationId)
        AND NOT (D.CalState = 0 AND RTRIM(ISNULL(D.Team, '')) <> '')
ELSE IF @RationId IS NOT NULL
    INSERT @L SELECT GljSort, ISNULL(Price, 0), ISNULL(LimitPrice, 0), ISNULL(NewAmount, 0) FROM dbo.ProjRationDetail
    WHERE RationID = @RationId AND Symbol <> 4 AND NOT (CalState = 0 AND RTRIM(ISNULL(Team, '')) <> '')
ELSE
    INSERT @L SELECT GljSort, Price, LimitPrice, Amount FROM dbo.ProjPriceDetail WHERE PriceID = @PriceId
DECLARE @IsSemi bit
SELECT @IsSemi = ISNULL(IsSemi, 0) FROM dbo.ItemSetup
SELECT @DiffPrice = ISNULL(SUM(CASE WHEN LimitPrice <> 0 THEN (Price - LimitPrice) * Amount ELSE 0 END), 0),
    @ManualTotal = ISNULL(SUM(CASE WHEN GljSort = 1 THEN Price * Amount ELSE 0 END), 0),
    @MaterialTotal = ISNULL(SUM(CASE WHEN GljSort = 2 THEN Price * Amount ELSE 0 END), 0),
    @MachineTotal = ISNULL(SUM(CASE WHEN GljSort IN (4, 8) OR (GljSort = 256 AND @IsSemi = 0) THEN Price * Amount ELSE 0 END), 0),
    @OtherTotal = ISNULL(SUM(CASE WHEN GljSort = 64 THEN Price * Amount ELSE 0 END), 0),
    @NotFeeMaterial = ISNULL(SUM(CASE WHEN GljSort = 32 THEN Price * Amount ELSE 0 END), 0),
    @SemiFee = ISNULL(SUM(CASE WHEN GljSort = 16 THEN Price * Amount ELSE 0 END), 0)
FROM @L
GO
-- The prices to compute (PriceID, FeeSortID): those with a fee category, but not the percentage ones; then their rations
-- (PriceID, FeeSortID, RationID, Amount).
CREATE PROCEDURE dbo.PR_ProjPrice_ComputeAllPrice AS
SELECT PriceID, FeeSortID FROM dbo.ProjPrice WHERE FeeSortID IS NOT NULL AND ISNULL(Unit, '') <> '%' ORDER BY PriceID
SELECT P.PriceID, P.FeeSortID, PR.RationID, ISNULL(PR.Amount, 0) AS Amount FROM dbo.ProjPrice P JOIN dbo.ProjPriceAndRation PR ON PR.PriceID = P.PriceID
WHERE P.FeeSortID IS NOT NULL AND ISNULL(P.Unit, '') <> '%' ORDER BY P.PriceID, PR.RationID
GO
-- The fee bases of a price and its fees entered by hand (Name, FeeSum).
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectPriceDetailAndFee @PriceId int, @DiffPrice decimal(18,4) OUTPUT, @ManualTotal decimal(18,4) OUTPUT,
    @MaterialTotal decimal(18,4) OUTPUT, @MachineTotal decimal(18,4) OUTPUT, @OtherTotal decimal(18,4) OUTPUT, @NotFeeMaterial decimal(18,4) OUTPUT,
    @SemiFee decimal(18,4) OUTPUT AS
EXEC dbo.PR_ProjPriceDetail_Refresh @PriceId
EXEC dbo.PR_Fee_SumLines @PriceId, NULL, NULL, @DiffPrice OUTPUT, @ManualTotal OUTPUT, @MaterialTotal OUTPUT, @MachineTotal OUTPUT, @OtherTotal OUTPUT,
    @NotFeeMaterial OUTPUT, @SemiFee OUTPUT
SELECT F.Name, PF.FeeSum FROM dbo.ProjPriceFee PF JOIN dbo.ItemFetchFee F ON F.TreeID = PF.FeeTreeId WHERE PF.PriceId = @PriceId
GO
-- The fee bases and lines of a price for its analysis (GljId, code, Name, Unit, Amount, Price, Total, Custom, GljSort, GljCode, APrice,
-- LPrice, sUnit, NameNew, NameSort).
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectPriceDetail @PriceId int, @DiffPrice decimal(18,4) OUTPUT, @ManualTotal decimal(18,4) OUTPUT,
    @MaterialTotal decimal(18,4) OUTPUT, @MachineTotal decimal(18,4) OUTPUT, @OtherTotal decimal(18,4) OUTPUT, @NotFeeMaterial decimal(18,4) OUTPUT,
    @SemiFee decimal(18,4) OUTPUT AS
EXEC dbo.PR_ProjPriceDetail_Refresh @PriceId
EXEC dbo.PR_Fee_SumLines @PriceId, NULL, NULL, @DiffPrice OUTPUT, @ManualTotal OUTPUT, @MaterialTotal OUTPUT, @MachineTotal OUTPUT, @OtherTotal OUTPUT,
    @NotFeeMaterial OUTPUT, @SemiFee OUTPUT
SELECT PD.GljId, PD.GljCode AS UserCode, G.Name, PD.Unit, PD.Amount, PD.Price, CAST(PD.Amount * PD.Price AS decimal(25,4)) AS Total,
    CAST(0 AS bit) AS Custom, PD.GljSort, PD.GljCode, PD.Price AS APrice, PD.LimitPrice AS LPrice, G.Unit AS sUnit, M.NameNew, M.NameSort
FROM dbo.ProjPriceDetail PD LEFT JOIN (SELECT ManualCode AS Code, Name, Unit FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name, Unit FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name, Unit FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name, Unit FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name, Unit FROM dbo.ProjSemiPrice) G ON G.Code = PD.GljCode
    LEFT JOIN dbo.PriceMaterial M ON M.MaterialCode = PD.GljCode
WHERE PD.PriceID = @PriceId ORDER BY ISNULL(PD.SmallOrder, 2147483647), PD.GljId
GO
-- The shown fees of a price's category (TreeID, UserCode, Name, Unit, Amount = the sum entered by hand or the rate, Price, Total,
-- Custom = entered by hand, GljSort -1, NameNew and NameSort as the lines have them).
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectPriceFee @PriceId int AS
SELECT F.TreeID, F.UserCode, F.Name, F.Unit, CAST(ISNULL(PF.FeeSum, F.Fee) AS decimal(25,4)) AS Amount, CAST(NULL AS decimal(18,4)) AS Price,
    CAST(0 AS decimal(25,4)) AS Total, CAST(CASE WHEN PF.PriceId IS NULL THEN 0 ELSE 1 END AS bit) AS Custom, -1 AS GljSort,
    CAST(NULL AS nvarchar(100)) AS NameNew, CAST(NULL AS nvarchar(100)) AS NameSort
FROM dbo.ProjPrice P JOIN dbo.ItemFetchFee F ON F.FeeSortID = P.FeeSortID
    LEFT JOIN dbo.ProjPriceFee PF ON PF.PriceId = P.PriceID AND PF.FeeTreeId = F.TreeID
WHERE P.PriceID = @PriceId AND ISNULL(F.IsShow, 1) = 1 ORDER BY F.TreeCode
GO
-- The shown fees of a category for a ration or semi-price (UserCode, Name, Unit, Amount = rate, Price, Total, GljSort -1).
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectRationFee @FeeSortId int AS
SELECT UserCode, Name, Unit, CAST(Fee AS decimal(25,4)) AS Amount, CAST(NULL AS decimal(18,4)) AS Price, CAST(0 AS decimal(25,4)) AS Total, -1 AS GljSort
FROM dbo.ItemFetchFee WHERE FeeSortID = @FeeSortId AND ISNULL(IsShow, 1) = 1 ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_SelectFee @FeeSortId int AS
EXEC dbo.PR_ProjRationDetail_SelectRationFee @FeeSortId
GO
-- The fee bases and lines of one ration, per unit of it (code, Name, Unit, Amount, Price, Total, GljSort, GljCode, Memo, NameNew, NameSort).
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectRationDetail @PriceId int, @RationId int, @DiffPrice decimal(18,4) OUTPUT,
    @ManualTotal decimal(18,4) OUTPUT, @MaterialTotal decimal(18,4) OUTPUT, @MachineTotal decimal(18,4) OUTPUT, @OtherTotal decimal(18,4) OUTPUT,
    @NotFeeMaterial decimal(18,4) OUTPUT, @SemiFee decimal(18,4) OUTPUT AS
EXEC dbo.PR_Fee_SumLines NULL, @RationId, NULL, @DiffPrice OUTPUT, @ManualTotal OUTPUT, @MaterialTotal OUTPUT, @MachineTotal OUTPUT, @OtherTotal OUTPUT,
    @NotFeeMaterial OUTPUT, @SemiFee OUTPUT
SELECT D.GljCode AS UserCode, G.Name, D.Unit, D.NewAmount AS Amount, D.Price, CAST(ISNULL(D.NewAmount, 0) * ISNULL(D.Price, 0) AS decimal(25,4)) AS Total,
    D.GljSort, D.GljCode, D.Memo, M.NameNew, M.NameSort
FROM dbo.ProjRationDetail D LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
    LEFT JOIN dbo.PriceMaterial M ON M.MaterialCode = D.GljCode
WHERE D.RationID = @RationId AND D.Symbol <> 4 AND NOT (D.CalState = 0 AND RTRIM(ISNULL(D.Team, '')) <> '') ORDER BY D.SmallOrder
GO
CREATE PROCEDURE dbo.PR_ProjRationDetail_SelectRationDetail_Road @RationId int, @DiffPrice decimal(18,4) OUTPUT,
    @ManualTotal decimal(18,4) OUTPUT, @MaterialTotal decimal(18,4) OUTPUT, @MachineTotal decimal(18,4) OUTPUT, @OtherTotal decimal(18,4) OUTPUT,
    @NotFeeMaterial decimal(18,4) OUTPUT, @SemiFee decimal(18,4) OUTPUT AS
EXEC dbo.PR_ProjRationDetail_SelectRationDetail NULL, @RationId, @DiffPrice OUTPUT, @ManualTotal OUTPUT, @MaterialTotal OUTPUT, @MachineTotal OUTPUT,
    @OtherTotal OUTPUT, @NotFeeMaterial OUTPUT, @SemiFee OUTPUT
GO
-- Semi-prices: every line takes the current price of its code; then the semi-prices to compute (PriceCode, FeeSortID).
CREATE PROCEDURE dbo.PR_ProjSemiPrice_ComputeAllPrice AS
UPDATE D SET D.Price = G.Price, D.LimitPrice = G.LimitPrice
FROM dbo.ProjSemiRationDetail D, (SELECT ManualCode AS Code, Price, LimitPrice FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Price, LimitPrice FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Price, LimitPrice FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Price, LimitPrice FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Price, LimitPrice FROM dbo.ProjSemiPrice) G
WHERE G.Code = D.GljCode
SELECT PriceCode, FeeSortID FROM dbo.ProjSemiPrice WHERE FeeSortID IS NOT NULL ORDER BY PriceCode
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_GetPriceFee @PriceCode char(20), @DiffPrice decimal(18,4) OUTPUT, @ManualTotal decimal(18,4) OUTPUT,
    @MaterialTotal decimal(18,4) OUTPUT, @MachineTotal decimal(18,4) OUTPUT, @OtherTotal decimal(18,4) OUTPUT, @NotFeeMaterial decimal(18,4) OUTPUT,
    @SemiFee decimal(18,4) OUTPUT AS
EXEC dbo.PR_Fee_SumLines NULL, NULL, @PriceCode, @DiffPrice OUTPUT, @ManualTotal OUTPUT, @MaterialTotal OUTPUT, @MachineTotal OUTPUT, @OtherTotal OUTPUT,
    @NotFeeMaterial OUTPUT, @SemiFee OUTPUT
GO
-- The fee bases and lines of a semi-price, or of one of its rations per unit (code, Name, Unit, Amount, Price, Total, GljSort, NameNew, NameSort).
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_SelectRationFee @PriceCode char(20), @RationId int, @DiffPrice decimal(18,4) OUTPUT,
    @ManualTotal decimal(18,4) OUTPUT, @MaterialTotal decimal(18,4) OUTPUT, @MachineTotal decimal(18,4) OUTPUT, @OtherTotal decimal(18,4) OUTPUT,
    @NotFeeMaterial decimal(18,4) OUTPUT, @SemiFee decimal(18,4) OUTPUT AS
EXEC dbo.PR_Fee_SumLines NULL, @RationId, @PriceCode, @DiffPrice OUTPUT, @ManualTotal OUTPUT, @MaterialTotal OUTPUT, @MachineTotal OUTPUT,
    @OtherTotal OUTPUT, @NotFeeMaterial OUTPUT, @SemiFee OUTPUT
SELECT D.GljCode AS UserCode, MAX(G.Name) AS Name, D.Unit, SUM(ISNULL(D.NewAmount, 0) * CASE WHEN @RationId IS NULL THEN ISNULL(R.Amount, 0) ELSE 1 END) AS Amount,
    ISNULL(D.Price, 0) AS Price, CAST(SUM(ISNULL(D.NewAmount, 0) * CASE WHEN @RationId IS NULL THEN ISNULL(R.Amount, 0) ELSE 1 END * ISNULL(D.Price, 0)) AS decimal(25,4)) AS Total,
    D.GljSort, MAX(M.NameNew) AS NameNew, MAX(M.NameSort) AS NameSort
FROM dbo.ProjSemiRation R JOIN dbo.ProjSemiRationDetail D ON D.RationID = R.RationID
    LEFT JOIN (SELECT ManualCode AS Code, Name FROM dbo.PriceManual UNION ALL SELECT MaterialCode, Name FROM dbo.PriceMaterial
    UNION ALL SELECT MachineCode, Name FROM dbo.PriceMachine UNION ALL SELECT AssortCode, Name FROM dbo.PriceAssort
    UNION ALL SELECT PriceCode, Name FROM dbo.ProjSemiPrice) G ON G.Code = D.GljCode
    LEFT JOIN dbo.PriceMaterial M ON M.MaterialCode = D.GljCode
WHERE R.PriceCode = RTRIM(@PriceCode) AND (@RationId IS NULL OR R.RationID = @RationId) AND NOT (D.CalState = 0 AND RTRIM(ISNULL(D.Team, '')) <> '')
GROUP BY D.GljCode, D.Unit, ISNULL(D.Price, 0), D.GljSort ORDER BY MIN(D.SmallOrder)
GO
CREATE PROCEDURE dbo.PR_ProjSemiRationDetail_SelectPriceFee @PriceCode char(20), @DiffPrice decimal(18,4) OUTPUT, @ManualTotal decimal(18,4) OUTPUT,
    @MaterialTotal decimal(18,4) OUTPUT, @MachineTotal decimal(18,4) OUTPUT, @OtherTotal decimal(18,4) OUTPUT, @NotFeeMaterial decimal(18,4) OUTPUT,
    @SemiFee decimal(18,4) OUTPUT AS
EXEC dbo.PR_ProjSemiRationDetail_SelectRationFee @PriceCode, NULL, @DiffPrice OUTPUT, @ManualTotal OUTPUT, @MaterialTotal OUTPUT, @MachineTotal OUTPUT,
    @OtherTotal OUTPUT, @NotFeeMaterial OUTPUT, @SemiFee OUTPUT
GO
-- Mixes (配合比): each line takes its labour or material price; a mix with lines costs Σ NewAmount × price, at price and at limit
-- price (the price where that is 0).
CREATE PROCEDURE dbo.PR_PriceAssort_ComputeAllPrice AS
UPDATE D SET D.Price = G.Price, D.LimitPrice = G.LimitPrice
FROM dbo.PriceAssortDetail D, (SELECT ManualCode AS Code, Price, LimitPrice FROM dbo.PriceManual
    UNION ALL SELECT MaterialCode, Price, LimitPrice FROM dbo.PriceMaterial) G
WHERE G.Code = D.DetailCode
UPDATE A SET
    Price = ISNULL((SELECT SUM(ISNULL(D.NewAmount, 0) * D.Price) FROM dbo.PriceAssortDetail D WHERE D.AssortCode = A.AssortCode), 0),
    LimitPrice = ISNULL((SELECT SUM(ISNULL(D.NewAmount, 0) * CASE D.LimitPrice WHEN 0 THEN D.Price ELSE D.LimitPrice END)
        FROM dbo.PriceAssortDetail D WHERE D.AssortCode = A.AssortCode), 0)
FROM dbo.PriceAssort A
WHERE A.AssortCode IN (SELECT AssortCode FROM dbo.PriceAssortDetail)
GO
-- FSD: the machine lines are read at their machines' prices, so these bring the machine prices up to date: before the electricity
-- price (diesel generators), and again after it is written (air compressors and pumps run on it).
CREATE PROCEDURE dbo.PR_PriceMaterialFSD_ComputeD AS
EXEC dbo.PR_PriceMachine_ComputeAllPrice
GO
CREATE PROCEDURE dbo.PR_PriceMaterialFSD_ComputeFS AS
EXEC dbo.PR_PriceMachine_ComputeAllPrice
GO
-- The project's quantity of each resource into the Amount of its price table: Σ over the bill rows of quantity (in the price's unit)
-- × the price's line amount.
CREATE PROCEDURE dbo.PR_Report_SumGlj_WriteAmount AS
DECLARE @A TABLE (Code varchar(20), Amount decimal(24,4))
INSERT @A SELECT PD.GljCode, SUM(ISNULL(T.Amount, 0) * dbo.FUN_GetUnitPreNum(T.Unit) / dbo.FUN_GetUnitPreNum(P.Unit) * PD.Amount)
FROM dbo.ProjTable T, dbo.ProjPrice P, dbo.ProjPriceDetail PD WHERE P.PriceID = T.PriceID AND PD.PriceID = P.PriceID GROUP BY PD.GljCode
UPDATE X SET Amount = ISNULL((SELECT A.Amount FROM @A A WHERE A.Code = X.ManualCode), 0) FROM dbo.PriceManual X
UPDATE X SET Amount = ISNULL((SELECT A.Amount FROM @A A WHERE A.Code = X.MaterialCode), 0) FROM dbo.PriceMaterial X
UPDATE X SET Amount = ISNULL((SELECT A.Amount FROM @A A WHERE A.Code = X.MachineCode), 0) FROM dbo.PriceMachine X
UPDATE X SET Amount = ISNULL((SELECT A.Amount FROM @A A WHERE A.Code = X.AssortCode), 0) FROM dbo.PriceAssort X
UPDATE X SET Amount = ISNULL((SELECT A.Amount FROM @A A WHERE A.Code = X.PriceCode), 0) FROM dbo.ProjSemiPrice X
GO

-- bill of quantities page (PPriceCtr)
-- ReplaceAssort: per library and ration code, each mix ratio the project's rations use and the one chosen to replace it.
CREATE TABLE dbo.ItemAssortChange (RationSort int NOT NULL, RationCode varchar(50) NOT NULL, AssortCode varchar(20) NOT NULL,
    AssortCodeChange varchar(20) NULL, PRIMARY KEY (RationSort, RationCode, AssortCode))
GO

-- ItemReports rows of 015 (WaterCost.ReportList)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-01、工程量清单报价总表', 501, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-02、总说明', 502, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-03-1、工程项目总价表', 503, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-03、工程项目总价表', 504, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-03、工程项目总价表(格式2)', 505, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-04-1、分类分项工程量清单计价表(含设备价)', 506, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-04-1、分类分项工程量清单计价表(含设备价)格式1', 507, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-04、分类分项工程量清单计价表', 508, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-04、分类分项工程量清单计价表(格式1)', 509, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-05、措施项目清单计价表', 510, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-06、其他项目清单计价表', 511, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-07、零星工作项目计价表', 512, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-08、工程单价汇总表', 513, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-08、工程单价汇总表（仅安装）', 514, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-08、工程量清单单价组合表', 515, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-09、工程单价费(税)率汇总表', 516, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-09、工程单价费(税)率汇总表(格式1)', 517, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-10、投标人生产电、风、水、砂石基础单价汇总表', 518, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-11、混凝土配合比材料费表', 519, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-11、混凝土（砂浆）配合比材料费表（格式1）', 520, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-12、招标人供应材料价格汇总表', 521, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-13、投标人自行采购主要材料预算价格汇总表', 522, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-14、招标人提供施工机械台时(班)费汇总表', 523, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-15-1、投标人自备施工机械台时(班)费汇总表(格式1)', 524, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-15-2、施工机械台时(班)费汇总表', 525, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-15-3、施工机械台时(班)费汇总表(格式1)', 526, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-15、投标人自备施工机械台时(班)费汇总表', 527, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-16、单价分析表', 528, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-17、单价分析表(1)', 529, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-18、措施项目分解表', 530, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'5.2.1-19、措施项目清单表(总价承包)', 531, 1)
GO

-- ItemReports rows of 002 and 011 (a report is listed only when its Name has a row)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES ('B04、价差明细', 40, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES ('B04、价差明细（甲供材料明细）', 41, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES ('B04-05、价差明细(表尾增加主材)', 45, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES ('B06、价差明细(电价差,油料价差,不计费机械燃油价差,其他价差)及单耗表格 格式1', 60, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES ('B07、价差明细(电价差,油料价差,不计费机械燃油价差,其他价差)及单耗表格 格式2', 70, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES ('B09、子单价分析表', 90, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES ('B10、单价分析表(定额单列，主材单列)', 100, 1)

-- ItemReports rows of 008 (WaterCost.ReportXtra)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'A02、工程量清单汇总表(含设备价)', 801, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'A03、工程量清单表', 802, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'A04、工程量清单(含设备价)', 803, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'A05、总价承包项目分解表', 804, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B01、常规格式1', 805, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B01、常规格式1(人工及材料补差单列)', 806, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B01、常规格式1(葛洲坝国外标特殊格式)', 807, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B02、常规格式2', 808, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B02、常规格式2（耗量提效系数）', 809, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B03、设备安装(主材明细)', 810, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B05-1、表尾增加主材列表', 811, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B05-1、表尾增加主材列表(格式1)', 812, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B05-2、表尾增加主材列表(格式2)', 813, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B05、表尾增加主材列表', 814, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B05、表尾增加主材列表(混凝土拌合物特殊格式)', 815, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'B05、表尾增加主材列表(混凝土拌合物特殊格式02)', 816, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'C01、分组工程报价组成表(按清单分组)', 817, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'C02-1、分组工程报价组成表(按清单打印)格式2', 818, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'C02-1、分组工程报价组成表(按清单打印)格式3', 819, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'C02-2、分部(分项)工程单价分析表', 820, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'C02、分组工程报价组成表(按清单打印)', 821, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'C03、工程单价汇总表(全部清单)', 822, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'C04、工程单价汇总表(套单价清单)', 823, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'C05、中间单价汇总表', 824, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D01-1、人工单价表', 825, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D01、人工预算单价计算表', 826, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D02、材料单价计算表', 827, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D03-1、施工机械台(组)班(时)费用计算表(格式1)', 828, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D03、施工机械台(组)班(时)费用计算表', 829, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D04、混凝土及砂浆配合比计算表', 830, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D04、混凝土及砂浆配合比计算表(按清单打印)', 831, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D07、计日工人工单价计算表', 832, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D08、计日工材料单价计算表', 833, 1)
INSERT dbo.ItemReports (Name, SmallOrder, IsPrint) VALUES (N'D09、计日工机械单价计算表', 834, 1)
GO

-- price analysis reports (008 B01-B05; also called by 011, 015, 002)
-- The bill lines that use a price, in bill order, for the price analysis reports: @Lx 0 all, 1 the group (ProjTableSort) @Id,
-- 2 the fee category @Id, 3 the price @Id, 4 the category type (FetchFeeSortType) @Id. @Repeat (each use printed) is the caller's.
CREATE PROCEDURE dbo.PR_Report_ProjPrice @Repeat int, @Lx int, @Id int AS
SELECT P.PriceID, P.PriceCode, P.Name, P.Unit, P.Unit AS DeUnit, P.Price, ISNULL(P.FeeSortID, -1) AS FeeSortID, P.ConstructPlan,
    T.SortID, T.TreeID, T.Code, T.ItemCode, T.Amount
FROM dbo.ProjTable T JOIN dbo.ProjPrice P ON P.PriceID = T.PriceID JOIN dbo.ProjTableSort S ON S.SortID = T.SortID
    LEFT JOIN dbo.ItemFetchFeeSort F ON F.FeeSortID = P.FeeSortID
WHERE @Lx = 0 OR (@Lx = 1 AND T.SortID = @Id) OR (@Lx = 2 AND P.FeeSortID = @Id) OR (@Lx = 3 AND P.PriceID = @Id)
    OR (@Lx = 4 AND F.FetchFeeSortType = @Id)
ORDER BY S.SmallOrder, S.SortID, T.TreeCode
GO
-- A unit without its leading number ('100m3' gives 'm3').
CREATE FUNCTION dbo.FUN_GetUnitMain (@Unit varchar(50)) RETURNS varchar(50) AS
BEGIN
    DECLARE @i int
    SET @i = 0
    WHILE @i < LEN(ISNULL(@Unit, '')) AND CHARINDEX(SUBSTRING(@Unit, @i + 1, 1), '0123456789.') > 0 SET @i = @i + 1
    RETURN SUBSTRING(ISNULL(@Unit, ''), @i + 1, 50)
END
GO

-- 分组工程报价组成表 and 工程单价汇总表 (008 C01-C05, 015 5.2.1-08/-10)
-- A price's machine lines split into their classes (@Kind 1 一类费, 3 三类费, else 二类费), Σ amount × the machine's class total
-- per unit of the price; and the name of the category's fee on {机械使用费}, which the class totals divide.
CREATE PROCEDURE dbo.PR_Report_SumProjPriceOnePrice @PriceId int, @Kind int AS
SELECT SUM(PD.Amount * CASE @Kind WHEN 1 THEN M.OneTotol WHEN 3 THEN M.ThreeTotol ELSE M.TwoTotol END) AS Total,
    (SELECT TOP 1 F.Name FROM dbo.ProjPrice P, dbo.ItemFetchFee F WHERE P.PriceID = @PriceId AND F.FeeSortID = P.FeeSortID
        AND F.CalBase = '{机械使用费}' ORDER BY F.TreeCode) AS Name
FROM dbo.ProjPriceDetail PD, dbo.PriceMachine M WHERE PD.PriceID = @PriceId AND M.MachineCode = PD.GljCode
GO
-- The same for a semi-price (砂石料, 中间单价) by its code.
CREATE PROCEDURE dbo.PR_Report_SumProjPriceOnePrice_semiRation @PriceCode varchar(20), @Kind int AS
SELECT SUM(ISNULL(D.NewAmount, 0) * ISNULL(R.Amount, 0) * CASE @Kind WHEN 1 THEN M.OneTotol WHEN 3 THEN M.ThreeTotol ELSE M.TwoTotol END) AS Total,
    (SELECT TOP 1 F.Name FROM dbo.ProjSemiPrice P, dbo.ItemFetchFee F WHERE P.PriceCode = @PriceCode AND F.FeeSortID = P.FeeSortID
        AND F.CalBase = '{机械使用费}' ORDER BY F.TreeCode) AS Name
FROM dbo.ProjSemiRation R, dbo.ProjSemiRationDetail D, dbo.PriceMachine M
WHERE R.PriceCode = @PriceCode AND D.RationID = R.RationID AND M.MachineCode = D.GljCode
GO

-- base price reports (mixes and machines)
-- A mix's lines: DetailCode, Unit, Price, LimitPrice, NewAmount and Total (NewAmount × Price).
CREATE PROCEDURE dbo.PR_Report_AssortDetail_SelectALL @AssortCode varchar(20) AS
SELECT DetailCode, Unit, Price, LimitPrice, ISNULL(NewAmount, 0) AS NewAmount, ISNULL(NewAmount, 0) * Price AS Total
FROM dbo.PriceAssortDetail WHERE AssortCode = @AssortCode
GO
-- The materials the mixes use, once per code and unit: DetailCode, Name, Unit.
CREATE PROCEDURE dbo.PR_Report_AssortSelectDistinctDetail AS
SELECT DISTINCT D.DetailCode, ISNULL(M.Name, D.DetailCode) AS Name, D.Unit
FROM dbo.PriceAssortDetail D LEFT JOIN dbo.PriceMaterial M ON M.MaterialCode = D.DetailCode ORDER BY D.DetailCode, D.Unit
GO
-- The machines the rations (lines outside a team or of a computed team, not deleted) and semi prices use.
CREATE PROCEDURE dbo.PR_Report_PriceMachineSelectAllMachineUsed AS
SELECT * FROM dbo.PriceMachine
WHERE (MachineCode IN (SELECT GljCode FROM dbo.ProjRationDetail WHERE (Team = '' OR (Team <> '' AND CalState = 1)) AND Symbol <> 4)
    OR MachineCode IN (SELECT GljCode FROM dbo.ProjSemiRationDetail)) AND Unit NOT IN ('%', '元')
ORDER BY MachineCode
GO
-- The fee columns of the machine reports (Code, Name, Price, Unit, Sort: 10 first class, 20 labour, 30 material, 40 third class).
-- @lx 1 each line, 2 the first and third class lines with 人工费 (RGF) and 材料费 (CLF) summed, 3 the class totals A, B, C.
CREATE PROCEDURE dbo.PR_Report_PriceMachineSelectDistinctDetail @lx int AS
IF @lx = 3
    SELECT 'A' AS Code, '一类费用' AS Name, 1.0 AS Price, '元' AS Unit, 10 AS Sort
    UNION ALL SELECT 'B', '二类费用', 1.0, '元', 20 UNION ALL SELECT 'C', '三类费用', 1.0, '元', 40
ELSE
    SELECT Code, Name, Price, Unit, Sort FROM (
        SELECT D.DetailCode AS Code, MAX(ISNULL(R.Name, M.Name)) AS Name, MAX(D.Price) AS Price, MAX(D.Unit) AS Unit,
            MIN(CASE WHEN D.Type = 1 THEN 10 WHEN D.Type = 3 THEN 40 WHEN R.ManualCode IS NULL THEN 30 ELSE 20 END) AS Sort
        FROM dbo.PriceMachineDetail D LEFT JOIN dbo.PriceManual R ON R.ManualCode = D.DetailCode
            LEFT JOIN dbo.PriceMaterial M ON M.MaterialCode = D.DetailCode
        WHERE @lx = 1 OR D.Type <> 2 GROUP BY D.DetailCode
        UNION SELECT 'RGF', '人工费', 1.0, '元', 20 FROM dbo.PriceMachineDetail WHERE @lx = 2 AND Type = 2 AND DetailCode IN (SELECT ManualCode FROM dbo.PriceManual)
        UNION SELECT 'CLF', '材料费', 1.0, '元', 30 FROM dbo.PriceMachineDetail WHERE @lx = 2 AND Type = 2 AND DetailCode NOT IN (SELECT ManualCode FROM dbo.PriceManual)
    ) F ORDER BY Sort, Code
GO
-- A machine's lines: DetailCode, Amount, Total (NewAmount × Price).
CREATE PROCEDURE dbo.PR_Report_PriceMachineDetail_SelectAll @MachineCode varchar(20) AS
SELECT DetailCode, ISNULL(NewAmount, 0) AS Amount, ISNULL(NewAmount, 0) * Price AS Total FROM dbo.PriceMachineDetail WHERE MachineCode = @MachineCode
GO
-- The same with the second class labour lines summed as RGF and its material lines as CLF.
CREATE PROCEDURE dbo.PR_Report_PriceMachineDetail_SelectAllSumManualMaterial @MachineCode varchar(20) AS
SELECT DetailCode, ISNULL(NewAmount, 0) AS Amount, ISNULL(NewAmount, 0) * Price AS Total FROM dbo.PriceMachineDetail
WHERE MachineCode = @MachineCode AND Type <> 2
UNION ALL SELECT Code, 0, SUM(Total) FROM (SELECT CASE WHEN DetailCode IN (SELECT ManualCode FROM dbo.PriceManual) THEN 'RGF' ELSE 'CLF' END AS Code,
    ISNULL(NewAmount, 0) * Price AS Total FROM dbo.PriceMachineDetail WHERE MachineCode = @MachineCode AND Type = 2) S GROUP BY Code
GO

-- bill of quantities reports (工程量清单, A03/A04)
-- The bill's rows for the bill of quantities: every row of ProjTable but those under a lump-sum (Contract) item, whose
-- breakdown the 总价承包项目分解表 lists; callers filter on SortID.
CREATE PROCEDURE dbo.PR_ProjTable_SelectAllContract AS
SELECT A.* FROM dbo.ProjTable A WHERE NOT EXISTS (SELECT * FROM dbo.ProjTable C WHERE C.SortID = A.SortID AND C.Contract = 1
    AND LEN(A.TreeCode) > LEN(C.TreeCode) AND LEFT(A.TreeCode, LEN(C.TreeCode)) = C.TreeCode)
ORDER BY A.SortID, A.TreeCode
GO
