-- SQL Server schema of every table that the LINQ to SQL classes map, in schema dbo: each column
-- as its Column attribute's DbType says, and a foreign key where an association names one.

CREATE TABLE dbo.CenterPackages (
    PackageAutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    PackageName NVARCHAR(100) NOT NULL,
    DeployDateTime DATETIME NOT NULL,
    PackageFile VARBINARY(MAX) NOT NULL,
    PackageSize BIGINT NOT NULL,
    CompanyCode NVARCHAR(20) NOT NULL
)
GO

CREATE TABLE dbo.ProcessDailySchedules (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    PackageAutoID BIGINT NOT NULL,
    Parameter NVARCHAR(MAX),
    ComputerName NVARCHAR(100) NOT NULL,
    DayStart NVARCHAR(20) NOT NULL,
    StartTime SMALLDATETIME NOT NULL,
    Active BIT NOT NULL,
    CompanyCode NVARCHAR(20) NOT NULL,
    FOREIGN KEY (PackageAutoID) REFERENCES dbo.CenterPackages (PackageAutoID) ON DELETE CASCADE
)
GO

CREATE TABLE dbo.ProcessMontlySchedules (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    PackageAutoID BIGINT NOT NULL,
    Parameter NVARCHAR(MAX),
    ComputerName NVARCHAR(100) NOT NULL,
    DayStart TINYINT NOT NULL,
    StartTime SMALLDATETIME NOT NULL,
    Active BIT NOT NULL,
    CompanyCode NVARCHAR(20) NOT NULL,
    FOREIGN KEY (PackageAutoID) REFERENCES dbo.CenterPackages (PackageAutoID) ON DELETE CASCADE
)
GO

CREATE TABLE dbo.ProcessQueues (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    PackageAutoID BIGINT NOT NULL,
    Parameter NVARCHAR(MAX),
    CreateDateTime DATETIME NOT NULL,
    UseMaxTime INT NOT NULL,
    ProcessByComputerName NVARCHAR(100),
    ProcessStartDateTime DATETIME,
    CompanyCode NVARCHAR(20) NOT NULL,
    FOREIGN KEY (PackageAutoID) REFERENCES dbo.CenterPackages (PackageAutoID) ON DELETE CASCADE
)
GO

CREATE TABLE dbo.ProcessLogs (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    ProcessName NVARCHAR(50) NOT NULL,
    ProcessVersion NVARCHAR(50) NOT NULL,
    ComputerName NVARCHAR(150) NOT NULL,
    ProcessLevel INT NOT NULL,
    ProcessDateTime DATETIME NOT NULL,
    ProcessStatus NVARCHAR(250) NOT NULL,
    ReferLogAutoID BIGINT,
    CompanyCode NVARCHAR(20) NOT NULL
)
GO

CREATE TABLE dbo.ProcessResults (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    ProcessName NVARCHAR(50) NOT NULL,
    ProcessVersion NVARCHAR(50) NOT NULL,
    ComputerName NVARCHAR(100),
    ProcessStart DATETIME NOT NULL,
    ProcessStop DATETIME NOT NULL,
    Result NVARCHAR(250) NOT NULL,
    CompanyCode NVARCHAR(20) NOT NULL
)
GO

CREATE TABLE dbo.ProcessSelections (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    ProcessCode NCHAR(2) NOT NULL,
    ProcessName NVARCHAR(100) NOT NULL,
    ProcessDescription NVARCHAR(250),
    C1 SMALLINT NOT NULL,
    C2 SMALLINT NOT NULL,
    C3 SMALLINT NOT NULL,
    C4 SMALLINT NOT NULL,
    C5 SMALLINT NOT NULL,
    C6 SMALLINT NOT NULL,
    CAVG DECIMAL(3,2),
    B1 SMALLINT NOT NULL,
    B2 SMALLINT NOT NULL,
    B3 SMALLINT NOT NULL,
    B4 SMALLINT NOT NULL,
    B5 SMALLINT NOT NULL,
    B6 SMALLINT NOT NULL,
    BAVG DECIMAL(3,2),
    Result NVARCHAR(50),
    Active BIT NOT NULL,
    NC1 NVARCHAR(250),
    NC2 NVARCHAR(250),
    NC3 NVARCHAR(250),
    NC4 NVARCHAR(250),
    NC5 NVARCHAR(250),
    NC6 NVARCHAR(250),
    NB1 NVARCHAR(250),
    NB2 NVARCHAR(250),
    NB3 NVARCHAR(250),
    NB4 NVARCHAR(250),
    NB5 NVARCHAR(250),
    NB6 NVARCHAR(250),
    CompanyCode NVARCHAR(20) NOT NULL
)
GO

