-- The local database of the synchronise library, in its plainest working form: a host runs this
-- script to make a new, empty database file for the ADO stand-in (SQLite).
-- Saved select queries are views; saved action and parameter queries are rows of zsysQueries, run
-- by name with positional (?) parameters.

CREATE TABLE zsysQueries (Name VARCHAR(64) PRIMARY KEY, SQL TEXT);

CREATE TABLE zsysSynchModifications (TableName VARCHAR(64), LastModified DATETIME, IsStatic BIT, [Order] INTEGER);
CREATE TABLE [DateTime] (ClientDateTime DATETIME, ServerDateTime DATETIME, ClientAdjustment INTEGER);

-- Static tables: their rows come from the server's static data.
CREATE TABLE GroupType (ID INTEGER PRIMARY KEY, Description VARCHAR(50));
CREATE TABLE LicenseSettings (Locale VARCHAR(50), Amount CURRENCY, TaxDesc VARCHAR(50), TaxRate DOUBLE, Taxable BIT,
    Currency VARCHAR(10));

-- Synchronised tables, each with its holding table T_temp (the fields are sent in this order).
CREATE TABLE User_ (
    ID INTEGER PRIMARY KEY, ServerID INTEGER, Username VARCHAR(50), Password VARCHAR(50),
    Fullname VARCHAR(100), Modified DATETIME, Field7 TEXT, Field8 TEXT, Field9 TEXT, Field10 TEXT
);
CREATE TABLE User_temp AS SELECT * FROM User_ WHERE 0;

CREATE TABLE Farm (
    ID INTEGER PRIMARY KEY, ServerID INTEGER, UserID INTEGER, Name VARCHAR(100),
    Purchase BIT DEFAULT 0, FreeAreaYearsUsed INTEGER DEFAULT 0,
    FreeAreaAllowance INTEGER DEFAULT 0, NoOfLicensesReqd INTEGER DEFAULT 0,
    LicenseExpiry DATETIME, Modified DATETIME, License_Full INTEGER DEFAULT 0,
    License_UpgradeToFull INTEGER DEFAULT 0, License_UpgradeToPhysical INTEGER DEFAULT 0,
    License_AnnualReports INTEGER DEFAULT 0, Field15 TEXT, Field16 TEXT, Field17 TEXT,
    Field18 TEXT, Field19 TEXT, Field20 TEXT, Field21 TEXT, Field22 TEXT, Field23 TEXT,
    Field24 TEXT, Field25 TEXT, Field26 TEXT, Field27 TEXT, Field28 TEXT, Field29 TEXT,
    Field30 TEXT, Field31 TEXT, Field32 TEXT, Field33 TEXT, Field34 TEXT, Field35 TEXT,
    Field36 TEXT, Field37 TEXT, Field38 TEXT, Field39 TEXT, Field40 TEXT, Field41 TEXT,
    Field42 TEXT, Field43 TEXT, Field44 TEXT, Field45 TEXT, Field46 TEXT, Field47 TEXT,
    Field48 TEXT, Field49 TEXT
);
CREATE TABLE Farm_temp AS SELECT * FROM Farm WHERE 0;

CREATE TABLE Group_ (
    ID INTEGER PRIMARY KEY, ServerID INTEGER, GroupTypeID INTEGER, Name VARCHAR(100),
    Modified DATETIME, Field6 TEXT, Field7 TEXT
);
CREATE TABLE Group_temp AS SELECT * FROM Group_ WHERE 0;

CREATE TABLE FarmGroup (
    ID INTEGER PRIMARY KEY, FarmID INTEGER, GroupID INTEGER, FarmOK BIT DEFAULT 0,
    GroupOK BIT DEFAULT 0, Modified DATETIME, Field7 TEXT, Field8 TEXT, Field9 TEXT, Field10 TEXT
);
CREATE TABLE FarmGroup_temp AS SELECT * FROM FarmGroup WHERE 0;

CREATE TABLE Year2 (
    ID INTEGER PRIMARY KEY, YearID INTEGER, Modified DATETIME, Field4 TEXT, Field5 TEXT,
    Field6 TEXT, Field7 TEXT
);
CREATE TABLE Year2_temp AS SELECT * FROM Year2 WHERE 0;

