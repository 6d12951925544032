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
-- Attendance v1/v2. An event is a tblCtcContact row (Category Attendance, Misc the group id);
-- its attendees are tblCtcContactInfo rows whose Status is Pre + Post + type, e.g. 'P0RR' for a
-- regular present before the meeting only, or '0PIN' for a new friend present after it.
CREATE TABLE dbo.tblAttendanceType (
    ContactID int NOT NULL PRIMARY KEY,
    RefContactID int NULL,
    GroupID int NULL,
    AddnAtt1 int NULL,
    AddnAtt2 int NULL,
    AddnAtt3 int NULL,
    AddnAtt4 int NULL,
    NoEventReason nvarchar(200) NULL,
    SubmittedJSON nvarchar(max) NULL,
    -- The v1 page's five reflection boxes, saved through their PG markup mapping.
    Enjoy nvarchar(1000) NULL,
    Exalt nvarchar(1000) NULL,
    Edify nvarchar(1000) NULL,
    Envision nvarchar(1000) NULL,
    Encourage nvarchar(1000) NULL
);
GO
CREATE TABLE dbo.tblAttendanceSD (
    ContactID int NOT NULL,
    RoleID int NOT NULL,
    Salvation bit NOT NULL DEFAULT 0,
    Decision bit NOT NULL DEFAULT 0,
    CONSTRAINT PK_tblAttendanceSD PRIMARY KEY (ContactID, RoleID)
);
GO
-- The event names attendance can be taken for: reference events (Category AttendanceSubject)
-- whose times are the default meeting times; Misc 'Lock' keeps every meeting on those dates.
CREATE VIEW dbo.vwAttendanceSubject AS
SELECT ContactID, Subject, TargetDate, EndDate, CAST(CASE WHEN Misc = N'Lock' THEN 1 ELSE 0 END AS bit) AS AttendanceDateLock
FROM dbo.tblCtcContact WHERE Category = N'AttendanceSubject';
GO
-- One row per event with the number present before (PRA_) and after (POA_) by attendee type.
CREATE VIEW dbo.vwAttendanceHistoryList AS
SELECT C.ContactID, C.Subject AS EventName, C.TargetDate AS FromDate, C.EndDate AS ToDate, AT.GroupID,
    AT.AddnAtt1, AT.AddnAtt2, AT.AddnAtt3, AT.AddnAtt4, AT.NoEventReason,
    SUM(CASE WHEN SUBSTRING(CI.Status, 4, 1) = 'R' AND SUBSTRING(CI.Status, 1, 1) <> '0' THEN 1 ELSE 0 END) AS PRA_Regular,
    SUM(CASE WHEN SUBSTRING(CI.Status, 4, 1) = 'R' AND SUBSTRING(CI.Status, 2, 1) <> '0' THEN 1 ELSE 0 END) AS POA_Regular,
    SUM(CASE WHEN SUBSTRING(CI.Status, 4, 1) = 'I' AND SUBSTRING(CI.Status, 1, 1) <> '0' THEN 1 ELSE 0 END) AS PRA_Integration,
    SUM(CASE WHEN SUBSTRING(CI.Status, 4, 1) = 'I' AND SUBSTRING(CI.Status, 2, 1) <> '0' THEN 1 ELSE 0 END) AS POA_Integration,
    SUM(CASE WHEN SUBSTRING(CI.Status, 4, 1) = 'N' AND SUBSTRING(CI.Status, 1, 1) <> '0' THEN 1 ELSE 0 END) AS PRA_NewFriend,
    SUM(CASE WHEN SUBSTRING(CI.Status, 4, 1) = 'N' AND SUBSTRING(CI.Status, 2, 1) <> '0' THEN 1 ELSE 0 END) AS POA_NewFriend,
    SUM(CASE WHEN SUBSTRING(CI.Status, 4, 1) = 'G' AND SUBSTRING(CI.Status, 1, 1) <> '0' THEN 1 ELSE 0 END) AS PRA_Guest,
    SUM(CASE WHEN SUBSTRING(CI.Status, 4, 1) = 'G' AND SUBSTRING(CI.Status, 2, 1) <> '0' THEN 1 ELSE 0 END) AS POA_Guest,
    (SELECT COUNT(*) FROM dbo.tblAttendanceSD SD WHERE SD.ContactID = C.ContactID AND SD.Salvation = 1) AS Salvation,
    (SELECT COUNT(*) FROM dbo.tblAttendanceSD SD WHERE SD.ContactID = C.ContactID AND SD.Decision = 1) AS Decision