CREATE TABLE dbo.ProcessSettings (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    ProcessName NVARCHAR(150) NOT NULL,
    VariableName NVARCHAR(50) NOT NULL,
    VariableValue NVARCHAR(250) NOT NULL,
    CompanyCode NVARCHAR(20) NOT NULL
)
GO

CREATE TABLE dbo.ProcessSecureSettings (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    ProcessName NVARCHAR(150) NOT NULL,
    VariableName NVARCHAR(50) NOT NULL,
    VariableValue NVARCHAR(250) NOT NULL,
    CompanyCode NVARCHAR(20) NOT NULL,
    HandleBy NVARCHAR(20)
)
GO

CREATE TABLE dbo.ParameterLogs (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    CompanyCode NVARCHAR(20) NOT NULL,
    PackageName NVARCHAR(100) NOT NULL,
    Parameter NVARCHAR(MAX) NOT NULL,
    CreateDateTime SMALLDATETIME NOT NULL,
    GetByComputerName NVARCHAR(50),
    GetDateTime SMALLDATETIME
)
GO

CREATE TABLE dbo.EventLogs (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    CreateDateTime SMALLDATETIME,
    ApplicationName NVARCHAR(50),
    ApplicationVersion NVARCHAR(50),
    Username NVARCHAR(50),
    ComputerName NVARCHAR(100),
    LogDescription NVARCHAR(150),
    CompanyCode NVARCHAR(20) NOT NULL
)
GO

CREATE TABLE dbo.WebServiceLogs (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    ReqDt DATETIME,
    ActionCode NVARCHAR(10),
    ReqFrom NVARCHAR(50),
    ReqNo NVARCHAR(50),
    ReqRef1 NVARCHAR(MAX),
    ReqRef2 NVARCHAR(MAX),
    ReqRef3 NVARCHAR(MAX),
    ReqRef4 NVARCHAR(MAX),
    ReqRef5 NVARCHAR(MAX),
    ReqSOAP NTEXT,
    ResDt DATETIME,
    ResCode NVARCHAR(10),
    ResMessage NVARCHAR(MAX),
    ResRef1 NVARCHAR(MAX),
    ResRef2 NVARCHAR(MAX),
    ResRef3 NVARCHAR(MAX),
    ResRef4 NVARCHAR(MAX),
    ResRef5 NVARCHAR(MAX),
    ResSOAP NTEXT,
    CompanyCode NVARCHAR(20) NOT NULL,
    ServiceVersion NVARCHAR(50)
)
GO

CREATE TABLE dbo.MessageLogs (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    ReqDt DATETIME,
    ReqFrom NVARCHAR(50),
    ReqTo NVARCHAR(50),
    ReqCommand NVARCHAR(50),
    ReqMessage NVARCHAR(MAX),
    ResDt DATETIME,
    ResMessage NVARCHAR(MAX),
    CompanyCode NVARCHAR(20) NOT NULL
)
GO

CREATE TABLE dbo.tCompanyProfiles (
    AutoID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    CompanyCode NVARCHAR(20) NOT NULL,
    CompanyName NVARCHAR(200) NOT NULL,
    CompanyAddress NVARCHAR(200),
    ExpiryDate DATE NOT NULL
)
GO

CREATE TABLE dbo.UserGroups (
    GroupCode BIGINT NOT NULL IDENTITY PRIMARY KEY,
    GroupName NVARCHAR(30) NOT NULL,
    Description NVARCHAR(100),
    CompanyCode NVARCHAR(20) NOT NULL
)
GO

