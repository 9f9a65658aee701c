-- One row for each statement run within an execution logged in audit.Logs.
CREATE SCHEMA IF NOT EXISTS audit;

CREATE TABLE IF NOT EXISTS audit.LogStatements (
    LogStatementId int IDENTITY(1, 1) NOT NULL CONSTRAINT PK_LogStatements PRIMARY KEY,
    LogId int NOT NULL CONSTRAINT FK_LogStatements_Logs REFERENCES audit.Logs (LogId),
    Statement nvarchar(max) NOT NULL,
    StartTime datetime2 NOT NULL CONSTRAINT DF_LogStatements_StartTime DEFAULT sysdatetime(),
    EndTime datetime2 NULL,
    [RowCount] int NULL
);
