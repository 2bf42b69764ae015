-- Tables of the ERP cloud link (ErpCloudStore), created when missing; runs as one batch on every open.
IF OBJECT_ID(N'dbo.ErpCloudBinding', N'U') IS NULL
    CREATE TABLE dbo.ErpCloudBinding (
        Id INT NOT NULL CONSTRAINT PK_ErpCloudBinding PRIMARY KEY CONSTRAINT CK_ErpCloudBinding_Id CHECK (Id = 1),
        BaseUrl NVARCHAR(300) NOT NULL,
        SourceIdentity NVARCHAR(200) NOT NULL,
        HistoryFrom DATE NOT NULL,
        LastVersion BIGINT NOT NULL CONSTRAINT DF_ErpCloudBinding_LastVersion DEFAULT 0,
        LastScanUtc DATETIME2 NULL,
        LastSuccessUtc DATETIME2 NULL,
        LastStatus NVARCHAR(MAX) NULL
    );
IF OBJECT_ID(N'dbo.ErpCloudRecords', N'U') IS NULL
    CREATE TABLE dbo.ErpCloudRecords (
        Entity NVARCHAR(100) NOT NULL,
        ExternalId NVARCHAR(200) NOT NULL,
        ContentHash NVARCHAR(64) NOT NULL,
        Version BIGINT NOT NULL,
        Deleted BIT NOT NULL,
        CONSTRAINT PK_ErpCloudRecords PRIMARY KEY (Entity, ExternalId)
    );
IF OBJECT_ID(N'dbo.ErpCloudOutbox', N'U') IS NULL
    CREATE TABLE dbo.ErpCloudOutbox (
        SequenceId BIGINT IDENTITY(1,1) NOT NULL CONSTRAINT PK_ErpCloudOutbox PRIMARY KEY,
        BatchId NVARCHAR(64) NOT NULL,
        Body NVARCHAR(MAX) NOT NULL,
        RecordCount INT NOT NULL,
        CreatedUtc DATETIME2 NOT NULL CONSTRAINT DF_ErpCloudOutbox_CreatedUtc DEFAULT SYSUTCDATETIME()
    );