CREATE TABLE dbo.Users (
    ID BIGINT NOT NULL IDENTITY PRIMARY KEY,
    Username NVARCHAR(20) NOT NULL,
    Password NVARCHAR(20) NOT NULL,
    FirstName NVARCHAR(30) NOT NULL,
    LastName NVARCHAR(50),
    Active BIT,
    BirthDate DATETIME,
    Email NVARCHAR(50),
    Address NVARCHAR(100),
    PostalCode NVARCHAR(15),
    MobilePhone NVARCHAR(25),
    HomePhone NVARCHAR(25),
    Photo IMAGE,
    Notes NVARCHAR(100),
    GroupCode BIGINT NOT NULL,
    CompanyCode NVARCHAR(20) NOT NULL,
    UNIQUE (Username, CompanyCode),
    FOREIGN KEY (GroupCode) REFERENCES dbo.UserGroups (GroupCode) ON DELETE CASCADE
)
GO

CREATE TABLE dbo.UserSpecificPackages (
    Username NVARCHAR(20) NOT NULL,
    PackageAutoID BIGINT NOT NULL,
    PackageName NVARCHAR(100),
    CompanyCode NVARCHAR(20) NOT NULL,
    PRIMARY KEY (Username, PackageAutoID, CompanyCode),
    FOREIGN KEY (Username, CompanyCode) REFERENCES dbo.Users (Username, CompanyCode) ON DELETE CASCADE
)
GO

CREATE TABLE dbo.tFeatureGroups (
    FeatureGroupCode NCHAR(9) NOT NULL PRIMARY KEY,
    Description NVARCHAR(50),
    UnderGroupCode NCHAR(9),
    FOREIGN KEY (UnderGroupCode) REFERENCES dbo.tFeatureGroups (FeatureGroupCode)
)
GO

CREATE TABLE dbo.tFeatures (
    FeatureName NVARCHAR(30) NOT NULL PRIMARY KEY,
    Description NVARCHAR(100),
    FeatureGroupCode NCHAR(9) NOT NULL,
    FOREIGN KEY (FeatureGroupCode) REFERENCES dbo.tFeatureGroups (FeatureGroupCode) ON DELETE CASCADE
)
GO

CREATE TABLE dbo.AllowUseFeatures (
    GroupCode BIGINT NOT NULL,
    FeatureName NVARCHAR(30) NOT NULL,
    PRIMARY KEY (GroupCode, FeatureName),
    FOREIGN KEY (GroupCode) REFERENCES dbo.UserGroups (GroupCode) ON DELETE CASCADE,
    FOREIGN KEY (FeatureName) REFERENCES dbo.tFeatures (FeatureName) ON DELETE CASCADE
)
GO

CREATE TABLE dbo.tNavigatorGroups (
    NavigatorGroupCode NCHAR(9) NOT NULL PRIMARY KEY,
    Description NVARCHAR(50),
    UnderGroupCode NCHAR(9),
    FOREIGN KEY (UnderGroupCode) REFERENCES dbo.tNavigatorGroups (NavigatorGroupCode)
)
GO

CREATE TABLE dbo.tNavigatorBarButtons (
    ButtonName NVARCHAR(30) NOT NULL PRIMARY KEY,
    Description NVARCHAR(100),
    NavigatorGroupCode NCHAR(9),
    FOREIGN KEY (NavigatorGroupCode) REFERENCES dbo.tNavigatorGroups (NavigatorGroupCode) ON DELETE CASCADE
)
GO

CREATE TABLE dbo.AllowUseNavigatorBarButtons (
    GroupCode BIGINT NOT NULL,
    ButtonName NVARCHAR(30) NOT NULL,
    PRIMARY KEY (GroupCode, ButtonName),
    FOREIGN KEY (GroupCode) REFERENCES dbo.UserGroups (GroupCode) ON DELETE CASCADE,
    FOREIGN KEY (ButtonName) REFERENCES dbo.tNavigatorBarButtons (ButtonName) ON DELETE CASCADE
)
GO