FROM dbo.tblCtcContact C INNER JOIN dbo.tblAttendanceType AT ON C.ContactID = AT.ContactID
    LEFT OUTER JOIN dbo.tblCtcContactInfo CI ON C.ContactID = CI.ContactID
GROUP BY C.ContactID, C.Subject, C.TargetDate, C.EndDate, AT.GroupID, AT.AddnAtt1, AT.AddnAtt2, AT.AddnAtt3, AT.AddnAtt4, AT.NoEventReason;
GO
-- A group's leaders (role bit 4) take its attendance.
CREATE FUNCTION dbo.fnAtt_CanTakeAttendance (@GroupID int, @PersonID int) RETURNS int AS
BEGIN
    RETURN CASE WHEN EXISTS (SELECT 1 FROM dbo.tblCtcRoleGDA WHERE GroupID = @GroupID AND PersonID = @PersonID AND (ConsolidatedBitMask & 4) = 4) THEN 1 ELSE 0 END
END
GO
-- Attendance may be saved for events up to 30 days ago.
CREATE FUNCTION dbo.fnAtt_CanSaveAttendance (@LoginID int, @EventDate datetime) RETURNS int AS
BEGIN
    RETURN CASE WHEN DATEDIFF(dd, @EventDate, GETDATE()) <= 30 THEN 1 ELSE 0 END
END
GO
-- Which parts of the attendance page a group uses: 1 additional counts, 2 regulars, 4 integration/guests.
CREATE FUNCTION dbo.fnAtt_ShowAttInputSections (@GroupID int) RETURNS int AS
BEGIN
    RETURN 7
END
GO
-- Group roles follow the attendance of a group's latest event only.
CREATE FUNCTION dbo.fnAtt_CanRecalcGroupRoles (@ContactID int) RETURNS int AS
BEGIN
    RETURN CASE WHEN EXISTS (SELECT 1 FROM dbo.tblCtcContact C INNER JOIN dbo.tblCtcContact L ON L.Misc = C.Misc AND L.Category = N'Attendance' AND L.TargetDate > C.TargetDate
        WHERE C.ContactID = @ContactID) THEN 0 ELSE 1 END
END
GO
-- The latest day on or before today that falls on the same weekday as @Date.
CREATE FUNCTION dbo.fnAtt_GetDefaultNonLockEventDate (@Date datetime) RETURNS datetime AS
BEGIN
    RETURN DATEADD(dd, -((DATEDIFF(dd, @Date, GETDATE()) % 7 + 7) % 7), CAST(CAST(GETDATE() AS date) AS datetime))
END
GO
CREATE PROCEDURE dbo.spAtt_SetAttendeeStatus @LoginID int, @ContactID int, @RoleID int, @RTyp varchar(2), @Pre varchar(1), @Post varchar(1), @Salvation int, @Decision int AS
BEGIN
    INSERT INTO dbo.tblCtcContactInfo (RoleID, ContactID, Status, ContactDate) VALUES (@RoleID, @ContactID, @Pre + @Post + @RTyp, GETDATE());
    IF @Salvation <> 0 OR @Decision <> 0
        INSERT INTO dbo.tblAttendanceSD (ContactID, RoleID, Salvation, Decision) VALUES (@ContactID, @RoleID, @Salvation, @Decision);
    RETURN 1