CREATE TABLE [Year] (
    ID INTEGER PRIMARY KEY, FarmID INTEGER, Name VARCHAR(50), Calculate BIT DEFAULT 0,
    Calculated BIT DEFAULT 0, IsFreeArea BIT DEFAULT 0, Modified DATETIME, Field8 TEXT,
    Field9 TEXT, Field10 TEXT, Field11 TEXT, Field12 TEXT, Field13 TEXT, Field14 TEXT,
    Field15 TEXT, Field16 TEXT, Field17 TEXT, Field18 TEXT, Field19 TEXT, Field20 TEXT,
    Field21 TEXT, Field22 TEXT, Field23 TEXT, Field24 TEXT, Field25 TEXT, Field26 TEXT,
    Field27 TEXT, Field28 TEXT, Field29 TEXT, Field30 TEXT, Field31 TEXT, Field32 TEXT,
    Field33 TEXT, Field34 TEXT, Field35 TEXT, Field36 TEXT, Field37 TEXT, Field38 TEXT,
    Field39 TEXT, Field40 TEXT, Field41 TEXT, Field42 TEXT, Field43 TEXT, Field44 TEXT,
    Field45 TEXT, Field46 TEXT, Field47 TEXT, Field48 TEXT, Field49 TEXT, Field50 TEXT,
    Field51 TEXT, Field52 TEXT, Field53 TEXT, Field54 TEXT, Field55 TEXT, Field56 TEXT,
    Field57 TEXT, Field58 TEXT, Field59 TEXT, Field60 TEXT, Field61 TEXT, Field62 TEXT,
    Field63 TEXT, Field64 TEXT, Field65 TEXT, Field66 TEXT, Field67 TEXT, Field68 TEXT,
    Field69 TEXT, Field70 TEXT, Field71 TEXT, Field72 TEXT, Field73 TEXT, Field74 TEXT,
    Field75 TEXT
);
CREATE TABLE Year_temp AS SELECT * FROM [Year] WHERE 0;

CREATE TABLE DynamicFieldYear (
    ID INTEGER PRIMARY KEY, YearID INTEGER, DynamicFieldID INTEGER, Value VARCHAR(255),
    Modified DATETIME, Field6 TEXT, Field7 TEXT
);
CREATE TABLE DynamicFieldYear_temp AS SELECT * FROM DynamicFieldYear WHERE 0;

CREATE TABLE DynamicFieldCategoryYear (
    ID INTEGER PRIMARY KEY, YearID INTEGER, DynamicFieldCategoryID INTEGER, Value VARCHAR(255),
    Modified DATETIME, Field6 TEXT, Field7 TEXT, Field8 TEXT
);
CREATE TABLE DynamicFieldCategoryYear_temp AS SELECT * FROM DynamicFieldCategoryYear WHERE 0;

CREATE TABLE DynamicFieldSubCategoryYear (
    ID INTEGER PRIMARY KEY, YearID INTEGER, DynamicFieldSubCategoryID INTEGER, Value VARCHAR(255),
    Modified DATETIME, Field6 TEXT, Field7 TEXT
);
CREATE TABLE DynamicFieldSubCategoryYear_temp AS SELECT * FROM DynamicFieldSubCategoryYear WHERE 0;

CREATE TABLE DynamicFieldYearMonth (
    ID INTEGER PRIMARY KEY, YearID INTEGER, DynamicFieldID INTEGER, Modified DATETIME, Field5 TEXT,
    Field6 TEXT, Field7 TEXT, Field8 TEXT, Field9 TEXT, Field10 TEXT, Field11 TEXT, Field12 TEXT,
    Field13 TEXT, Field14 TEXT, Field15 TEXT, Field16 TEXT, Field17 TEXT, Field18 TEXT
);
CREATE TABLE DynamicFieldYearMonth_temp AS SELECT * FROM DynamicFieldYearMonth WHERE 0;


INSERT INTO zsysSynchModifications VALUES ('GroupType', '2000-01-01 00:00:00', -1, 8);
INSERT INTO zsysSynchModifications VALUES ('LicenseSettings', '2000-01-01 00:00:00', -1, 9);
INSERT INTO zsysSynchModifications VALUES ('zsysSynchModifications', '2000-01-01 00:00:00', -1, 10);
INSERT INTO zsysSynchModifications VALUES ('User_', '2000-01-01 00:00:00', 0, 0);
INSERT INTO zsysSynchModifications VALUES ('Farm', '2000-01-01 00:00:00', 0, 1);
INSERT INTO zsysSynchModifications VALUES ('Group_', '2000-01-01 00:00:00', 0, 2);
INSERT INTO zsysSynchModifications VALUES ('FarmGroup', '2000-01-01 00:00:00', 0, 3);
INSERT INTO zsysSynchModifications VALUES ('Year2', '2000-01-01 00:00:00', 0, 4);
INSERT INTO zsysSynchModifications VALUES ('Year', '2000-01-01 00:00:00', 0, 5);
INSERT INTO zsysSynchModifications VALUES ('DynamicFieldYear', '2000-01-01 00:00:00', 0, 6);
INSERT INTO zsysSynchModifications VALUES ('DynamicFieldCategoryYear', '2000-01-01 00:00:00', 0, 7);
INSERT INTO zsysSynchModifications VALUES ('DynamicFieldSubCategoryYear', '2000-01-01 00:00:00', 0, 8);
INSERT INTO zsysSynchModifications VALUES ('DynamicFieldYearMonth', '2000-01-01 00:00:00', 0, 9);

