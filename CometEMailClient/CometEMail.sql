-- The tables CometEMailClient reads and writes, in types that SQL Server and SQLite both accept.
-- On SQL Server run it in the Comet database; the SQL Server stand-in (stubs/SqlServerStandIn) loads it
-- into its SQLite file when that file is new.

-- One row per queued e-mail; ReadyToSend_tblEMailLog = 1 queues it. SQLite numbers a row whose
-- ID_tblEMailLog is left out; SQL Server needs the ID in the INSERT.
CREATE TABLE tblEMailLog (
    ID_tblEMailLog INTEGER NOT NULL PRIMARY KEY,
    TO_tblEMailLog NVARCHAR(1000) NULL,
    From_tblEMailLog NVARCHAR(255) NULL,
    CC_tblEMailLog NVARCHAR(1000) NULL,
    BC_tblEMailLog NVARCHAR(1000) NULL,
    Subject_tblEMailLog NVARCHAR(255) NULL,
    Body_tblEMailLog NTEXT NULL,
    FileAttachment01_tblEMailLog NVARCHAR(255) NULL,
    FileAttachment02_tblEMailLog NVARCHAR(255) NULL,
    FileAttachment03_tblEMailLog NVARCHAR(255) NULL,
    ReadyToSend_tblEMailLog INT NOT NULL DEFAULT 0,
    Sent_tblEMailLog INT NOT NULL DEFAULT 0,
    SendSuccessful_tblEMailLog INT NOT NULL DEFAULT 0,
    SendResults_tblEMailLog NVARCHAR(50) NULL,
    ErrorMessages_tblEMailLog NTEXT NULL,
    DateTimeAttempted_tblEMailLog DATETIME NULL,
    DateTimeSent_tblEMailLog DATETIME NULL,
    HTMLFormatUsed_tblEMailLog INT NOT NULL DEFAULT 0
);

-- Named settings; 'EMail Default Send From Address' is the sender of the retry after a failed send.
CREATE TABLE tlkpLookupVariablesServS (
    Variable_LookupVariables NVARCHAR(100) NOT NULL PRIMARY KEY,
    TextValue_LookupVariables NVARCHAR(255) NULL
);
