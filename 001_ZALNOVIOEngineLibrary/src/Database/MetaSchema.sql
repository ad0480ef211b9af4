-- Meta database of the monitoring engine: notable queries, the search cache, monitored computers.
CREATE TABLE SQLServerNotableQuery (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    LogicHash VARBINARY(20) NOT NULL,
    SQLServerNotableQueryParentId INT NULL,
    CollectionDate DATETIME NOT NULL,
    CommandType NVARCHAR(100) NULL,
    SQLText NVARCHAR(MAX) NOT NULL,
    OriginalText NVARCHAR(MAX) NOT NULL
);
GO
CREATE TABLE SearchCacheType (
    Id INT NOT NULL PRIMARY KEY,
    FixedName NVARCHAR(100) NOT NULL
);
GO
INSERT INTO SearchCacheType (Id, FixedName) VALUES (1, 'SQLServerNotableQuery');
GO
CREATE TABLE SearchCacheToken (
    Id INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Word NVARCHAR(200) NOT NULL
);
GO
CREATE TABLE SearchCacheAssociation (
    SearchCacheTypeId INT NOT NULL,
    EntityId INT NOT NULL,
    SearchCacheTokenId INT NOT NULL,
    Weight INT NOT NULL
);
GO
CREATE TABLE Domains (
    Id INT NOT NULL PRIMARY KEY,
    IsWorkgroup BIT NOT NULL,
    FullyQualifiedName NVARCHAR(200) NOT NULL
);
GO
CREATE TABLE Credentials (
    Id INT NOT NULL PRIMARY KEY,
    DomainId INT NOT NULL
);
GO
CREATE TABLE Computer (
    Id INT NOT NULL PRIMARY KEY,
    Name NVARCHAR(200) NOT NULL,
    DomainId INT NOT NULL,
    CredentialId INT NOT NULL,
    FullyQualifyWMI BIT NOT NULL
);
GO
CREATE TABLE ComputerLicenseModule (
    ComputerId INT NOT NULL,
    LicenseModuleFixedName NVARCHAR(100) NOT NULL,
    Enabled BIT NOT NULL
);
GO
-- Returns the id of the row with this logic hash and parent, adding the row when there is none.
CREATE PROCEDURE MergeSQLServerNotableQuery
    @LogicHash VARBINARY(20),
    @SQLServerNotableQueryParentId INT = NULL,
    @CollectionDate DATETIME,
    @CommandType NVARCHAR(100) = NULL,
    @SQLText NVARCHAR(MAX),
    @OriginalText NVARCHAR(MAX)
AS
BEGIN
    INSERT INTO SQLServerNotableQuery (LogicHash, SQLServerNotableQueryParentId, CollectionDate, CommandType, SQLText, OriginalText)
    SELECT @LogicHash, @SQLServerNotableQueryParentId, @CollectionDate, @CommandType, @SQLText, @OriginalText
    WHERE NOT EXISTS (SELECT 1 FROM SQLServerNotableQuery
        WHERE LogicHash = @LogicHash AND COALESCE(SQLServerNotableQueryParentId, 0) = COALESCE(@SQLServerNotableQueryParentId, 0));

    SELECT Id FROM SQLServerNotableQuery
    WHERE LogicHash = @LogicHash AND COALESCE(SQLServerNotableQueryParentId, 0) = COALESCE(@SQLServerNotableQueryParentId, 0);
END
GO
