-- The tables, type and function that both libraries use. Statements run as separate batches,
-- split on the GO lines.
CREATE TABLE adm_User (
    IdUser int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    NumeUtilizator varchar(100) NOT NULL,
    Status int NULL
)
GO
CREATE TABLE admOperatii (
    IdOperatie int NOT NULL PRIMARY KEY,
    Descriere varchar(255) NULL,
    ControlName varchar(255) NULL,
    IdParinte int NULL,
    Tip char(1) NOT NULL,
    FiltrareIP int NULL
)
GO
CREATE TABLE adm_Drepturi (
    IdUser int NOT NULL,
    IdOperatie int NOT NULL
)
GO
CREATE TABLE adm_Settings (
    Id int NOT NULL PRIMARY KEY,
    Valoare varchar(255) NULL
)
GO
INSERT INTO adm_Settings (Id, Valoare) VALUES (10, '1')
GO
CREATE TABLE adm_User_Request (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdUser int NULL,
    R3 varchar(50) NULL,
    R4 varchar(100) NULL,
    R5 varchar(50) NULL,
    R6 varchar(max) NULL,
    R7 varchar(max) NULL,
    Status int NULL,
    DataIni datetime NULL
)
GO
CREATE TABLE adm_FiltrareIP (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdOperatie int NOT NULL,
    IP varchar(50) NULL,
    Vizibil int NULL
)
GO
-- Detail fields: their definitions (clsDBSettings.NomTable) and their values
-- (clsDBSettings.ValueTable, record id in DenIdTable = IdPrincipal).
CREATE TABLE adm_TipDetaliu (
    IdTipDetaliu int NOT NULL PRIMARY KEY,
    DenumireCamp varchar(100) NOT NULL,
    IdTipDetaliuParinte int NOT NULL,
    CampObligatoriu bit NOT NULL,
    IdTipCamp int NOT NULL,
    Unic bit NOT NULL,
    NumeControl varchar(100) NOT NULL
)
GO
CREATE TABLE adm_Detalii (
    Id int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    IdPrincipal int NOT NULL,
    IdTipDetaliu int NOT NULL,
    IdValoare int NULL,
    Valoare varchar(max) NULL,
    Stare int NOT NULL,
    IdUser int NULL,
    DataIni datetime NULL
)
GO
CREATE TYPE tp_Table_Detalii AS TABLE (
    IdPrincipal int,
    IdTipDetaliu int,
    IdValoare int,
    Valoare varchar(max),
    Stare int,
    IdUser int,
    DataIni datetime
)
GO
-- The application (Tip 'a') that an operation belongs to, up its IdParinte chain.
CREATE FUNCTION dbo.adm_GetIdAplicatie (@IdOperatie int) RETURNS int
AS
BEGIN
    DECLARE @Id int, @Tip char(1), @IdParinte int
    SET @Id = @IdOperatie
    WHILE @Id IS NOT NULL
    BEGIN
        SET @Tip = NULL
        SET @IdParinte = NULL
        SELECT @Tip = Tip, @IdParinte = IdParinte FROM admOperatii WHERE IdOperatie = @Id
        IF @Tip = 'a' RETURN @Id
        SET @Id = @IdParinte
    END
    RETURN NULL
END
GO
