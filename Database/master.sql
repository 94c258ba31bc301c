-- master: the project registry kept by DBUtility (TalreliaMasterDetail*); one row per ITEM database and
-- one per project user. sysdatabases/sysaltfiles come from the server itself.
CREATE TABLE dbo.TalreliaMain (
    ItemDBName varchar(50) NOT NULL,
    ItemName varchar(500) NULL,
    ItemDir varchar(500) NULL,
    ItemType int NULL,
    RationSort int NULL)
GO
CREATE TABLE dbo.TalreliaDetail (
    ItemDBName varchar(50) NOT NULL,
    UserName varchar(50) NOT NULL,
    Ability int NULL)
GO