-- Select queries.
CREATE VIEW FarmsAvailableForSynch AS
    SELECT Farm.ID, Farm.Name, User_.Username AS LoginName
    FROM Farm INNER JOIN User_ ON Farm.UserID = User_.ID ORDER BY User_.Username, Farm.Name;
CREATE VIEW FarmsSelectedToPurchase AS
    SELECT Farm.*, User_.ServerID AS UserServerID, User_.Username, User_.Fullname
    FROM Farm INNER JOIN User_ ON Farm.UserID = User_.ID WHERE Farm.Purchase = -1;
CREATE TRIGGER FarmsSelectedToPurchase_Update INSTEAD OF UPDATE ON FarmsSelectedToPurchase
BEGIN
    UPDATE Farm SET Purchase = NEW.Purchase, FreeAreaYearsUsed = NEW.FreeAreaYearsUsed,
        FreeAreaAllowance = NEW.FreeAreaAllowance, NoOfLicensesReqd = NEW.NoOfLicensesReqd,
        LicenseExpiry = NEW.LicenseExpiry, Modified = NEW.Modified, License_Full = NEW.License_Full,
        License_UpgradeToFull = NEW.License_UpgradeToFull, License_UpgradeToPhysical = NEW.License_UpgradeToPhysical,
        License_AnnualReports = NEW.License_AnnualReports
    WHERE ID = OLD.ID;
END;
CREATE VIEW AvailableYears AS
    SELECT [Year].ID, Farm.Name AS FarmName, [Year].Name, User_.Fullname, [Year].IsFreeArea
    FROM ([Year] INNER JOIN Farm ON [Year].FarmID = Farm.ID) INNER JOIN User_ ON Farm.UserID = User_.ID
    ORDER BY Farm.Name, [Year].Name;
CREATE VIEW YearsAvailableForSynch AS
    SELECT [Year].ID, Farm.Name AS FarmName, [Year].Name, User_.Fullname, [Year].IsFreeArea
    FROM ([Year] INNER JOIN Farm ON [Year].FarmID = Farm.ID) INNER JOIN User_ ON Farm.UserID = User_.ID
    WHERE Farm.Purchase = -1 ORDER BY Farm.Name, [Year].Name;
CREATE VIEW YearsSelectedToPurchase AS
    SELECT [Year].* FROM [Year] INNER JOIN Farm ON [Year].FarmID = Farm.ID
    WHERE Farm.Purchase = -1 AND [Year].Calculate = -1;
CREATE VIEW qryCountIsFreeAreasByFarm AS
    SELECT FarmID, COUNT(*) AS NoOfFreeAreasUsed FROM [Year] WHERE IsFreeArea = -1 GROUP BY FarmID;
CREATE VIEW qryFarmsUnderAccount AS
    SELECT Group_.ServerID AS GroupServerID, MyFarm.ServerID AS FarmServerID, MyFarm.Name, MyFarm.ID AS [MyFarm.ID],
        MyFarm.License_Full, MyFarm.License_UpgradeToFull, MyFarm.License_UpgradeToPhysical, MyFarm.License_AnnualReports,
        MyFarm.NoOfLicensesReqd, MyFarm.LicenseExpiry, MyFarm.FreeAreaYearsUsed, MyFarm.FreeAreaAllowance
    FROM ((Farm AS MyFarm INNER JOIN FarmGroup ON FarmGroup.FarmID = MyFarm.ID)
        INNER JOIN Group_ ON Group_.ID = FarmGroup.GroupID) INNER JOIN GroupType ON GroupType.ID = Group_.GroupTypeID
    WHERE GroupType.Description = 'BrisaLin Account' AND FarmGroup.FarmOK = -1 AND FarmGroup.GroupOK = -1
        AND MyFarm.Purchase = -1;

