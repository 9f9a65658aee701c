-- Fills the time table with the days from 2000 to 2040 that it does not hold yet.
CREATE OR ALTER PROCEDURE dbo.Initialization
AS
BEGIN
    SET NOCOUNT ON;

    INSERT INTO dwh.DimDates (DateKey, [Date], [Year], [Quarter], [Month], [MonthName], [Day], [WeekDay], [DayName])
    SELECT CONVERT(int, CONVERT(char(8), d.[Date], 112)), d.[Date], YEAR(d.[Date]), DATEPART(quarter, d.[Date]),
           MONTH(d.[Date]), DATENAME(month, d.[Date]), DAY(d.[Date]), DATEPART(weekday, d.[Date]), DATENAME(weekday, d.[Date])
    FROM (
        SELECT DATEADD(day, n.Number, CONVERT(date, '20000101')) AS [Date]
        FROM (
            SELECT TOP (DATEDIFF(day, '20000101', '20410101'))
                   ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) - 1 AS Number
            FROM sys.all_objects a CROSS JOIN sys.all_objects b
        ) AS n
    ) AS d
    WHERE NOT EXISTS (SELECT 1 FROM dwh.DimDates x WHERE x.[Date] = d.[Date]);
END
