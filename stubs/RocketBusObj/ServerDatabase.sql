-- The server stand-in's own database (RocketBusObj.CBO): made from this script when its file is
-- absent. The synchronised tables have the client's field order; the rows below are a small
-- starting data set: two users (login demo/demo and other/other), their farms, groups and years,
-- and the static data.

CREATE TABLE zsysSynchModifications (TableName VARCHAR(64), LastModified DATETIME, IsStatic BIT, [Order] INTEGER);
CREATE TABLE GroupType (ID INTEGER PRIMARY KEY, Description VARCHAR(50));
CREATE TABLE LicenseSettings (Locale VARCHAR(50), Amount CURRENCY, TaxDesc VARCHAR(50), TaxRate DOUBLE, Taxable BIT,
    Currency VARCHAR(10));
-- Which user each client instance is synchronising, until it completes.
CREATE TABLE HoldingUser_ (ServerID INTEGER, InstanceID VARCHAR(50));
-- One row for each machine id handed out.
CREATE TABLE Instance (ID INTEGER PRIMARY KEY AUTOINCREMENT, Issued DATETIME);
-- Messages for clients whose version differs from Version (Type 1 error, 2 information).
CREATE TABLE Message (Text VARCHAR(255), Type INTEGER, Version VARCHAR(20));
-- Completed account (billing) transactions.
CREATE TABLE AccountTransaction (ID INTEGER PRIMARY KEY, GroupServerID INTEGER, FarmServerID INTEGER, FarmName VARCHAR(100),
    Quantity INTEGER, LicenseType INTEGER, Created DATETIME);

CREATE TABLE User_ (
    ID INTEGER PRIMARY KEY, ServerID INTEGER, Username VARCHAR(50), Password VARCHAR(50),
    Fullname VARCHAR(100), Modified DATETIME, Field7 TEXT, Field8 TEXT, Field9 TEXT, Field10 TEXT
);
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
CREATE TABLE Group_ (
    ID INTEGER PRIMARY KEY, ServerID INTEGER, GroupTypeID INTEGER, Name VARCHAR(100),
    Modified DATETIME, Field6 TEXT, Field7 TEXT
);
CREATE TABLE FarmGroup (
    ID INTEGER PRIMARY KEY, FarmID INTEGER, GroupID INTEGER, FarmOK BIT DEFAULT 0,
    GroupOK BIT DEFAULT 0, Modified DATETIME, Field7 TEXT, Field8 TEXT, Field9 TEXT, Field10 TEXT
);
CREATE TABLE Year2 (
    ID INTEGER PRIMARY KEY, YearID INTEGER, Modified DATETIME, Field4 TEXT, Field5 TEXT,
    Field6 TEXT, Field7 TEXT
);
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
CREATE TABLE DynamicFieldYear (
    ID INTEGER PRIMARY KEY, YearID INTEGER, DynamicFieldID INTEGER, Value VARCHAR(255),
    Modified DATETIME, Field6 TEXT, Field7 TEXT
);
CREATE TABLE DynamicFieldCategoryYear (
    ID INTEGER PRIMARY KEY, YearID INTEGER, DynamicFieldCategoryID INTEGER, Value VARCHAR(255),
    Modified DATETIME, Field6 TEXT, Field7 TEXT, Field8 TEXT
);
CREATE TABLE DynamicFieldSubCategoryYear (
    ID INTEGER PRIMARY KEY, YearID INTEGER, DynamicFieldSubCategoryID INTEGER, Value VARCHAR(255),
    Modified DATETIME, Field6 TEXT, Field7 TEXT
);
CREATE TABLE DynamicFieldYearMonth (
    ID INTEGER PRIMARY KEY, YearID INTEGER, DynamicFieldID INTEGER, Modified DATETIME, Field5 TEXT,
    Field6 TEXT, Field7 TEXT, Field8 TEXT, Field9 TEXT, Field10 TEXT, Field11 TEXT, Field12 TEXT,
    Field13 TEXT, Field14 TEXT, Field15 TEXT, Field16 TEXT, Field17 TEXT, Field18 TEXT
);