END
GO
-- The event's head count (present before or after) goes to RecCount.
CREATE PROCEDURE dbo.spAtt_Recalculate @ContactID int, @GroupID int = -1 AS
BEGIN
    UPDATE dbo.tblCtcContact SET RecCount = (SELECT COUNT(*) FROM dbo.tblCtcContactInfo
        WHERE ContactID = @ContactID AND (SUBSTRING(Status, 1, 1) <> '0' OR SUBSTRING(Status, 2, 1) <> '0'))
    WHERE ContactID = @ContactID;
END
GO
-- After a new event is saved: the group's earlier events of the same day that nobody attended
-- (left by an attendance taker who never saved them) are dropped.
CREATE PROCEDURE dbo.spAtt_SaveEventAttendance_Post @LoginID int, @EventDate datetime, @GroupID int AS
BEGIN
    DECLARE @Empty TABLE (ContactID int);
    INSERT INTO @Empty (ContactID) SELECT C.ContactID FROM dbo.tblCtcContact C INNER JOIN dbo.tblAttendanceType AT ON C.ContactID = AT.ContactID
        WHERE AT.GroupID = @GroupID AND CAST(C.TargetDate AS date) = CAST(@EventDate AS date) AND C.TargetDate <> @EventDate
            AND NOT EXISTS (SELECT 1 FROM dbo.tblCtcContactInfo CI WHERE CI.ContactID = C.ContactID);
    DELETE FROM dbo.tblAttendanceType WHERE ContactID IN (SELECT ContactID FROM @Empty);
    DELETE FROM dbo.tblCtcContact WHERE ContactID IN (SELECT ContactID FROM @Empty);
END
GO
-- Deletes an event with its attendees; only a leader of the event's group may.
CREATE PROCEDURE dbo.spCtc_DeleteAttendanceHistory @ContactID int, @LoginID int, @Success bit OUTPUT, @DelIDs nvarchar(500) = NULL OUTPUT, @RetMsg nvarchar(800) = NULL OUTPUT AS
BEGIN
    DECLARE @GroupID int, @PersonID int;
    SELECT @GroupID = GroupID FROM dbo.tblAttendanceType WHERE ContactID = @ContactID;
    SELECT @PersonID = PersonID FROM dbo.tblCtcPersons WHERE LoginID = @LoginID;
    SET @Success = 0;
    SET @DelIDs = N'';
    IF @GroupID IS NULL
        SET @RetMsg = N'No such attendance record.';
    ELSE IF dbo.fnAtt_CanTakeAttendance(@GroupID, @PersonID) = 0
        SET @RetMsg = N'You may not delete attendance of this group.';
    ELSE
    BEGIN
        DELETE FROM dbo.tblCtcContactInfo WHERE ContactID = @ContactID;
        DELETE FROM dbo.tblAttendanceSD WHERE ContactID = @ContactID;
        DELETE FROM dbo.tblAttendanceType WHERE ContactID = @ContactID;
        DELETE FROM dbo.tblCtcContact WHERE ContactID = @ContactID;
        SET @Success = 1;
        SET @DelIDs = CAST(@ContactID AS nvarchar(20));
        SET @RetMsg = N'Deleted';
    END
END
GO
INSERT INTO dbo.tblCtcContact (Subject, TargetDate, EndDate, Category, Misc, CreatedDate) VALUES
    (N'Cell Group Meeting', '6 Jan 2020 19:30', '6 Jan 2020 21:30', N'AttendanceSubject', NULL, GETDATE()),
    (N'Sunday Service', '5 Jan 2020 10:00', '5 Jan 2020 12:00', N'AttendanceSubject', NULL, GETDATE());
