-- One row for each execution of a procedure, a load or a job.
CREATE SCHEMA IF NOT EXISTS audit;

CREATE TABLE IF NOT EXISTS audit.Logs (
    LogId int IDENTITY(1, 1) NOT NULL CONSTRAINT PK_Logs PRIMARY KEY,
    ProcedureName nvarchar(256) NOT NULL,
    StartTime datetime2 NOT NULL CONSTRAINT DF_Logs_StartTime DEFAULT sysdatetime(),
    EndTime datetime2 NULL,
    Status nvarchar(20) NOT NULL CONSTRAINT DF_Logs_Status DEFAULT N'Running',
    ErrorMessage nvarchar(max) NULL
);
