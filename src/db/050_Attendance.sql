-- Attendance: the kinds of statistics, and the week endings of a year for the report pickers.

-- The kinds of attendance statistics the ad hoc report offers (tblCtcLookup category iAtt.StatType).
CREATE VIEW dbo.vwAttendanceStatType_HOPE AS
SELECT LookupKey AS StatType FROM dbo.tblCtcLookup WHERE LookupCat = 'iAtt.StatType';
GO
-- Every Sunday of a year: the last day of each week that starts on Monday.
CREATE FUNCTION dbo.fnAtt_GetDateForLastDayOfWeekForYear (@Year nvarchar(4)) RETURNS TABLE AS
RETURN (SELECT DATEADD(dd, 7 * value + (8 - DATEPART(dw, DATEFROMPARTS(CONVERT(int, @Year), 1, 1))) % 7, DATEFROMPARTS(CONVERT(int, @Year), 1, 1)) AS LastDayOfWeek
    FROM GENERATE_SERIES(0, 52)
    WHERE YEAR(DATEADD(dd, 7 * value + (8 - DATEPART(dw, DATEFROMPARTS(CONVERT(int, @Year), 1, 1))) % 7, DATEFROMPARTS(CONVERT(int, @Year), 1, 1))) = CONVERT(int, @Year))
GO
INSERT INTO dbo.tblCtcLookup (LookupCat, LookupKey, Description, DispOrder) VALUES
    (N'iAtt.StatType', N'Worship', N'Worship service', 1), (N'iAtt.StatType', N'Life Group', N'Life group', 2);
GO
