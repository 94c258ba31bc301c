-- WaterCostFoundation: ration libraries, resource bases, fee templates and application users, at FVer 201603.
-- Procedures are written from their callers in 014 (column order = the classes' Col constants).
CREATE DATABASE WaterCostFoundation
GO
USE WaterCostFoundation
GO

-- ---------------------------------------------------------------- tables

CREATE TABLE dbo.Options (OptionKey varchar(50) NOT NULL PRIMARY KEY, OptionValue varchar(500) NULL)
CREATE TABLE dbo.SoftUser (UserName varchar(50) NOT NULL PRIMARY KEY, PassW varchar(50) NULL, Ability int NOT NULL DEFAULT 0, Memo varchar(100) NULL)
CREATE TABLE dbo.FoundationRationSort (RationSort int NOT NULL PRIMARY KEY, SortIndex int NULL, Name varchar(100) NULL, Memo varchar(500) NULL)
CREATE TABLE dbo.FoundationRationChapter (TreeID int NOT NULL PRIMARY KEY, TreeCode varchar(100) NULL, RationSort int NOT NULL,
    Name varchar(100) NULL, [Range] varchar(500) NULL, Content varchar(500) NULL)
CREATE TABLE dbo.FoundationRation (RationSort int NOT NULL, RationCode varchar(20) NOT NULL, TreeID int NULL, Name varchar(200) NULL,
    Unit varchar(40) NULL, NumberSort varchar(50) NULL, Number decimal(18,3) NULL, Spell varchar(200) NOT NULL DEFAULT '',
    PRIMARY KEY (RationSort, RationCode))
-- GljType: 1 labour, 2 material, 4 machine, 32 constant, 64 semi-product (006 InsertDetailDlg)
CREATE TABLE dbo.FoundationRationDetail (ID int IDENTITY(1,1) NOT NULL PRIMARY KEY, RationSort int NOT NULL, RationCode varchar(20) NOT NULL,
    DetailCode varchar(20) NOT NULL, Unit varchar(20) NULL, Amount decimal(18,4) NULL, Team varchar(50) NULL, GljType int NULL)
CREATE TABLE dbo.GljConst (Sort int NOT NULL, GljCode varchar(20) NOT NULL, Name varchar(100) NULL, Unit varchar(20) NULL)
CREATE TABLE dbo.GljManual (RationSort int NOT NULL, GljCode varchar(20) NOT NULL, Name varchar(100) NULL, Unit varchar(20) NULL,
    Memo varchar(200) NULL, Spell varchar(100) NOT NULL DEFAULT '', PRIMARY KEY (RationSort, GljCode))
CREATE TABLE dbo.GljMaterialSort (TreeID int NOT NULL PRIMARY KEY, TreeCode varchar(100) NULL, Name varchar(100) NULL)
CREATE TABLE dbo.GljMaterial (GljCode varchar(20) NOT NULL PRIMARY KEY, TreeID int NULL, Name varchar(100) NULL, NameNew varchar(100) NULL,
    NameSort varchar(100) NULL, Spell varchar(100) NOT NULL DEFAULT '', Unit varchar(20) NULL, Price decimal(18,4) NULL)
CREATE TABLE dbo.GljMaterialPriceType (Sort int NOT NULL PRIMARY KEY, Name varchar(100) NULL)
CREATE TABLE dbo.GljMaterialPriceTable (SortID int NOT NULL, GljCode varchar(20) NOT NULL, Price decimal(18,4) NULL, PRIMARY KEY (SortID, GljCode))
CREATE TABLE dbo.GljMaterialCalTempletSort (CalSortID int NOT NULL PRIMARY KEY, PriceFormula varchar(150) NULL, CalSort varchar(150) NULL)
CREATE TABLE dbo.GljMaterialCalTemplet (CalSortID int NOT NULL, OrderID int NULL, ItemName varchar(50) NOT NULL, Unit varchar(20) NULL,
    PRIMARY KEY (CalSortID, ItemName))
CREATE TABLE dbo.GljSemi (RationSort int NOT NULL, GljCode varchar(20) NOT NULL, Name varchar(100) NULL, Spell varchar(100) NOT NULL DEFAULT '',
    Unit varchar(20) NULL, PRIMARY KEY (RationSort, GljCode))
CREATE TABLE dbo.GljMachineSort (TreeID int NOT NULL PRIMARY KEY, TreeCode varchar(100) NULL, RationSort int NOT NULL, Name varchar(100) NULL)
CREATE TABLE dbo.GljMachine (RationSort int NOT NULL, GljCode varchar(20) NOT NULL, TreeID int NULL, Name varchar(100) NULL,
    NumberSort varchar(100) NULL, NumberSortGG varchar(100) NULL, Number decimal(18,4) NULL, Spell varchar(100) NOT NULL DEFAULT '',
    Unit varchar(20) NULL, MachineType varchar(100) NULL, MachineYear int NULL, MachineFactory varchar(100) NULL,
    MachineVolum decimal(18,4) NULL, MachineWeight decimal(18,4) NULL, Price decimal(18,4) NULL, IsChange bit NULL, Memo varchar(50) NULL,
    PRIMARY KEY (RationSort, GljCode))
CREATE TABLE dbo.GljMachineDetail (RationSort int NOT NULL, MachineCode varchar(20) NOT NULL, DetailCode varchar(20) NOT NULL,
    Unit varchar(20) NULL, Type int NULL, Amount decimal(24,4) NULL, PRIMARY KEY (RationSort, MachineCode, DetailCode))
CREATE TABLE dbo.GljMachineOneNumSort (OneNumSortID int NOT NULL PRIMARY KEY, RationSort int NOT NULL, OneNumSort varchar(100) NULL)
CREATE TABLE dbo.GljMachineOneNum (OneNumSortID int NOT NULL, MachineCode varchar(20) NOT NULL, OneNum decimal(18,4) NULL,
    TwoNum decimal(18,4) NULL, ThreeNum decimal(18,4) NULL, PRIMARY KEY (OneNumSortID, MachineCode))
CREATE TABLE dbo.GljAssortSort (TreeID int NOT NULL PRIMARY KEY, TreeCode varchar(100) NULL, RationSort int NOT NULL, Name varchar(100) NULL)
CREATE TABLE dbo.GljAssort (RationSort int NOT NULL, GljCode varchar(20) NOT NULL, TreeID int NULL, Name varchar(100) NULL,
    Spell varchar(100) NOT NULL DEFAULT '', Unit varchar(20) NULL, EngineerDepart varchar(100) NULL, ConcreteGrade varchar(100) NULL,
    CementGrade varchar(100) NULL, MixtureRatio varchar(100) NULL, WaterCementRatio varchar(100) NULL, DiposeRatio varchar(100) NULL,
    Price decimal(18,4) NULL, Memo varchar(200) NULL, PRIMARY KEY (RationSort, GljCode))
CREATE TABLE dbo.GljAssortDetail (RationSort int NOT NULL, AssortCode varchar(20) NOT NULL, DetailCode varchar(20) NOT NULL,
    Unit varchar(20) NULL, Amount decimal(18,4) NULL, PRIMARY KEY (RationSort, AssortCode, DetailCode))
CREATE TABLE dbo.RationAdjustSort (ChangeID int NOT NULL PRIMARY KEY, RationSort int NOT NULL, Name varchar(100) NULL)
CREATE TABLE dbo.RationAdjustMethod (MethodId int NOT NULL PRIMARY KEY, ChangeID int NOT NULL, Name varchar(100) NULL, Number decimal(18,4) NULL)
CREATE TABLE dbo.RationAdjustNumber (NumberID int NOT NULL PRIMARY KEY, MethodId int NOT NULL, SmallOrder int NULL, GljCodeOld varchar(20) NULL,
    Sign varchar(10) NULL, GljCodeNew varchar(20) NULL)
CREATE TABLE dbo.RationAdjustRange (RangeID int NOT NULL PRIMARY KEY, ChangeID int NOT NULL, RationBegin varchar(30) NULL, RationEnd varchar(30) NULL)
CREATE TABLE dbo.tblFeeSort (RationSort int NOT NULL PRIMARY KEY, Name varchar(100) NULL, Memo varchar(200) NULL)
CREATE TABLE dbo.FetchFeeSort (FeeSortID int IDENTITY(1,1) NOT NULL PRIMARY KEY, RationSort int NOT NULL, FeeSort varchar(50) NULL,
    CalFormula varchar(200) NULL, FetchFeeSortType int NULL, EgType int NULL)
CREATE TABLE dbo.FetchFee (TreeID int IDENTITY(1,1) NOT NULL PRIMARY KEY, FeeSortID int NOT NULL, TreeCode varchar(100) NULL,
    UserCode varchar(50) NULL, Name varchar(50) NULL, Unit varchar(20) NULL, CalBase varchar(200) NULL, Fee decimal(18,4) NULL, IsShow bit NULL)
CREATE TABLE dbo.FetchFeeEgTypeDic (RationSort int NOT NULL, EgType int NOT NULL, SameType int NULL, EgTypeName varchar(100) NULL)
CREATE TABLE dbo.CellPar (CellName varchar(100) NOT NULL, CellParName varchar(100) NOT NULL, Memo varchar(200) NULL, ReportType varchar(20) NULL)
CREATE TABLE dbo.MatchColWith (ColName varchar(50) NOT NULL, MatchWith varchar(200) NULL)
CREATE TABLE dbo.ProjReportBak (ReportId int IDENTITY(1,1) NOT NULL PRIMARY KEY, ReportFileName varchar(50) NULL, Memo varchar(100) NULL, FileChars image NULL)
GO

-- ---------------------------------------------------------------- seed

INSERT dbo.Options (OptionKey, OptionValue) VALUES ('FVer', '201603')
-- Ability bits: 1 edit foundation, 2 change password, 4 new project
INSERT dbo.SoftUser (UserName, PassW, Ability, Memo) VALUES ('admin', '', 7, '')
GO

-- ---------------------------------------------------------------- procedures

-- Name = '<RationSort>*<Name>' for each library (013 RationDlg lists a library when its row is here)
CREATE PROCEDURE dbo.dt_getobjwith_u AS
SELECT CAST(CAST(RationSort AS varchar(10)) + '*' + Name AS varchar(120)) AS Name FROM dbo.FoundationRationSort
GO

-- SoftUser (SystemUser)
CREATE PROCEDURE dbo.PR_SoftUser_SelectAll AS
SELECT UserName, PassW, Ability, Memo FROM dbo.SoftUser ORDER BY UserName
GO
CREATE PROCEDURE dbo.PR_SoftUser_Insert @UserName varchar(50), @PassW varchar(50), @Ability int, @Memo varchar(100) AS
INSERT dbo.SoftUser (UserName, PassW, Ability, Memo) VALUES (@UserName, @PassW, @Ability, @Memo)
GO
CREATE PROCEDURE dbo.PR_SoftUser_Update @UserName varchar(50), @Ability int, @Memo varchar(100) AS
UPDATE dbo.SoftUser SET Ability = @Ability, Memo = @Memo WHERE UserName = @UserName
GO
CREATE PROCEDURE dbo.PR_SoftUser_Delete @UserName varchar(50) AS
DELETE FROM dbo.SoftUser WHERE UserName = @UserName
GO
CREATE PROCEDURE dbo.PR_SoftUser_UpdatePassWord @UserName varchar(50), @NewPass varchar(50) AS
UPDATE dbo.SoftUser SET PassW = @NewPass WHERE UserName = @UserName
GO

-- FoundationRationSort (RationSort); deleting a library deletes its data
CREATE PROCEDURE dbo.PR_FoundationRationSort_SelectAll AS
SELECT RationSort, SortIndex, Name, Memo FROM dbo.FoundationRationSort ORDER BY SortIndex
GO
CREATE PROCEDURE dbo.PR_FoundationRationSort_NextId AS
SELECT MAX(RationSort) + 1 FROM dbo.FoundationRationSort
GO
CREATE PROCEDURE dbo.PR_FoundationRationSort_Insert @RationSort int, @SortIndex int, @Name varchar(100), @Memo varchar(500) AS
INSERT dbo.FoundationRationSort (RationSort, SortIndex, Name, Memo) VALUES (@RationSort, @SortIndex, @Name, @Memo)
GO
CREATE PROCEDURE dbo.PR_FoundationRationSort_Update @RationSort int, @SortIndex int, @Name varchar(100), @Memo varchar(500) AS
UPDATE dbo.FoundationRationSort SET SortIndex = @SortIndex, Name = @Name, Memo = @Memo WHERE RationSort = @RationSort
GO
CREATE PROCEDURE dbo.PR_FoundationRationSort_Delete @RationSort int AS
DELETE FROM dbo.FoundationRationDetail WHERE RationSort = @RationSort
DELETE FROM dbo.FoundationRation WHERE RationSort = @RationSort
DELETE FROM dbo.FoundationRationChapter WHERE RationSort = @RationSort
DELETE FROM dbo.GljManual WHERE RationSort = @RationSort
DELETE FROM dbo.GljSemi WHERE RationSort = @RationSort
DELETE FROM dbo.GljMachineOneNum WHERE OneNumSortID IN (SELECT OneNumSortID FROM dbo.GljMachineOneNumSort WHERE RationSort = @RationSort)
DELETE FROM dbo.GljMachineOneNumSort WHERE RationSort = @RationSort
DELETE FROM dbo.GljMachineDetail WHERE RationSort = @RationSort
DELETE FROM dbo.GljMachine WHERE RationSort = @RationSort
DELETE FROM dbo.GljMachineSort WHERE RationSort = @RationSort
DELETE FROM dbo.GljAssortDetail WHERE RationSort = @RationSort
DELETE FROM dbo.GljAssort WHERE RationSort = @RationSort
DELETE FROM dbo.GljAssortSort WHERE RationSort = @RationSort
DELETE FROM dbo.RationAdjustNumber WHERE MethodId IN (SELECT M.MethodId FROM dbo.RationAdjustMethod M, dbo.RationAdjustSort S
    WHERE M.ChangeID = S.ChangeID AND S.RationSort = @RationSort)
DELETE FROM dbo.RationAdjustMethod WHERE ChangeID IN (SELECT ChangeID FROM dbo.RationAdjustSort WHERE RationSort = @RationSort)
DELETE FROM dbo.RationAdjustRange WHERE ChangeID IN (SELECT ChangeID FROM dbo.RationAdjustSort WHERE RationSort = @RationSort)
DELETE FROM dbo.RationAdjustSort WHERE RationSort = @RationSort
DELETE FROM dbo.FetchFee WHERE FeeSortID IN (SELECT FeeSortID FROM dbo.FetchFeeSort WHERE RationSort = @RationSort)
DELETE FROM dbo.FetchFeeSort WHERE RationSort = @RationSort
DELETE FROM dbo.FoundationRationSort WHERE RationSort = @RationSort
GO

-- FoundationRationChapter (TreeCode: 4 characters per level)
CREATE PROCEDURE dbo.PR_FoundationRationChapter_SelectAllWRationSortLogic @RationSort int AS
SELECT TreeID, TreeCode, Name, [Range], Content FROM dbo.FoundationRationChapter WHERE RationSort = @RationSort ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_FoundationRationChapter_NextId AS
SELECT MAX(TreeID) + 1 FROM dbo.FoundationRationChapter
GO
CREATE PROCEDURE dbo.PR_FoundationRationChapter_MaxLevel @RationSort int AS
SELECT MAX(LEN(TreeCode)) / 4 - 1 FROM dbo.FoundationRationChapter WHERE RationSort = @RationSort
GO
CREATE PROCEDURE dbo.PR_FoundationRationChapter_Insert @TreeID int, @TreeCode varchar(100), @RationSort int, @Name varchar(100),
    @Range varchar(500), @Content varchar(500) AS
INSERT dbo.FoundationRationChapter (TreeID, TreeCode, RationSort, Name, [Range], Content) VALUES (@TreeID, @TreeCode, @RationSort, @Name, @Range, @Content)
GO
CREATE PROCEDURE dbo.PR_FoundationRationChapter_Update @TreeID int, @TreeCode varchar(100), @RationSort int, @Name varchar(100),
    @Range varchar(500), @Content varchar(500) AS
UPDATE dbo.FoundationRationChapter SET TreeCode = @TreeCode, RationSort = @RationSort, Name = @Name, [Range] = @Range, Content = @Content
WHERE TreeID = @TreeID
GO
CREATE PROCEDURE dbo.PR_FoundationRationChapter_Delete @TreeID int AS
DELETE FROM dbo.FoundationRationChapter WHERE TreeID = @TreeID
GO

-- FoundationRation (the code column is named GljCode, as 006's page search filters on it)
CREATE PROCEDURE dbo.PR_FoundationRation_SelectAll @RationSort int AS
SELECT TreeID, RationCode AS GljCode, Name, Unit, NumberSort, Number, Spell FROM dbo.FoundationRation WHERE RationSort = @RationSort ORDER BY RationCode
GO
CREATE PROCEDURE dbo.PR_FoundationRation_GetNumberSort AS
SELECT DISTINCT NumberSort FROM dbo.FoundationRation WHERE NumberSort IS NOT NULL AND NumberSort <> '' ORDER BY NumberSort
GO
CREATE PROCEDURE dbo.PR_FoundationRation_Insert @TreeID int, @RationSort int, @RationCode varchar(20), @Name varchar(200), @Unit varchar(40),
    @NumberSort varchar(50), @Number decimal(18,3) AS
INSERT dbo.FoundationRation (RationSort, RationCode, TreeID, Name, Unit, NumberSort, Number)
VALUES (@RationSort, @RationCode, @TreeID, @Name, @Unit, @NumberSort, @Number)
GO
CREATE PROCEDURE dbo.PR_FoundationRation_Update @TreeID int, @RationSort int, @RationCode varchar(20), @Name varchar(200), @Unit varchar(40),
    @NumberSort varchar(50), @Number decimal(18,3), @RationCodeOld varchar(20) AS
UPDATE dbo.FoundationRation SET RationCode = @RationCode, TreeID = @TreeID, Name = @Name, Unit = @Unit, NumberSort = @NumberSort, Number = @Number
WHERE RationSort = @RationSort AND RationCode = @RationCodeOld
IF @RationCode <> @RationCodeOld
    UPDATE dbo.FoundationRationDetail SET RationCode = @RationCode WHERE RationSort = @RationSort AND RationCode = @RationCodeOld
GO
CREATE PROCEDURE dbo.PR_FoundationRation_Delete @RationSort int, @RationCode varchar(20) AS
DELETE FROM dbo.FoundationRationDetail WHERE RationSort = @RationSort AND RationCode = @RationCode
DELETE FROM dbo.FoundationRation WHERE RationSort = @RationSort AND RationCode = @RationCode
GO
-- rations of a library under chapter @TreeID and its sub-chapters, columns as PR_FoundationRation_SelectAll (013 RationDlg)
CREATE PROCEDURE dbo.PR_GljMaterialCalTemplet_SelectAllWCalSortIDLogic @RationSort int, @TreeID int AS
SELECT R.TreeID, R.RationCode, R.Name, R.Unit, R.NumberSort, R.Number, R.Spell
FROM dbo.FoundationRation R, dbo.FoundationRationChapter C, dbo.FoundationRationChapter P
WHERE R.RationSort = @RationSort AND C.TreeID = R.TreeID AND P.TreeID = @TreeID AND LEFT(C.TreeCode, LEN(P.TreeCode)) = P.TreeCode
ORDER BY R.RationCode
GO

-- FoundationRationDetail, class written from here: constructor (ration, gljCode); Shared Teams from _GetTeams.
-- columns: 0 RationCode, 1 ID, 2 DetailCode, 3 Name, 4 Unit, 5 Amount, 6 Team, 7 GljType
CREATE PROCEDURE dbo.PR_FoundationRationDetail_SelectAll @RationSort int, @RationCode varchar(20) AS
SELECT D.RationCode, D.ID, D.DetailCode, CAST(CASE D.GljType
        WHEN 1 THEN (SELECT Name FROM dbo.GljManual M WHERE M.RationSort = D.RationSort AND M.GljCode = D.DetailCode)
        WHEN 2 THEN (SELECT Name FROM dbo.GljMaterial M WHERE M.GljCode = D.DetailCode)
        WHEN 4 THEN (SELECT Name FROM dbo.GljMachine M WHERE M.RationSort = D.RationSort AND M.GljCode = D.DetailCode)
        WHEN 64 THEN (SELECT Name FROM dbo.GljSemi M WHERE M.RationSort = D.RationSort AND M.GljCode = D.DetailCode)
        ELSE (SELECT MAX(Name) FROM dbo.GljConst M WHERE M.GljCode = D.DetailCode) END AS varchar(100)) AS Name,
    D.Unit, D.Amount, D.Team, D.GljType
FROM dbo.FoundationRationDetail D WHERE D.RationSort = @RationSort AND D.RationCode = @RationCode ORDER BY D.ID
GO
-- one column: Team (distinct, non-empty)
CREATE PROCEDURE dbo.PR_FoundationRationDetail_GetTeams AS
SELECT DISTINCT Team FROM dbo.FoundationRationDetail WHERE RTRIM(LTRIM(Team)) <> '' ORDER BY Team
GO
-- @ID OUTPUT: the new row's id
CREATE PROCEDURE dbo.PR_FoundationRationDetail_Insert @ID int OUTPUT, @RationSort int, @RationCode varchar(20), @DetailCode varchar(20),
    @Unit varchar(20), @Amount decimal(18,4), @Team varchar(50), @GljType int AS
INSERT dbo.FoundationRationDetail (RationSort, RationCode, DetailCode, Unit, Amount, Team, GljType)
VALUES (@RationSort, @RationCode, @DetailCode, @Unit, @Amount, @Team, @GljType)
SET @ID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_FoundationRationDetail_Update @ID int, @RationSort int, @RationCode varchar(20), @DetailCode varchar(20),
    @Unit varchar(20), @Amount decimal(18,4), @Team varchar(50), @GljType int AS
UPDATE dbo.FoundationRationDetail SET RationSort = @RationSort, RationCode = @RationCode, DetailCode = @DetailCode, Unit = @Unit,
    Amount = @Amount, Team = @Team, GljType = @GljType
WHERE ID = @ID
GO
CREATE PROCEDURE dbo.PR_FoundationRationDetail_Delete @ID int AS
DELETE FROM dbo.FoundationRationDetail WHERE ID = @ID
GO

-- GljConst
CREATE PROCEDURE dbo.PR_GljConst_SelectAll @Sort int AS
SELECT Sort, GljCode, Name, Unit FROM dbo.GljConst WHERE Sort = @Sort ORDER BY GljCode
GO

-- GljManual
CREATE PROCEDURE dbo.PR_GljManual_SelectAllWRationSortLogic @RationSort int AS
SELECT GljCode, Name, Unit, Spell, Memo FROM dbo.GljManual WHERE RationSort = @RationSort ORDER BY GljCode
GO
CREATE PROCEDURE dbo.PR_GljManual_Insert @RationSort int, @GljCode varchar(20), @Name varchar(100), @Unit varchar(20), @Memo varchar(200) AS
INSERT dbo.GljManual (RationSort, GljCode, Name, Unit, Memo) VALUES (@RationSort, @GljCode, @Name, @Unit, @Memo)
GO
CREATE PROCEDURE dbo.PR_GljManual_Update @RationSort int, @GljCode varchar(20), @Name varchar(100), @Unit varchar(20), @Memo varchar(200),
    @GljCodeOld varchar(20) AS
UPDATE dbo.GljManual SET GljCode = @GljCode, Name = @Name, Unit = @Unit, Memo = @Memo WHERE RationSort = @RationSort AND GljCode = @GljCodeOld
GO
CREATE PROCEDURE dbo.PR_GljManual_Delete @RationSort int, @GljCode varchar(20) AS
DELETE FROM dbo.GljManual WHERE RationSort = @RationSort AND GljCode = @GljCode
GO

-- GljMaterial (one list for all libraries)
CREATE PROCEDURE dbo.PR_GljMaterial_SelectAll AS
SELECT GljCode, TreeID, Name, NameNew, NameSort, Spell, Unit, Price FROM dbo.GljMaterial ORDER BY GljCode
GO
CREATE PROCEDURE dbo.PR_GljMaterial_GetUnit AS
SELECT DISTINCT Unit FROM dbo.GljMaterial WHERE Unit IS NOT NULL ORDER BY Unit
GO
CREATE PROCEDURE dbo.PR_GljMaterial_Insert @GljCode varchar(20), @TreeID int, @Name varchar(100), @NameNew varchar(100), @NameSort varchar(100),
    @Price decimal(18,4), @Unit varchar(20) AS
INSERT dbo.GljMaterial (GljCode, TreeID, Name, NameNew, NameSort, Price, Unit) VALUES (@GljCode, @TreeID, @Name, @NameNew, @NameSort, @Price, @Unit)
GO
CREATE PROCEDURE dbo.PR_GljMaterial_Update @GljCode varchar(20), @TreeID int, @Name varchar(100), @NameNew varchar(100), @NameSort varchar(100),
    @Price decimal(18,4), @Unit varchar(20), @GljCodeOld varchar(20) AS
UPDATE dbo.GljMaterial SET GljCode = @GljCode, TreeID = @TreeID, Name = @Name, NameNew = @NameNew, NameSort = @NameSort, Price = @Price, Unit = @Unit
WHERE GljCode = @GljCodeOld
GO
CREATE PROCEDURE dbo.PR_GljMaterial_Delete @GljCode varchar(20) AS
DELETE FROM dbo.GljMaterial WHERE GljCode = @GljCode
GO

-- GljMaterialSort
CREATE PROCEDURE dbo.PR_GljMaterialSort_SelectAll AS
SELECT TreeID, TreeCode, Name FROM dbo.GljMaterialSort ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_GljMaterialSort_NextId AS
SELECT MAX(TreeID) + 1 FROM dbo.GljMaterialSort
GO
CREATE PROCEDURE dbo.PR_GljMaterialSort_Insert @TreeID int, @TreeCode varchar(100), @Name varchar(100) AS
INSERT dbo.GljMaterialSort (TreeID, TreeCode, Name) VALUES (@TreeID, @TreeCode, @Name)
GO
CREATE PROCEDURE dbo.PR_GljMaterialSort_Update @TreeID int, @TreeCode varchar(100), @Name varchar(100) AS
UPDATE dbo.GljMaterialSort SET TreeCode = @TreeCode, Name = @Name WHERE TreeID = @TreeID
GO
CREATE PROCEDURE dbo.PR_GljMaterialSort_Delete @TreeID int AS
DELETE FROM dbo.GljMaterialSort WHERE TreeID = @TreeID
GO

-- GljSemi
CREATE PROCEDURE dbo.PR_GljSemi_SelectAllWRationSortLogic @RationSort int AS
SELECT GljCode, Name, Spell, Unit FROM dbo.GljSemi WHERE RationSort = @RationSort ORDER BY GljCode
GO
CREATE PROCEDURE dbo.PR_GljSemi_GetUnit AS
SELECT DISTINCT Unit FROM dbo.GljSemi WHERE Unit IS NOT NULL ORDER BY Unit
GO
CREATE PROCEDURE dbo.PR_GljSemi_Insert @RationSort int, @GljCode varchar(20), @Name varchar(100), @Unit varchar(20) AS
INSERT dbo.GljSemi (RationSort, GljCode, Name, Unit) VALUES (@RationSort, @GljCode, @Name, @Unit)
GO
CREATE PROCEDURE dbo.PR_GljSemi_Update @RationSort int, @GljCode varchar(20), @Name varchar(100), @Unit varchar(20), @GljCodeOld varchar(20) AS
UPDATE dbo.GljSemi SET GljCode = @GljCode, Name = @Name, Unit = @Unit WHERE RationSort = @RationSort AND GljCode = @GljCodeOld
GO
CREATE PROCEDURE dbo.PR_GljSemi_Delete @RationSort int, @GljCode varchar(20) AS
DELETE FROM dbo.GljSemi WHERE RationSort = @RationSort AND GljCode = @GljCode
GO

-- GljMachineSort (its next id is PR_GljMachine_NextId)
CREATE PROCEDURE dbo.PR_GljMachineSort_SelectAllWRationSortLogic @RationSort int AS
SELECT TreeID, TreeCode, Name FROM dbo.GljMachineSort WHERE RationSort = @RationSort ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_GljMachine_NextId AS
SELECT MAX(TreeID) + 1 FROM dbo.GljMachineSort
GO
CREATE PROCEDURE dbo.PR_GljMachineSort_MaxLevel @RationSort int AS
SELECT MAX(LEN(TreeCode)) / 4 - 1 FROM dbo.GljMachineSort WHERE RationSort = @RationSort
GO
CREATE PROCEDURE dbo.PR_GljMachineSort_Insert @TreeID int, @TreeCode varchar(100), @RationSort int, @Name varchar(100) AS
INSERT dbo.GljMachineSort (TreeID, TreeCode, RationSort, Name) VALUES (@TreeID, @TreeCode, @RationSort, @Name)
GO
CREATE PROCEDURE dbo.PR_GljMachineSort_Update @TreeID int, @TreeCode varchar(100), @Name varchar(100) AS
UPDATE dbo.GljMachineSort SET TreeCode = @TreeCode, Name = @Name WHERE TreeID = @TreeID
GO
CREATE PROCEDURE dbo.PR_GljMachineSort_Delete @TreeID int AS
DELETE FROM dbo.GljMachineSort WHERE TreeID = @TreeID
GO

-- GljMachine; its details and quantity figures follow a code change or a delete
CREATE PROCEDURE dbo.PR_GljMachine_SelectAllWRationSortLogic @RationSort int AS
SELECT GljCode, TreeID, Name, NumberSort, NumberSortGG, Number, Spell, Unit, MachineType, MachineYear, MachineFactory,
    MachineVolum, MachineWeight, Price, IsChange, Memo
FROM dbo.GljMachine WHERE RationSort = @RationSort ORDER BY GljCode
GO
CREATE PROCEDURE dbo.PR_GljMachine_Insert @RationSort int, @GljCode varchar(20), @TreeID int, @Name varchar(100), @numbersort varchar(100),
    @numbersortGG varchar(100), @number decimal(18,4), @Unit varchar(20), @IsChange bit, @MachineType varchar(100), @MachineYear int,
    @Price decimal(18,4), @MachineVolum decimal(18,4), @MachineWeight decimal(18,4), @MachineFactory varchar(100), @Memo varchar(50) AS
INSERT dbo.GljMachine (RationSort, GljCode, TreeID, Name, NumberSort, NumberSortGG, Number, Unit, IsChange, MachineType, MachineYear,
    Price, MachineVolum, MachineWeight, MachineFactory, Memo)
VALUES (@RationSort, @GljCode, @TreeID, @Name, @numbersort, @numbersortGG, @number, @Unit, @IsChange, @MachineType, @MachineYear,
    @Price, @MachineVolum, @MachineWeight, @MachineFactory, @Memo)
GO
CREATE PROCEDURE dbo.PR_GljMachine_Update @RationSort int, @GljCode varchar(20), @TreeID int, @Name varchar(100), @numbersort varchar(100),
    @numbersortGG varchar(100), @number decimal(18,4), @Unit varchar(20), @IsChange bit, @Memo varchar(50), @MachineType varchar(100),
    @MachineYear int, @Price decimal(18,4), @MachineVolum decimal(18,4), @MachineWeight decimal(18,4), @MachineFactory varchar(100),
    @GljCodeOld varchar(20) AS
UPDATE dbo.GljMachine SET GljCode = @GljCode, TreeID = @TreeID, Name = @Name, NumberSort = @numbersort, NumberSortGG = @numbersortGG,
    Number = @number, Unit = @Unit, IsChange = @IsChange, Memo = @Memo, MachineType = @MachineType, MachineYear = @MachineYear,
    Price = @Price, MachineVolum = @MachineVolum, MachineWeight = @MachineWeight, MachineFactory = @MachineFactory
WHERE RationSort = @RationSort AND GljCode = @GljCodeOld
IF @GljCode <> @GljCodeOld
BEGIN
    UPDATE dbo.GljMachineDetail SET MachineCode = @GljCode WHERE RationSort = @RationSort AND MachineCode = @GljCodeOld
    UPDATE dbo.GljMachineOneNum SET MachineCode = @GljCode WHERE MachineCode = @GljCodeOld
        AND OneNumSortID IN (SELECT OneNumSortID FROM dbo.GljMachineOneNumSort WHERE RationSort = @RationSort)
END
GO
CREATE PROCEDURE dbo.PR_GljMachine_Delete @RationSort int, @GljCode varchar(20) AS
DELETE FROM dbo.GljMachineDetail WHERE RationSort = @RationSort AND MachineCode = @GljCode
DELETE FROM dbo.GljMachineOneNum WHERE MachineCode = @GljCode
    AND OneNumSortID IN (SELECT OneNumSortID FROM dbo.GljMachineOneNumSort WHERE RationSort = @RationSort)
DELETE FROM dbo.GljMachine WHERE RationSort = @RationSort AND GljCode = @GljCode
GO

-- GljMachineDetail (Name from the labour, material or machine list)
CREATE PROCEDURE dbo.PR_GljMachineDetail_SelectAllWLogic @RationSort int, @MachineCode varchar(20) AS
SELECT D.MachineCode, D.DetailCode, CAST(COALESCE(
        (SELECT Name FROM dbo.GljManual M WHERE M.RationSort = D.RationSort AND M.GljCode = D.DetailCode),
        (SELECT Name FROM dbo.GljMaterial M WHERE M.GljCode = D.DetailCode),
        (SELECT Name FROM dbo.GljMachine M WHERE M.RationSort = D.RationSort AND M.GljCode = D.DetailCode)) AS varchar(100)) AS Name,
    D.Unit, D.Amount, D.Type
FROM dbo.GljMachineDetail D WHERE D.RationSort = @RationSort AND D.MachineCode = @MachineCode ORDER BY D.DetailCode
GO
CREATE PROCEDURE dbo.PR_GljMachineDetail_Insert @RationSort int, @MachineCode varchar(20), @DetailCode varchar(20), @Unit varchar(20),
    @Type int, @Amount decimal(24,4) AS
INSERT dbo.GljMachineDetail (RationSort, MachineCode, DetailCode, Unit, Type, Amount) VALUES (@RationSort, @MachineCode, @DetailCode, @Unit, @Type, @Amount)
GO
CREATE PROCEDURE dbo.PR_GljMachineDetail_Update @RationSort int, @MachineCode varchar(20), @DetailCode varchar(20), @Unit varchar(20),
    @Type int, @Amount decimal(24,4), @MachineCodeOld varchar(20) AS
UPDATE dbo.GljMachineDetail SET MachineCode = @MachineCode, Unit = @Unit, Type = @Type, Amount = @Amount
WHERE RationSort = @RationSort AND MachineCode = @MachineCodeOld AND DetailCode = @DetailCode
GO
CREATE PROCEDURE dbo.PR_GljMachineDetail_Delete @RationSort int, @MachineCode varchar(20), @DetailCode varchar(20) AS
DELETE FROM dbo.GljMachineDetail WHERE RationSort = @RationSort AND MachineCode = @MachineCode AND DetailCode = @DetailCode
GO

-- GljMachineOneNumSort
CREATE PROCEDURE dbo.PR_GljMachineOneNumSort_SelectAllWRationSortLogic @RationSort int AS
SELECT OneNumSortID, OneNumSort FROM dbo.GljMachineOneNumSort WHERE RationSort = @RationSort ORDER BY OneNumSortID
GO
CREATE PROCEDURE dbo.PR_GljMachineOneNumSort_NextId AS
SELECT MAX(OneNumSortID) + 1 FROM dbo.GljMachineOneNumSort
GO
CREATE PROCEDURE dbo.PR_GljMachineOneNumSort_Insert @OneNumSortID int, @RationSort int, @OneNumSort varchar(100) AS
INSERT dbo.GljMachineOneNumSort (OneNumSortID, RationSort, OneNumSort) VALUES (@OneNumSortID, @RationSort, @OneNumSort)
GO
CREATE PROCEDURE dbo.PR_GljMachineOneNumSort_Update @OneNumSortID int, @RationSort int, @OneNumSort varchar(100) AS
UPDATE dbo.GljMachineOneNumSort SET RationSort = @RationSort, OneNumSort = @OneNumSort WHERE OneNumSortID = @OneNumSortID
GO
CREATE PROCEDURE dbo.PR_GljMachineOneNumSort_Delete @OneNumSortID int AS
DELETE FROM dbo.GljMachineOneNum WHERE OneNumSortID = @OneNumSortID
DELETE FROM dbo.GljMachineOneNumSort WHERE OneNumSortID = @OneNumSortID
GO

-- GljMachineOneNum: every machine of the library with its figures under @OneNumSortID (0 when none stored)
CREATE PROCEDURE dbo.PR_GljMachineOneNum_SelectAllWOneNumSortIDLogic @RationSort int, @OneNumSortID int AS
SELECT M.GljCode AS MachineCode, M.Name, CAST(ISNULL(N.OneNum, 0) AS decimal(18,4)) AS OneNum,
    CAST(ISNULL(N.TwoNum, 0) AS decimal(18,4)) AS TwoNum, CAST(ISNULL(N.ThreeNum, 0) AS decimal(18,4)) AS ThreeNum
FROM dbo.GljMachine M LEFT JOIN dbo.GljMachineOneNum N ON N.MachineCode = M.GljCode AND N.OneNumSortID = @OneNumSortID
WHERE M.RationSort = @RationSort ORDER BY M.GljCode
GO
CREATE PROCEDURE dbo.PR_GljMachineOneNum_Update @OneNumSortID int, @MachineCode varchar(20), @OneNum decimal(18,4), @TwoNum decimal(18,4),
    @ThreeNum decimal(18,4) AS
UPDATE dbo.GljMachineOneNum SET OneNum = @OneNum, TwoNum = @TwoNum, ThreeNum = @ThreeNum WHERE OneNumSortID = @OneNumSortID AND MachineCode = @MachineCode
IF @@ROWCOUNT = 0
    INSERT dbo.GljMachineOneNum (OneNumSortID, MachineCode, OneNum, TwoNum, ThreeNum) VALUES (@OneNumSortID, @MachineCode, @OneNum, @TwoNum, @ThreeNum)
GO
CREATE PROCEDURE dbo.PR_GljMachineOneNum_Delete @OneNumSortID int, @MachineCode varchar(20) AS
DELETE FROM dbo.GljMachineOneNum WHERE OneNumSortID = @OneNumSortID AND MachineCode = @MachineCode
GO

-- GljMaterialCalTempletSort
CREATE PROCEDURE dbo.PR_GljMaterialCalTempletSort_SelectAll AS
SELECT CalSortID, PriceFormula, CalSort FROM dbo.GljMaterialCalTempletSort ORDER BY CalSortID
GO
CREATE PROCEDURE dbo.PR_GljMaterialCalTempletSort_NextId AS
SELECT MAX(CalSortID) + 1 FROM dbo.GljMaterialCalTempletSort
GO
CREATE PROCEDURE dbo.PR_GljMaterialCalTempletSort_Insert @CalSortID int, @CalSort varchar(150), @PriceFormula varchar(150) AS
INSERT dbo.GljMaterialCalTempletSort (CalSortID, CalSort, PriceFormula) VALUES (@CalSortID, @CalSort, @PriceFormula)
GO
CREATE PROCEDURE dbo.PR_GljMaterialCalTempletSort_Update @CalSortID int, @CalSort varchar(150), @PriceFormula varchar(150) AS
UPDATE dbo.GljMaterialCalTempletSort SET CalSort = @CalSort, PriceFormula = @PriceFormula WHERE CalSortID = @CalSortID
GO
CREATE PROCEDURE dbo.PR_GljMaterialCalTempletSort_Delete @CalSortID int AS
DELETE FROM dbo.GljMaterialCalTemplet WHERE CalSortID = @CalSortID
DELETE FROM dbo.GljMaterialCalTempletSort WHERE CalSortID = @CalSortID
GO

-- GljMaterialCalTemplet (its load is PR_FoundationRation_GetRationList)
CREATE PROCEDURE dbo.PR_FoundationRation_GetRationList @CalSortID int AS
SELECT OrderID, ItemName, Unit FROM dbo.GljMaterialCalTemplet WHERE CalSortID = @CalSortID ORDER BY OrderID
GO
CREATE PROCEDURE dbo.PR_GljMaterialCalTemplet_Insert @OrderID int, @CalSortID int, @ItemName varchar(50), @Unit varchar(20) AS
INSERT dbo.GljMaterialCalTemplet (CalSortID, OrderID, ItemName, Unit) VALUES (@CalSortID, @OrderID, @ItemName, @Unit)
GO
CREATE PROCEDURE dbo.PR_GljMaterialCalTemplet_Update @OrderID int, @ItemName varchar(50), @Unit varchar(20), @CalSortID int, @ItemNameOld varchar(50) AS
UPDATE dbo.GljMaterialCalTemplet SET OrderID = @OrderID, ItemName = @ItemName, Unit = @Unit WHERE CalSortID = @CalSortID AND ItemName = @ItemNameOld
GO
CREATE PROCEDURE dbo.PR_GljMaterialCalTemplet_Delete @CalSortID int, @ItemName varchar(50) AS
DELETE FROM dbo.GljMaterialCalTemplet WHERE CalSortID = @CalSortID AND ItemName = @ItemName
GO

-- RationAdjustSort
CREATE PROCEDURE dbo.PR_RationAdjustSort_SelectAllWRationSortLogic @RationSort int AS
SELECT ChangeID, Name FROM dbo.RationAdjustSort WHERE RationSort = @RationSort ORDER BY ChangeID
GO
CREATE PROCEDURE dbo.PR_RationAdjustSort_NextId AS
SELECT MAX(ChangeID) + 1 FROM dbo.RationAdjustSort
GO
CREATE PROCEDURE dbo.PR_RationAdjustSort_Insert @RationSort int, @ChangeID int, @Name varchar(100) AS
INSERT dbo.RationAdjustSort (ChangeID, RationSort, Name) VALUES (@ChangeID, @RationSort, @Name)
GO
CREATE PROCEDURE dbo.PR_RationAdjustSort_Update @ChangeID int, @Name varchar(100) AS
UPDATE dbo.RationAdjustSort SET Name = @Name WHERE ChangeID = @ChangeID
GO
CREATE PROCEDURE dbo.PR_RationAdjustSort_Delete @ChangeID int AS
DELETE FROM dbo.RationAdjustNumber WHERE MethodId IN (SELECT MethodId FROM dbo.RationAdjustMethod WHERE ChangeID = @ChangeID)
DELETE FROM dbo.RationAdjustMethod WHERE ChangeID = @ChangeID
DELETE FROM dbo.RationAdjustRange WHERE ChangeID = @ChangeID
DELETE FROM dbo.RationAdjustSort WHERE ChangeID = @ChangeID
GO

-- RationAdjustMethod
CREATE PROCEDURE dbo.PR_RationAdjustMethod_SelectAllWChangeIDLogic @ChangeID int AS
SELECT MethodId, Name, Number FROM dbo.RationAdjustMethod WHERE ChangeID = @ChangeID ORDER BY MethodId
GO
CREATE PROCEDURE dbo.PR_RationAdjustMethod_NextId AS
SELECT MAX(MethodId) + 1 FROM dbo.RationAdjustMethod
GO
CREATE PROCEDURE dbo.PR_RationAdjustMethod_Insert @ChangeID int, @MethodId int, @Name varchar(100), @Number decimal(18,4) AS
INSERT dbo.RationAdjustMethod (MethodId, ChangeID, Name, Number) VALUES (@MethodId, @ChangeID, @Name, @Number)
GO
CREATE PROCEDURE dbo.PR_RationAdjustMethod_Update @MethodId int, @Name varchar(100), @Number decimal(18,4) AS
UPDATE dbo.RationAdjustMethod SET Name = @Name, Number = @Number WHERE MethodId = @MethodId
GO
CREATE PROCEDURE dbo.PR_RationAdjustMethod_Delete @MethodId int AS
DELETE FROM dbo.RationAdjustNumber WHERE MethodId = @MethodId
DELETE FROM dbo.RationAdjustMethod WHERE MethodId = @MethodId
GO

-- RationAdjustNumber (Name of GljCodeOld: a constant, else a resource of the library)
CREATE PROCEDURE dbo.PR_RationAdjustNumber_SelectAllWLogic @MethodId int AS
SELECT N.NumberID, N.SmallOrder, N.GljCodeOld, CAST(COALESCE(
        (SELECT MAX(Name) FROM dbo.GljConst C WHERE C.GljCode = N.GljCodeOld),
        (SELECT Name FROM dbo.GljManual C WHERE C.RationSort = S.RationSort AND C.GljCode = N.GljCodeOld),
        (SELECT Name FROM dbo.GljMaterial C WHERE C.GljCode = N.GljCodeOld),
        (SELECT Name FROM dbo.GljMachine C WHERE C.RationSort = S.RationSort AND C.GljCode = N.GljCodeOld),
        (SELECT Name FROM dbo.GljSemi C WHERE C.RationSort = S.RationSort AND C.GljCode = N.GljCodeOld)) AS varchar(100)) AS Name,
    N.Sign, N.GljCodeNew
FROM dbo.RationAdjustNumber N, dbo.RationAdjustMethod M, dbo.RationAdjustSort S
WHERE N.MethodId = @MethodId AND M.MethodId = N.MethodId AND S.ChangeID = M.ChangeID ORDER BY N.SmallOrder
GO
CREATE PROCEDURE dbo.PR_RationAdjustNumber_NextId AS
SELECT MAX(NumberID) + 1 FROM dbo.RationAdjustNumber
GO
CREATE PROCEDURE dbo.PR_RationAdjustNumber_Insert @NumberID int, @MethodId int, @SmallOrder int, @GljCodeOld varchar(20), @Sign varchar(10),
    @GljCodeNew varchar(20) AS
INSERT dbo.RationAdjustNumber (NumberID, MethodId, SmallOrder, GljCodeOld, Sign, GljCodeNew) VALUES (@NumberID, @MethodId, @SmallOrder, @GljCodeOld, @Sign, @GljCodeNew)
GO
CREATE PROCEDURE dbo.PR_RationAdjustNumber_Update @NumberID int, @SmallOrder int, @GljCodeOld varchar(20), @Sign varchar(10), @GljCodeNew varchar(20) AS
UPDATE dbo.RationAdjustNumber SET SmallOrder = @SmallOrder, GljCodeOld = @GljCodeOld, Sign = @Sign, GljCodeNew = @GljCodeNew WHERE NumberID = @NumberID
GO
CREATE PROCEDURE dbo.PR_RationAdjustNumber_Delete @NumberID int AS
DELETE FROM dbo.RationAdjustNumber WHERE NumberID = @NumberID
GO

-- RationAdjustRange
CREATE PROCEDURE dbo.PR_RationAdjustRange_SelectAll @ChangeID int AS
SELECT RangeID, RationBegin, RationEnd FROM dbo.RationAdjustRange WHERE ChangeID = @ChangeID ORDER BY RangeID
GO
CREATE PROCEDURE dbo.PR_RationAdjustRange_NextId AS
SELECT MAX(RangeID) + 1 FROM dbo.RationAdjustRange
GO
CREATE PROCEDURE dbo.PR_RationAdjustRange_Insert @RangeID int, @ChangeID int, @RationBegin varchar(30), @RationEnd varchar(30) AS
INSERT dbo.RationAdjustRange (RangeID, ChangeID, RationBegin, RationEnd) VALUES (@RangeID, @ChangeID, @RationBegin, @RationEnd)
GO
CREATE PROCEDURE dbo.PR_RationAdjustRange_Update @RangeID int, @RationBegin varchar(30), @RationEnd varchar(30) AS
UPDATE dbo.RationAdjustRange SET RationBegin = @RationBegin, RationEnd = @RationEnd WHERE RangeID = @RangeID
GO
CREATE PROCEDURE dbo.PR_RationAdjustRange_Delete @RangeID int AS
DELETE FROM dbo.RationAdjustRange WHERE RangeID = @RangeID
GO

-- GljAssortSort, class written from here like GljMachineSort: constructor (ration).
-- columns: 0 TreeID, 1 TreeCode, 2 Name
CREATE PROCEDURE dbo.PR_GljAssortSort_SelectAll @RationSort int AS
SELECT TreeID, TreeCode, Name FROM dbo.GljAssortSort WHERE RationSort = @RationSort ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_GljAssortSort_NextId AS
SELECT MAX(TreeID) + 1 FROM dbo.GljAssortSort
GO
CREATE PROCEDURE dbo.PR_GljAssortSort_MaxLevel @RationSort int AS
SELECT MAX(LEN(TreeCode)) / 4 - 1 FROM dbo.GljAssortSort WHERE RationSort = @RationSort
GO
CREATE PROCEDURE dbo.PR_GljAssortSort_Insert @TreeID int, @TreeCode varchar(100), @RationSort int, @Name varchar(100) AS
INSERT dbo.GljAssortSort (TreeID, TreeCode, RationSort, Name) VALUES (@TreeID, @TreeCode, @RationSort, @Name)
GO
CREATE PROCEDURE dbo.PR_GljAssortSort_Update @TreeID int, @TreeCode varchar(100), @RationSort int, @Name varchar(100) AS
UPDATE dbo.GljAssortSort SET TreeCode = @TreeCode, RationSort = @RationSort, Name = @Name WHERE TreeID = @TreeID
GO
CREATE PROCEDURE dbo.PR_GljAssortSort_Delete @TreeID int AS
DELETE FROM dbo.GljAssortSort WHERE TreeID = @TreeID
GO

-- GljAssort (mix proportions), class written from here: constructor (ration, treeId), like GljMachine.
-- columns: 0 GljCode, 1 TreeID, 2 Name, 3 Spell, 4 Unit, 5 EngineerDepart, 6 ConcreteGrade, 7 CementGrade, 8 MixtureRatio,
--   9 WaterCementRatio, 10 DiposeRatio, 11 Price, 12 Memo
CREATE PROCEDURE dbo.PR_GljAssort_SelectAll @RationSort int AS
SELECT GljCode, TreeID, Name, Spell, Unit, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio, DiposeRatio, Price, Memo
FROM dbo.GljAssort WHERE RationSort = @RationSort ORDER BY GljCode
GO
CREATE PROCEDURE dbo.PR_GljAssort_Insert @RationSort int, @GljCode varchar(20), @TreeID int, @Name varchar(100), @Unit varchar(20),
    @EngineerDepart varchar(100), @ConcreteGrade varchar(100), @CementGrade varchar(100), @MixtureRatio varchar(100),
    @WaterCementRatio varchar(100), @DiposeRatio varchar(100), @Price decimal(18,4), @Memo varchar(200) AS
INSERT dbo.GljAssort (RationSort, GljCode, TreeID, Name, Unit, EngineerDepart, ConcreteGrade, CementGrade, MixtureRatio, WaterCementRatio,
    DiposeRatio, Price, Memo)
VALUES (@RationSort, @GljCode, @TreeID, @Name, @Unit, @EngineerDepart, @ConcreteGrade, @CementGrade, @MixtureRatio, @WaterCementRatio,
    @DiposeRatio, @Price, @Memo)
GO
-- @GljCodeOld: the code as loaded; the mix's lines follow a code change
CREATE PROCEDURE dbo.PR_GljAssort_Update @RationSort int, @GljCode varchar(20), @TreeID int, @Name varchar(100), @Unit varchar(20),
    @EngineerDepart varchar(100), @ConcreteGrade varchar(100), @CementGrade varchar(100), @MixtureRatio varchar(100),
    @WaterCementRatio varchar(100), @DiposeRatio varchar(100), @Price decimal(18,4), @Memo varchar(200), @GljCodeOld varchar(20) AS
UPDATE dbo.GljAssort SET GljCode = @GljCode, TreeID = @TreeID, Name = @Name, Unit = @Unit, EngineerDepart = @EngineerDepart,
    ConcreteGrade = @ConcreteGrade, CementGrade = @CementGrade, MixtureRatio = @MixtureRatio, WaterCementRatio = @WaterCementRatio,
    DiposeRatio = @DiposeRatio, Price = @Price, Memo = @Memo
WHERE RationSort = @RationSort AND GljCode = @GljCodeOld
IF @GljCode <> @GljCodeOld
    UPDATE dbo.GljAssortDetail SET AssortCode = @GljCode WHERE RationSort = @RationSort AND AssortCode = @GljCodeOld
GO
CREATE PROCEDURE dbo.PR_GljAssort_Delete @RationSort int, @GljCode varchar(20) AS
DELETE FROM dbo.GljAssortDetail WHERE RationSort = @RationSort AND AssortCode = @GljCode
DELETE FROM dbo.GljAssort WHERE RationSort = @RationSort AND GljCode = @GljCode
GO

-- GljAssortDetail (a mix's material lines), class written from here: constructor (ration, gljCode), like GljMachineDetail.
-- columns: 0 AssortCode, 1 DetailCode, 2 Name, 3 Unit, 4 Amount
CREATE PROCEDURE dbo.PR_GljAssortDetail_SelectAll @RationSort int, @AssortCode varchar(20) AS
SELECT D.AssortCode, D.DetailCode, CAST((SELECT Name FROM dbo.GljMaterial M WHERE M.GljCode = D.DetailCode) AS varchar(100)) AS Name,
    D.Unit, D.Amount
FROM dbo.GljAssortDetail D WHERE D.RationSort = @RationSort AND D.AssortCode = @AssortCode ORDER BY D.DetailCode
GO
CREATE PROCEDURE dbo.PR_GljAssortDetail_Insert @RationSort int, @AssortCode varchar(20), @DetailCode varchar(20), @Unit varchar(20),
    @Amount decimal(18,4) AS
INSERT dbo.GljAssortDetail (RationSort, AssortCode, DetailCode, Unit, Amount) VALUES (@RationSort, @AssortCode, @DetailCode, @Unit, @Amount)
GO
-- @AssortCodeOld: the line's mix code as loaded (a line moved to another mix)
CREATE PROCEDURE dbo.PR_GljAssortDetail_Update @RationSort int, @AssortCode varchar(20), @DetailCode varchar(20), @Unit varchar(20),
    @Amount decimal(18,4), @AssortCodeOld varchar(20) AS
UPDATE dbo.GljAssortDetail SET AssortCode = @AssortCode, Unit = @Unit, Amount = @Amount
WHERE RationSort = @RationSort AND AssortCode = @AssortCodeOld AND DetailCode = @DetailCode
GO
CREATE PROCEDURE dbo.PR_GljAssortDetail_Delete @RationSort int, @AssortCode varchar(20), @DetailCode varchar(20) AS
DELETE FROM dbo.GljAssortDetail WHERE RationSort = @RationSort AND AssortCode = @AssortCode AND DetailCode = @DetailCode
GO

-- FetchFeeSort (fee-rate templates), class written from here: constructor (rationSort).
-- columns: 0 FeeSortID, 1 FeeSort, 2 CalFormula, 3 FetchFeeSortType
CREATE PROCEDURE dbo.PR_FetchFeeSort_SelectAll @RationSort int AS
SELECT FeeSortID, FeeSort, CalFormula, FetchFeeSortType FROM dbo.FetchFeeSort WHERE RationSort = @RationSort ORDER BY FeeSortID
GO
-- @FeeSortID INPUT/OUTPUT: in, the category to copy the fee items (and an empty formula) from, or -1 (006 NewFromFetch);
-- out, the new category's id
CREATE PROCEDURE dbo.PR_FetchFeeSort_Insert @FeeSortID int OUTPUT, @RationSort int, @FeeSort varchar(50), @CalFormula varchar(200),
    @FetchFeeSortType int AS
DECLARE @FromID int
SET @FromID = @FeeSortID
IF ISNULL(@CalFormula, '') = ''
    SELECT @CalFormula = CalFormula FROM dbo.FetchFeeSort WHERE FeeSortID = @FromID
INSERT dbo.FetchFeeSort (RationSort, FeeSort, CalFormula, FetchFeeSortType) VALUES (@RationSort, @FeeSort, @CalFormula, @FetchFeeSortType)
SET @FeeSortID = SCOPE_IDENTITY()
INSERT dbo.FetchFee (FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow)
SELECT @FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow FROM dbo.FetchFee WHERE FeeSortID = @FromID ORDER BY TreeID
GO
CREATE PROCEDURE dbo.PR_FetchFeeSort_Update @FeeSortID int, @RationSort int, @FeeSort varchar(50), @CalFormula varchar(200), @FetchFeeSortType int AS
UPDATE dbo.FetchFeeSort SET RationSort = @RationSort, FeeSort = @FeeSort, CalFormula = @CalFormula, FetchFeeSortType = @FetchFeeSortType
WHERE FeeSortID = @FeeSortID
GO
CREATE PROCEDURE dbo.PR_FetchFeeSort_Delete @FeeSortID int AS
DELETE FROM dbo.FetchFee WHERE FeeSortID = @FeeSortID
DELETE FROM dbo.FetchFeeSort WHERE FeeSortID = @FeeSortID
GO

-- FetchFee (a category's fee items, a tree by TreeCode), class written from here like 014 ItemFetchFee: constructor (feeSortId).
-- columns: 0 TreeID, 1 TreeCode, 2 UserCode, 3 Name, 4 Unit, 5 CalBase, 6 Fee, 7 IsShow
CREATE PROCEDURE dbo.PR_FetchFee_SelectAll @FeeSortID int AS
SELECT TreeID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow FROM dbo.FetchFee WHERE FeeSortID = @FeeSortID ORDER BY TreeCode
GO
CREATE PROCEDURE dbo.PR_FetchFee_MaxLevel @FeeSortID int AS
SELECT MAX(LEN(TreeCode)) / 4 - 1 FROM dbo.FetchFee WHERE FeeSortID = @FeeSortID
GO
-- @TreeID OUTPUT: the new item's id
CREATE PROCEDURE dbo.PR_FetchFee_Insert @TreeID int OUTPUT, @FeeSortID int, @TreeCode varchar(100), @UserCode varchar(50), @Name varchar(50),
    @Unit varchar(20), @CalBase varchar(200), @Fee decimal(18,4), @IsShow bit AS
INSERT dbo.FetchFee (FeeSortID, TreeCode, UserCode, Name, Unit, CalBase, Fee, IsShow)
VALUES (@FeeSortID, @TreeCode, @UserCode, @Name, @Unit, @CalBase, @Fee, @IsShow)
SET @TreeID = SCOPE_IDENTITY()
GO
CREATE PROCEDURE dbo.PR_FetchFee_Update @TreeID int, @FeeSortID int, @TreeCode varchar(100), @UserCode varchar(50), @Name varchar(50),
    @Unit varchar(20), @CalBase varchar(200), @Fee decimal(18,4), @IsShow bit AS
UPDATE dbo.FetchFee SET FeeSortID = @FeeSortID, TreeCode = @TreeCode, UserCode = @UserCode, Name = @Name, Unit = @Unit, CalBase = @CalBase,
    Fee = @Fee, IsShow = @IsShow
WHERE TreeID = @TreeID
GO
CREATE PROCEDURE dbo.PR_FetchFee_Delete @TreeID int AS
DELETE FROM dbo.FetchFee WHERE TreeID = @TreeID
GO

-- Resource codes of one ration library (From) replaced by those of another (To) when a ration is taken across (ReplaceGlj);
-- Rate multiplies the amounts.
CREATE TABLE dbo.GljTranslation (RationSortFrom int NOT NULL, GljCodeFrom varchar(20) NOT NULL, RationSortTo int NOT NULL,
    GljCodeTo varchar(20) NOT NULL, Rate decimal(18,4) NULL, PRIMARY KEY (RationSortFrom, GljCodeFrom, RationSortTo))
GO
