-- Tables that the site reads (SQLite types that the SQL Server stand-in maps to SQL Server's)
CREATE TABLE [Application] ([ApplicationID] INTEGER PRIMARY KEY, [Logo] BLOB);
CREATE TABLE [Users] ([UserID] INTEGER PRIMARY KEY, [UserName] NVARCHAR(50) NOT NULL UNIQUE, [Password] NVARCHAR(50) NOT NULL, [UserLevel] INT NOT NULL);
-- Permission: bit flags add 1, delete 2, edit 4, list 8; level -2 is a visitor who is not logged in
CREATE TABLE [UserLevelPermissions] ([UserLevelID] INT NOT NULL, [TableName] NVARCHAR(255) NOT NULL, [Permission] INT NOT NULL, PRIMARY KEY ([UserLevelID], [TableName]));
CREATE TABLE [CompanyAwards] ([CompanyAwardsID] INTEGER PRIMARY KEY, [Name_Unused] NVARCHAR(255), [Sort] INT, [Show] INT);
CREATE TABLE [CompanyAwardsDictionary] ([DictionaryID] INTEGER PRIMARY KEY, [CompanyAwardsID] INT NOT NULL, [LanguageID] INT, [Name] NVARCHAR(255), [UserID_Add] INT, [Date_Add] DATETIME, [UserID_Edit] INT, [Date_Edit] DATETIME);
CREATE TABLE [FlightCompanyDictionary] ([DictionaryID] INTEGER PRIMARY KEY, [FlightCompanyID] INT NOT NULL, [LanguageID] INT, [Name] NVARCHAR(255), [UserID_Add] INT, [Date_Add] DATETIME, [UserID_Edit] INT, [Date_Edit] DATETIME);