-- The rows of each synchronised table changed since its last synchronisation.
CREATE VIEW User_Mods AS SELECT * FROM User_
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'User_');
CREATE VIEW FarmMods AS SELECT * FROM Farm
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'Farm');
CREATE VIEW Group_Mods AS SELECT * FROM Group_
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'Group_');
CREATE VIEW FarmGroupMods AS SELECT * FROM FarmGroup
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'FarmGroup');
CREATE VIEW Year2Mods AS SELECT * FROM Year2
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'Year2');
CREATE VIEW YearMods AS SELECT * FROM [Year]
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'Year');
CREATE VIEW DynamicFieldYearMods AS SELECT * FROM DynamicFieldYear
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'DynamicFieldYear');
CREATE VIEW DynamicFieldCategoryYearMods AS SELECT * FROM DynamicFieldCategoryYear
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'DynamicFieldCategoryYear');
CREATE VIEW DynamicFieldSubCategoryYearMods AS SELECT * FROM DynamicFieldSubCategoryYear
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'DynamicFieldSubCategoryYear');
CREATE VIEW DynamicFieldYearMonthMods AS SELECT * FROM DynamicFieldYearMonth
    WHERE Modified > (SELECT LastModified FROM zsysSynchModifications WHERE TableName = 'DynamicFieldYearMonth');