GO
-- Attendance v3: an attendance type is a reference contact (its Subject the type's name, its
-- times the default meeting times) with a set-up row whose ConfigJSON lists the sheet's role
-- groups: {"RoleGroup":[{"Roles":["Member",...],"AttItems":[{"Name":"LG*"},...]},...]}.
CREATE TABLE dbo.tblAttSetupMain (
    RefAttContactID int NOT NULL PRIMARY KEY,
    DateSelectionType nvarchar(20) NULL,
    AttInputType nvarchar(20) NULL,
    AttType nvarchar(50) NULL,
    LockAfterSubmitDays int NULL,
    MaxDaysBackdate int NULL,
    ConfigJSON nvarchar(max) NULL,
    ForGroupType nvarchar(100) NULL,
    ActiveDateFrom datetime NULL,
    ActiveDateTo datetime NULL,
    DisplayOrder int NOT NULL DEFAULT 0
);
GO
CREATE VIEW dbo.vwAttMaster AS
SELECT ASM.RefAttContactID, C.Subject AS AttItem, C.TargetDate AS StartDate, C.EndDate, ASM.DateSelectionType, ASM.AttInputType,
    ASM.AttType, ASM.MaxDaysBackdate, ASM.LockAfterSubmitDays, ASM.ForGroupType, ASM.ActiveDateFrom, ASM.ActiveDateTo, ASM.DisplayOrder
FROM dbo.tblAttSetupMain ASM INNER JOIN dbo.tblCtcContact C ON ASM.RefAttContactID = C.ContactID;
GO
CREATE VIEW dbo.vwAttendanceHistoryList01 AS
SELECT ATT.ContactID, M.Subject AS AttItem, ATT.TargetDate AS FromDate, AT.GroupID
FROM dbo.tblAttendanceType AT INNER JOIN dbo.tblCtcContact ATT ON AT.ContactID = ATT.ContactID
    INNER JOIN dbo.tblAttSetupMain ASM ON AT.RefContactID = ASM.RefAttContactID
    INNER JOIN dbo.tblCtcContact M ON ASM.RefAttContactID = M.ContactID;
GO
-- The counts of each saved v3 sheet, one row per event; deleted rows move to the _Del table.
CREATE TABLE dbo.tblCtcAttendanceReportSummary (
    ContactID int NOT NULL PRIMARY KEY, AttendanceDate datetime NULL, GroupID int NULL, GroupName nvarchar(200) NULL,
    GroupType nvarchar(100) NULL, LeaderName nvarchar(1000) NULL, TotalMembers int NULL, TotalAsscMembers int NULL,
    WSTotal int NULL, WSMember int NULL, WSFVI int NULL, WSVI int NULL, WSVC int NULL, WSNB int NULL, WSAM int NULL,
    LGTotal int NULL, LGMember int NULL, LGFVI int NULL, LGVI int NULL, LGVC int NULL, LGNB int NULL, LGAM int NULL,
    ConvertTotal int NULL, Followup nvarchar(200) NULL, SHP int NULL, SHPPct float NULL, SHPAM int NULL, FollowUpTotal int NULL,
    WFLTotal int NULL, WFLMember int NULL, WFLFVI int NULL, WFLVI int NULL, WFLVC int NULL, WFLNB int NULL,
    DMMTotal int NULL, SOWTotal int NULL, PMTotal int NULL, CreatedBy int NULL, CreatedDate datetime NULL, ModifiedBy int NULL, ModifiedDate datetime NULL
);
GO
CREATE TABLE dbo.tblCtcAttendanceReportSummary_Del (
    ContactID int NOT NULL, AttendanceDate datetime NULL, GroupID int NULL, GroupName nvarchar(200) NULL,
    GroupType nvarchar(100) NULL, LeaderName nvarchar(1000) NULL, TotalMembers int NULL, TotalAsscMembers int NULL,
    WSTotal int NULL, WSMember int NULL, WSFVI int NULL, WSVI int NULL, WSVC int NULL, WSNB int NULL, WSAM int NULL,
    LGTotal int NULL, LGMember int NULL, LGFVI int NULL, LGVI int NULL, LGVC int NULL, LGNB int NULL, LGAM int NULL,
    ConvertTotal int NULL, Followup nvarchar(200) NULL, SHP int NULL, SHPPct float NULL, SHPAM int NULL, FollowUpTotal int NULL,
    WFLTotal int NULL, WFLMember int NULL, WFLFVI int NULL, WFLVI int NULL, WFLVC int NULL, WFLNB int NULL,
    DMMTotal int NULL, SOWTotal int NULL, PMTotal int NULL, CreatedBy int NULL, CreatedDate datetime NULL, ModifiedBy int NULL, ModifiedDate datetime NULL,
    DeletedBy int NULL, DeletedDate datetime NULL
);
GO
-- A group's administrators (role bit 1) may take attendance up to six months back.
CREATE FUNCTION dbo.fnAtt_IsAttAdmin (@LoginID int, @GroupID int) RETURNS int AS
BEGIN
    RETURN CASE WHEN EXISTS (SELECT 1 FROM dbo.tblCtcRoleGDA GDA INNER JOIN dbo.tblCtcPersons P ON GDA.PersonID = P.PersonID
        WHERE GDA.GroupID = @GroupID AND P.LoginID = @LoginID AND (GDA.ConsolidatedBitMask & 1) = 1) THEN 1 ELSE 0 END
