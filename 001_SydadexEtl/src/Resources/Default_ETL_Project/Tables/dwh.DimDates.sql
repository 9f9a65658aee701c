-- The time table of the data warehouse: one row a day, filled by the Initialization procedure.
CREATE SCHEMA IF NOT EXISTS dwh;

CREATE TABLE IF NOT EXISTS dwh.DimDates (
    DateKey int NOT NULL CONSTRAINT PK_DimDates PRIMARY KEY,
    [Date] date NOT NULL,
    [Year] smallint NOT NULL,
    [Quarter] tinyint NOT NULL,
    [Month] tinyint NOT NULL,
    [MonthName] nvarchar(20) NOT NULL,
    [Day] tinyint NOT NULL,
    [WeekDay] tinyint NOT NULL,
    [DayName] nvarchar(20) NOT NULL
);
