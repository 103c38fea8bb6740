-- Database schema of SellaRio (SQL Server, T-SQL): the tables DbLayer reads and writes.
CREATE TABLE [dbo].[T_FileData] (
    [FileID] INT IDENTITY(1,1) PRIMARY KEY,
    [FileNameFullPath] NVARCHAR(400) NOT NULL,
    [LastWrite] DATETIME NULL
);
CREATE TABLE [dbo].[T_LicenseActions] (
    [LogDate] DATETIME NOT NULL,
    [Action] NVARCHAR(50) NULL,
    [AppID] NVARCHAR(200) NULL,
    [Username] NVARCHAR(100) NULL,
    [Computername] NVARCHAR(100) NULL,
    [AdditInfo] NVARCHAR(1000) NULL,
    [FileID] INT NULL,
    [INOUT] INT NULL,
    [LicensesInUse] INT NULL,
    [Source] NVARCHAR(50) NULL,
    [Unnecessary] BIT NOT NULL DEFAULT 0
);
CREATE TABLE [dbo].[T_Mitarbeiter] (
    [MitarbeiterID] INT IDENTITY(1,1) PRIMARY KEY,
    [MitarbeiterName] NVARCHAR(100) NOT NULL,
    [AbteilungName] NVARCHAR(100) NULL
);
CREATE TABLE [dbo].[T_LicenseTranslations] (
    [ID] INT IDENTITY(1,1) PRIMARY KEY,
    [ProductName] NVARCHAR(200) NULL,
    [ServerAddress] NVARCHAR(200) NULL,
    [ServerID] NVARCHAR(100) NULL,
    [PackageName] NVARCHAR(200) NULL,
    [LicenseCount] INT NULL
);
CREATE TABLE [dbo].[T_IncludedSoftware] (
    [ID] INT IDENTITY(1,1) PRIMARY KEY,
    [ComponentName] NVARCHAR(200) NULL,
    [Origin] INT NULL
);
