-- The BrisaLin database as ElriDor's SQL names it: tables, view and procedures with the columns
-- the library reads. Load it on a server running with sql_mode MSSQL, where [ ] quote names.

CREATE TABLE HELPTEXT (Description VARCHAR(100) NOT NULL PRIMARY KEY, [Help Text] TEXT);

CREATE TABLE Settings (Description VARCHAR(100) NOT NULL PRIMARY KEY, Value VARCHAR(255));

-- Seconds to add to the client's clock to give the server's time.
CREATE TABLE [DateTime] (ClientAdjustment INT NOT NULL);

CREATE TABLE DynamicField (ID INT NOT NULL PRIMARY KEY, Name VARCHAR(100) NOT NULL);

CREATE TABLE DynamicFieldDependancy (DynamicFieldID INT NOT NULL, DependsOnDynamicFieldID INT NOT NULL);

CREATE TABLE DynamicFieldYEAR (ID INT NOT NULL PRIMARY KEY, YearId INT NOT NULL,
    DynamicFieldID INT NOT NULL, Value DOUBLE);

CREATE TABLE DynamicFieldYEARMonth (ID INT NOT NULL PRIMARY KEY, DynamicFieldYearID INT NOT NULL,
    Month INT NOT NULL, Value DOUBLE);

CREATE VIEW DynamicFieldYEAR_MONTH_GETValuesBYYEAR AS
    SELECT m.ID, y.YearId FROM DynamicFieldYEARMonth m
    INNER JOIN DynamicFieldYEAR y ON m.DynamicFieldYearID = y.ID;

-- One row a locale, one column a constant.
CREATE TABLE Locale (Name VARCHAR(50) NOT NULL PRIMARY KEY, AreaUnit VARCHAR(50), WeightUnit VARCHAR(50));

-- CalculationId 2 rows are always substituted; CalculationId 3 rows only for the other stock
-- type whose name is in Locale (IsOther2 for the second), or for any when Locale is 'Default'.
CREATE TABLE SubstituteToken (Token VARCHAR(50) NOT NULL, TextToSubstitute VARCHAR(255) NOT NULL,
    CalculationId INT NOT NULL, IsOther2 BOOLEAN NOT NULL DEFAULT FALSE, Locale VARCHAR(50) NOT NULL);

CREATE PROCEDURE DynamicFieldDependancy_Get()
    SELECT * FROM DynamicFieldDependancy;

CREATE PROCEDURE Locale_Get(pLocale VARCHAR(50))
    SELECT Name AS [Locale.Name], Locale.* FROM Locale WHERE Name = pLocale;

CREATE PROCEDURE GetSubstituteTokens(pLocale VARCHAR(50), pOtherName VARCHAR(50), pOther2Name VARCHAR(50))
    SELECT Token, TextToSubstitute, CalculationId, IsOther2, Locale FROM SubstituteToken
    WHERE Locale IN (pLocale, pOtherName, pOther2Name, 'Default');