-- Action and parameter queries.
INSERT INTO zsysQueries VALUES ('Farms_ResetPurchase', 'UPDATE Farm SET Purchase = 0');
INSERT INTO zsysQueries VALUES ('Years_ResetCalculate', 'UPDATE [Year] SET Calculate = 0');
INSERT INTO zsysQueries VALUES ('qryAppendLicenseDynamicFieldYear',
    'INSERT INTO DynamicFieldYear (YearID, DynamicFieldID, Value, Modified)
     SELECT ID, 11352, ''0'', datetime(''now'', ''localtime'') FROM YearsSelectedToPurchase AS Y
     WHERE NOT EXISTS (SELECT * FROM DynamicFieldYear AS D WHERE D.YearID = Y.ID AND D.DynamicFieldID = 11352)');
INSERT INTO zsysQueries VALUES ('YearsFreeAreaYears', 'SELECT COUNT(*) AS FreeAreaYears FROM [Year] WHERE FarmID = ? AND IsFreeArea = -1');
INSERT INTO zsysQueries VALUES ('FarmFreeAreaUsed_Update',
    'UPDATE Farm SET FreeAreaYearsUsed = P.Used FROM (SELECT ? AS FarmID, ? AS Used) AS P WHERE Farm.ID = P.FarmID');
INSERT INTO zsysQueries VALUES ('qryCountYearsForWhichAnnualReportPAID',
    'SELECT COUNT(*) AS YearsPaid FROM [Year] INNER JOIN DynamicFieldYear AS D ON D.YearID = [Year].ID
     WHERE [Year].FarmID = ? AND D.DynamicFieldID = 11353 AND D.Value > ''''');

-- For each synchronised table T: fill T_temp from the server's rows, then update and append T from it.
INSERT INTO zsysQueries VALUES ('qappUser_temp', 'INSERT INTO User_temp VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdUser', 'UPDATE User_ SET ServerID = T.ServerID, Username = T.Username, Password = T.Password, Fullname = T.Fullname, Modified = T.Modified, Field7 = T.Field7, Field8 = T.Field8, Field9 = T.Field9, Field10 = T.Field10
    FROM User_temp AS T WHERE User_.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappUser', 'INSERT INTO User_ SELECT * FROM User_temp WHERE ID NOT IN (SELECT ID FROM User_)');
INSERT INTO zsysQueries VALUES ('qappFarm_temp', 'INSERT INTO Farm_temp VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdFarm', 'UPDATE Farm SET ServerID = T.ServerID, UserID = T.UserID, Name = T.Name, Purchase = T.Purchase, FreeAreaYearsUsed = T.FreeAreaYearsUsed, FreeAreaAllowance = T.FreeAreaAllowance, NoOfLicensesReqd = T.NoOfLicensesReqd, LicenseExpiry = T.LicenseExpiry, Modified = T.Modified, License_Full = T.License_Full, License_UpgradeToFull = T.License_UpgradeToFull, License_UpgradeToPhysical = T.License_UpgradeToPhysical, License_AnnualReports = T.License_AnnualReports, Field15 = T.Field15, Field16 = T.Field16, Field17 = T.Field17, Field18 = T.Field18, Field19 = T.Field19, Field20 = T.Field20, Field21 = T.Field21, Field22 = T.Field22, Field23 = T.Field23, Field24 = T.Field24, Field25 = T.Field25, Field26 = T.Field26, Field27 = T.Field27, Field28 = T.Field28, Field29 = T.Field29, Field30 = T.Field30, Field31 = T.Field31, Field32 = T.Field32, Field33 = T.Field33, Field34 = T.Field34, Field35 = T.Field35, Field36 = T.Field36, Field37 = T.Field37, Field38 = T.Field38, Field39 = T.Field39, Field40 = T.Field40, Field41 = T.Field41, Field42 = T.Field42, Field43 = T.Field43, Field44 = T.Field44, Field45 = T.Field45, Field46 = T.Field46, Field47 = T.Field47, Field48 = T.Field48, Field49 = T.Field49
    FROM Farm_temp AS T WHERE Farm.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappFarm', 'INSERT INTO Farm SELECT * FROM Farm_temp WHERE ID NOT IN (SELECT ID FROM Farm)');
INSERT INTO zsysQueries VALUES ('qappGroup_temp', 'INSERT INTO Group_temp VALUES (?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdGroup', 'UPDATE Group_ SET ServerID = T.ServerID, GroupTypeID = T.GroupTypeID, Name = T.Name, Modified = T.Modified, Field6 = T.Field6, Field7 = T.Field7
    FROM Group_temp AS T WHERE Group_.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappGroup', 'INSERT INTO Group_ SELECT * FROM Group_temp WHERE ID NOT IN (SELECT ID FROM Group_)');
INSERT INTO zsysQueries VALUES ('qappFarmGroup_temp', 'INSERT INTO FarmGroup_temp VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdFarmGroup', 'UPDATE FarmGroup SET FarmID = T.FarmID, GroupID = T.GroupID, FarmOK = T.FarmOK, GroupOK = T.GroupOK, Modified = T.Modified, Field7 = T.Field7, Field8 = T.Field8, Field9 = T.Field9, Field10 = T.Field10
    FROM FarmGroup_temp AS T WHERE FarmGroup.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappFarmGroup', 'INSERT INTO FarmGroup SELECT * FROM FarmGroup_temp WHERE ID NOT IN (SELECT ID FROM FarmGroup)');
INSERT INTO zsysQueries VALUES ('qappYear2_temp', 'INSERT INTO Year2_temp VALUES (?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdYear2', 'UPDATE Year2 SET YearID = T.YearID, Modified = T.Modified, Field4 = T.Field4, Field5 = T.Field5, Field6 = T.Field6, Field7 = T.Field7
    FROM Year2_temp AS T WHERE Year2.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappYear2', 'INSERT INTO Year2 SELECT * FROM Year2_temp WHERE ID NOT IN (SELECT ID FROM Year2)');
INSERT INTO zsysQueries VALUES ('qappYear_temp', 'INSERT INTO Year_temp VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdYear', 'UPDATE [Year] SET FarmID = T.FarmID, Name = T.Name, Calculate = T.Calculate, Calculated = T.Calculated, IsFreeArea = T.IsFreeArea, Modified = T.Modified, Field8 = T.Field8, Field9 = T.Field9, Field10 = T.Field10, Field11 = T.Field11, Field12 = T.Field12, Field13 = T.Field13, Field14 = T.Field14, Field15 = T.Field15, Field16 = T.Field16, Field17 = T.Field17, Field18 = T.Field18, Field19 = T.Field19, Field20 = T.Field20, Field21 = T.Field21, Field22 = T.Field22, Field23 = T.Field23, Field24 = T.Field24, Field25 = T.Field25, Field26 = T.Field26, Field27 = T.Field27, Field28 = T.Field28, Field29 = T.Field29, Field30 = T.Field30, Field31 = T.Field31, Field32 = T.Field32, Field33 = T.Field33, Field34 = T.Field34, Field35 = T.Field35, Field36 = T.Field36, Field37 = T.Field37, Field38 = T.Field38, Field39 = T.Field39, Field40 = T.Field40, Field41 = T.Field41, Field42 = T.Field42, Field43 = T.Field43, Field44 = T.Field44, Field45 = T.Field45, Field46 = T.Field46, Field47 = T.Field47, Field48 = T.Field48, Field49 = T.Field49, Field50 = T.Field50, Field51 = T.Field51, Field52 = T.Field52, Field53 = T.Field53, Field54 = T.Field54, Field55 = T.Field55, Field56 = T.Field56, Field57 = T.Field57, Field58 = T.Field58, Field59 = T.Field59, Field60 = T.Field60, Field61 = T.Field61, Field62 = T.Field62, Field63 = T.Field63, Field64 = T.Field64, Field65 = T.Field65, Field66 = T.Field66, Field67 = T.Field67, Field68 = T.Field68, Field69 = T.Field69, Field70 = T.Field70, Field71 = T.Field71, Field72 = T.Field72, Field73 = T.Field73, Field74 = T.Field74, Field75 = T.Field75
    FROM Year_temp AS T WHERE [Year].ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappYear', 'INSERT INTO [Year] SELECT * FROM Year_temp WHERE ID NOT IN (SELECT ID FROM [Year])');
INSERT INTO zsysQueries VALUES ('qappDynamicFieldYear_temp', 'INSERT INTO DynamicFieldYear_temp VALUES (?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdDynamicFieldYear', 'UPDATE DynamicFieldYear SET YearID = T.YearID, DynamicFieldID = T.DynamicFieldID, Value = T.Value, Modified = T.Modified, Field6 = T.Field6, Field7 = T.Field7
    FROM DynamicFieldYear_temp AS T WHERE DynamicFieldYear.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappDynamicFieldYear', 'INSERT INTO DynamicFieldYear SELECT * FROM DynamicFieldYear_temp WHERE ID NOT IN (SELECT ID FROM DynamicFieldYear)');
INSERT INTO zsysQueries VALUES ('qappDynamicFieldCategoryYear_temp', 'INSERT INTO DynamicFieldCategoryYear_temp VALUES (?, ?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdDynamicFieldCategoryYear', 'UPDATE DynamicFieldCategoryYear SET YearID = T.YearID, DynamicFieldCategoryID = T.DynamicFieldCategoryID, Value = T.Value, Modified = T.Modified, Field6 = T.Field6, Field7 = T.Field7, Field8 = T.Field8
    FROM DynamicFieldCategoryYear_temp AS T WHERE DynamicFieldCategoryYear.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappDynamicFieldCategoryYear', 'INSERT INTO DynamicFieldCategoryYear SELECT * FROM DynamicFieldCategoryYear_temp WHERE ID NOT IN (SELECT ID FROM DynamicFieldCategoryYear)');
INSERT INTO zsysQueries VALUES ('qappDynamicFieldSubCategoryYear_temp', 'INSERT INTO DynamicFieldSubCategoryYear_temp VALUES (?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdDynamicFieldSubCategoryYear', 'UPDATE DynamicFieldSubCategoryYear SET YearID = T.YearID, DynamicFieldSubCategoryID = T.DynamicFieldSubCategoryID, Value = T.Value, Modified = T.Modified, Field6 = T.Field6, Field7 = T.Field7
    FROM DynamicFieldSubCategoryYear_temp AS T WHERE DynamicFieldSubCategoryYear.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappDynamicFieldSubCategoryYear', 'INSERT INTO DynamicFieldSubCategoryYear SELECT * FROM DynamicFieldSubCategoryYear_temp WHERE ID NOT IN (SELECT ID FROM DynamicFieldSubCategoryYear)');
INSERT INTO zsysQueries VALUES ('qappDynamicFieldYearMonth_temp', 'INSERT INTO DynamicFieldYearMonth_temp VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)');
INSERT INTO zsysQueries VALUES ('qupdDynamicFieldYearMonth', 'UPDATE DynamicFieldYearMonth SET YearID = T.YearID, DynamicFieldID = T.DynamicFieldID, Modified = T.Modified, Field5 = T.Field5, Field6 = T.Field6, Field7 = T.Field7, Field8 = T.Field8, Field9 = T.Field9, Field10 = T.Field10, Field11 = T.Field11, Field12 = T.Field12, Field13 = T.Field13, Field14 = T.Field14, Field15 = T.Field15, Field16 = T.Field16, Field17 = T.Field17, Field18 = T.Field18
    FROM DynamicFieldYearMonth_temp AS T WHERE DynamicFieldYearMonth.ID = T.ID');
INSERT INTO zsysQueries VALUES ('qappDynamicFieldYearMonth', 'INSERT INTO DynamicFieldYearMonth SELECT * FROM DynamicFieldYearMonth_temp WHERE ID NOT IN (SELECT ID FROM DynamicFieldYearMonth)');