INSERT INTO zsysSynchModifications VALUES ('GroupType', '2026-12-01 09:00:00', -1, 8);
INSERT INTO zsysSynchModifications VALUES ('LicenseSettings', '2026-12-01 09:00:00', -1, 9);
INSERT INTO zsysSynchModifications VALUES ('zsysSynchModifications', '2026-12-01 09:00:00', -1, 10);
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

INSERT INTO GroupType VALUES (1, 'BrisaLin Account');
INSERT INTO GroupType VALUES (2, 'Discussion Group');
INSERT INTO LicenseSettings VALUES ('Australia', 300, 'GST', 0.1, -1, 'AUD');
INSERT INTO LicenseSettings VALUES ('United Kingdom', 250, 'VAT', 0.2, -1, 'GBP');
INSERT INTO LicenseSettings VALUES ('United States', 275, 'Sales Tax', 0, 0, 'USD');
INSERT INTO Message VALUES ('This server expects client version 1.0.0.', 2, '1.0.0');

INSERT INTO User_ (ID, ServerID, Username, Password, Fullname, Modified) VALUES (1, 1, 'demo', 'demo', 'Demo Farmer', '2026-12-01 09:00:00');
INSERT INTO User_ (ID, ServerID, Username, Password, Fullname, Modified) VALUES (2, 2, 'other', 'other', 'Other Farmer', '2026-12-01 09:00:00');
INSERT INTO Farm (ID, ServerID, UserID, Name, FreeAreaAllowance, LicenseExpiry, Modified)
    VALUES (1, 1, 1, 'North Farm', 3, '2027-06-30 00:00:00', '2026-12-01 09:00:00');
INSERT INTO Farm (ID, ServerID, UserID, Name, FreeAreaAllowance, LicenseExpiry, Modified)
    VALUES (2, 2, 1, 'South Farm', 3, '2026-06-30 00:00:00', '2026-12-01 09:00:00');
INSERT INTO Farm (ID, ServerID, UserID, Name, FreeAreaAllowance, LicenseExpiry, Modified)
    VALUES (3, 3, 2, 'Other Farm', 3, '2027-06-30 00:00:00', '2026-12-01 09:00:00');
INSERT INTO Group_ (ID, ServerID, GroupTypeID, Name, Modified) VALUES (1, 1, 1, 'Demo Account', '2026-12-01 09:00:00');
INSERT INTO FarmGroup (ID, FarmID, GroupID, FarmOK, GroupOK, Modified) VALUES (1, 1, 1, -1, -1, '2026-12-01 09:00:00');
INSERT INTO FarmGroup (ID, FarmID, GroupID, FarmOK, GroupOK, Modified) VALUES (2, 2, 1, -1, -1, '2026-12-01 09:00:00');
INSERT INTO [Year] (ID, FarmID, Name, IsFreeArea, Modified) VALUES (1, 1, '2025', 0, '2026-12-01 09:00:00');
INSERT INTO [Year] (ID, FarmID, Name, IsFreeArea, Modified) VALUES (2, 1, '2026', -1, '2026-12-01 09:00:00');
INSERT INTO [Year] (ID, FarmID, Name, IsFreeArea, Modified) VALUES (3, 2, '2026', 0, '2026-12-01 09:00:00');
INSERT INTO [Year] (ID, FarmID, Name, IsFreeArea, Modified) VALUES (4, 3, '2026', 0, '2026-12-01 09:00:00');
INSERT INTO Year2 (ID, YearID, Modified) VALUES (1, 1, '2026-12-01 09:00:00');
INSERT INTO DynamicFieldYear (ID, YearID, DynamicFieldID, Value, Modified) VALUES (1, 1, 11352, 'Full', '2026-12-01 09:00:00');
INSERT INTO DynamicFieldCategoryYear (ID, YearID, DynamicFieldCategoryID, Value, Modified) VALUES (1, 1, 1, '1', '2026-12-01 09:00:00');
INSERT INTO DynamicFieldSubCategoryYear (ID, YearID, DynamicFieldSubCategoryID, Value, Modified) VALUES (1, 1, 1, '1', '2026-12-01 09:00:00');
INSERT INTO DynamicFieldYearMonth (ID, YearID, DynamicFieldID, Modified) VALUES (1, 1, 1, '2026-12-01 09:00:00');