END
GO
-- A sheet may be saved for dates up to the type's MaxDaysBackdate days ago, and a saved sheet
-- may be changed for LockAfterSubmitDays days after it was first saved.
CREATE PROCEDURE dbo.spAtt_CanSaveAttendance @LoginID int, @RefAttContactID int, @ContactID int, @EventFrom datetime, @EventTo datetime,
    @Success bit OUTPUT, @RetMsg nvarchar(1000) OUTPUT AS
BEGIN
    DECLARE @MaxDays int, @LockDays int, @Created datetime;
    SELECT @MaxDays = ISNULL(MaxDaysBackdate, 0), @LockDays = ISNULL(LockAfterSubmitDays, 0) FROM dbo.tblAttSetupMain WHERE RefAttContactID = @RefAttContactID;
    SELECT @Created = CreatedDate FROM dbo.tblCtcContact WHERE ContactID = @ContactID;
    SET @Success = 0;
    IF @MaxDays IS NULL
        SET @RetMsg = N'Unknown attendance type.';
    ELSE IF DATEDIFF(dd, @EventFrom, GETDATE()) > @MaxDays
        SET @RetMsg = N'Attendance older than ' + CAST(@MaxDays AS nvarchar(10)) + N' days cannot be saved.';
    ELSE IF @Created IS NOT NULL AND @LockDays > 0 AND DATEDIFF(dd, @Created, GETDATE()) > @LockDays
        SET @RetMsg = N'This attendance is locked.';
    ELSE
    BEGIN
        SET @Success = 1;
        SET @RetMsg = N'';
    END
END
GO
-- The people holding the listed roles ('Role1|Role2|') in a group, in the order of the list.
CREATE PROCEDURE dbo.spAtt_GetPersonsInGroupRoles @GroupID int, @Roles nvarchar(2000) AS
BEGIN
    SELECT GR.RoleName AS Role, P.RoleID AS RID, P.PersonID AS PID, P.DisplayName AS Name, P.LastName AS Surname, P.FirstName AS GivenName
    FROM dbo.tblCtcRoleTags RT INNER JOIN dbo.tblCtcGroupRoles GR ON RT.TagName = GR.TagName INNER JOIN dbo.vwCtcPRoles P ON RT.RoleID = P.RoleID
    WHERE GR.GroupID = @GroupID AND CHARINDEX(N'|' + GR.RoleName + N'|', N'|' + @Roles) > 0
    ORDER BY CHARINDEX(N'|' + GR.RoleName + N'|', N'|' + @Roles), P.DisplayName;
END
GO
