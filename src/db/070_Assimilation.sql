-- Assimilation: the follow-up of a new person, with its log (tblCtcContactFollowup rows of the
-- record's FollowupContactID contact).
CREATE TABLE dbo.tblAsmAssimilation (
    AssimilationID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RoleID int NOT NULL,
    PersonID int NOT NULL,
    Status nvarchar(50) NULL,
    DecisionType nvarchar(100) NULL,
    Category nvarchar(100) NULL,
    EntryPoint nvarchar(200) NULL,
    EntryDate datetime NULL,
    CtcDay nvarchar(50) NULL,
    CtcTime nvarchar(50) NULL,
    CtcAMPM nvarchar(2) NULL,
    InvitedbyRoleID int NULL,
    CounsellorRoleID int NULL,
    FollowupRoleID int NULL,
    AssignedGroupID int NULL,
    Remarks nvarchar(max) NULL,
    AssimilatedToRemarks nvarchar(max) NULL,
    FollowupContactID int NULL,
    FollowupCount int NOT NULL DEFAULT 0,
    FollowUpEventDate1 datetime NULL,
    FollowUpEventDate2 datetime NULL,
    FollowUpEventDate3 datetime NULL,
    FollowUpEventDate4 datetime NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL,
    ModifiedBy int NULL,
    ModifiedDate datetime NULL
);
GO
CREATE VIEW dbo.vwAsmAssimilationList AS
SELECT A.AssimilationID, A.Status, P.DisplayName, P.Sex, A.Category, A.EntryDate, A.EntryPoint, A.DecisionType,
    C.DisplayName AS CounsellorName, C.Mobile AS CounsellorContact,
    (SELECT MIN(CF.ContactDate) FROM dbo.tblCtcContactFollowup CF WHERE CF.ContactID = A.FollowupContactID AND CF.RoleID = A.CounsellorRoleID AND CF.FollowupType = N'Followup') AS CounsellorFirstContactDate,
    (SELECT MAX(CF.ContactDate) FROM dbo.tblCtcContactFollowup CF WHERE CF.ContactID = A.FollowupContactID AND CF.RoleID = A.CounsellorRoleID AND CF.FollowupType = N'Followup') AS CounsellorLastContactDate,
    F.DisplayName AS FollowupName, F.Mobile AS FollowupContact,
    (SELECT MIN(CF.ContactDate) FROM dbo.tblCtcContactFollowup CF WHERE CF.ContactID = A.FollowupContactID AND CF.RoleID = A.FollowupRoleID AND CF.FollowupType = N'Followup') AS FollowupFirstContactDate,
    (SELECT MAX(CF.ContactDate) FROM dbo.tblCtcContactFollowup CF WHERE CF.ContactID = A.FollowupContactID AND CF.RoleID = A.FollowupRoleID AND CF.FollowupType = N'Followup') AS FollowupLastContactDate,
    DATEDIFF(dd, A.EntryDate, GETDATE()) AS DaysElapsed, G.GroupName AS AssignedGroupName, A.FollowupCount,
    A.FollowUpEventDate1, A.FollowUpEventDate2, A.FollowUpEventDate3, A.FollowUpEventDate4, A.Remarks, A.AssimilatedToRemarks
FROM dbo.tblAsmAssimilation A INNER JOIN dbo.vwCtcPRoles P ON A.RoleID = P.RoleID
    LEFT OUTER JOIN dbo.vwCtcPRoles C ON A.CounsellorRoleID = C.RoleID
    LEFT OUTER JOIN dbo.vwCtcPRoles F ON A.FollowupRoleID = F.RoleID
    LEFT OUTER JOIN dbo.tblCtcGroups G ON A.AssignedGroupID = G.GroupID;
GO
-- One field of the list edited in place: the editable columns of ("Asm", "Edit").
CREATE PROCEDURE dbo.spAsm_UpdateAsmInfo @AsmID int, @FieldName nvarchar(100), @Value nvarchar(max), @LoginID int,
    @Success bit OUTPUT, @RefreshAsmID int OUTPUT, @ReturnMsg nvarchar(800) OUTPUT AS
BEGIN
    SET @Success = 0;
    SET @RefreshAsmID = @AsmID;
    IF NOT EXISTS (SELECT 1 FROM dbo.tblModuleTableCols WHERE ModuleName = N'Asm' AND ViewName = N'Edit' AND ColName = @FieldName AND Editable = 1)
        SET @ReturnMsg = @FieldName + N' cannot be edited.';
    ELSE
    BEGIN
        IF @FieldName = N'Status' UPDATE dbo.tblAsmAssimilation SET Status = @Value WHERE AssimilationID = @AsmID;
        ELSE IF @FieldName = N'DecisionType' UPDATE dbo.tblAsmAssimilation SET DecisionType = @Value WHERE AssimilationID = @AsmID;
        ELSE IF @FieldName = N'Category' UPDATE dbo.tblAsmAssimilation SET Category = @Value WHERE AssimilationID = @AsmID;
        ELSE IF @FieldName = N'EntryPoint' UPDATE dbo.tblAsmAssimilation SET EntryPoint = @Value WHERE AssimilationID = @AsmID;
        ELSE IF @FieldName = N'EntryDate' UPDATE dbo.tblAsmAssimilation SET EntryDate = CONVERT(datetime, @Value) WHERE AssimilationID = @AsmID;
        ELSE IF @FieldName = N'Remarks' UPDATE dbo.tblAsmAssimilation SET Remarks = @Value WHERE AssimilationID = @AsmID;
        ELSE IF @FieldName = N'AssimilatedToRemarks' UPDATE dbo.tblAsmAssimilation SET AssimilatedToRemarks = @Value WHERE AssimilationID = @AsmID;
        IF @@ROWCOUNT > 0
        BEGIN
            UPDATE dbo.tblAsmAssimilation SET ModifiedBy = @LoginID, ModifiedDate = GETDATE() WHERE AssimilationID = @AsmID;
            SET @Success = 1;
            SET @ReturnMsg = N'Updated';
        END
        ELSE
            SET @ReturnMsg = N'No such record.';
    END
END
GO
-- The number of follow-ups logged, and the dates of the first four.
CREATE PROCEDURE dbo.spAsm_RecalcFollowups @AsmID int AS
BEGIN
    DECLARE @ContactID int, @Count int, @D1 datetime, @D2 datetime, @D3 datetime, @D4 datetime;
    SELECT @ContactID = FollowupContactID FROM dbo.tblAsmAssimilation WHERE AssimilationID = @AsmID;
    SELECT @Count = COUNT(*), @D1 = MAX(CASE WHEN N = 1 THEN ContactDate END), @D2 = MAX(CASE WHEN N = 2 THEN ContactDate END),
        @D3 = MAX(CASE WHEN N = 3 THEN ContactDate END), @D4 = MAX(CASE WHEN N = 4 THEN ContactDate END)
    FROM (SELECT ContactDate, ROW_NUMBER() OVER (ORDER BY ContactDate) AS N FROM dbo.tblCtcContactFollowup WHERE ContactID = @ContactID AND FollowupType = N'Followup') D;
    UPDATE dbo.tblAsmAssimilation SET FollowupCount = @Count, FollowUpEventDate1 = @D1, FollowUpEventDate2 = @D2, FollowUpEventDate3 = @D3, FollowUpEventDate4 = @D4
    WHERE AssimilationID = @AsmID;
END
GO
-- Deleting a record: first its follow-up log and contact, then the record itself.
CREATE PROCEDURE dbo.spAsm_DeleteCtcContactFollowup @AsmID int, @LoginID int, @Success bit OUTPUT, @RetMsg nvarchar(800) OUTPUT AS
BEGIN
    DECLARE @ContactID int;
    SELECT @ContactID = FollowupContactID FROM dbo.tblAsmAssimilation WHERE AssimilationID = @AsmID;
    IF @@ROWCOUNT = 0
    BEGIN
        SET @Success = 0;
        SET @RetMsg = N'No such record.';
        RETURN;
    END
    DELETE FROM dbo.tblCtcContactFollowup WHERE ContactID = @ContactID;
    DELETE FROM dbo.tblCtcContact WHERE ContactID = @ContactID;
    SET @Success = 1;
    SET @RetMsg = N'';
END
GO
CREATE PROCEDURE dbo.spAsm_DeleteAsmRecord @AsmID int, @LoginID int, @Success bit OUTPUT, @RetMsg nvarchar(800) OUTPUT AS
BEGIN
    DELETE FROM dbo.tblAsmAssimilation WHERE AssimilationID = @AsmID;
    SET @Success = CASE WHEN @@ROWCOUNT > 0 THEN 1 ELSE 0 END;
    SET @RetMsg = CASE WHEN @Success = 1 THEN N'' ELSE N'No such record.' END;
END
GO
INSERT INTO dbo.tblCtcLookup (LookupCat, LookupKey, Description, DispOrder) VALUES
    (N'Asm.Status', N'Open', N'Open', 1), (N'Asm.Status', N'Process', N'In process', 2), (N'Asm.Status', N'Closed', N'Closed', 3),
    (N'Asm.Decision', N'Salvation', N'Salvation', 1), (N'Asm.Decision', N'Rededication', N'Rededication', 2), (N'Asm.Decision', N'Transfer', N'Transfer', 3),
    (N'Asm.Category', N'Visitor', N'Visitor', 1), (N'Asm.Category', N'New Believer', N'New Believer', 2), (N'Asm.Category', N'Transfer', N'Transfer', 3),
    (N'Asm.EntryPoint', N'Sunday Service', N'Sunday Service', 1), (N'Asm.EntryPoint', N'Cell Group', N'Cell Group', 2), (N'Asm.EntryPoint', N'Others', N'Others', 3);
INSERT INTO dbo.tblModuleTableCols (ModuleName, ViewName, ColName, Caption, UpdateDBType, Editable, KeyCol, DispOrder) VALUES
    (N'Asm', N'Edit', N'AssimilationID', N'No', N'numeric', 0, 1, 1), (N'Asm', N'Edit', N'DisplayName', N'Name', N'', 0, 0, 2),
    (N'Asm', N'Edit', N'Status', N'Status', N'', 1, 0, 3), (N'Asm', N'Edit', N'DecisionType', N'Decision', N'', 1, 0, 4),
    (N'Asm', N'Edit', N'Category', N'Category', N'', 1, 0, 5), (N'Asm', N'Edit', N'EntryPoint', N'Entry point', N'', 1, 0, 6),
    (N'Asm', N'Edit', N'EntryDate', N'Entry date', N'date', 1, 0, 7), (N'Asm', N'Edit', N'CounsellorName', N'Counsellor', N'', 0, 0, 8),
    (N'Asm', N'Edit', N'FollowupName', N'Follow-up by', N'', 0, 0, 9), (N'Asm', N'Edit', N'FollowupCount', N'Follow-ups', N'', 0, 0, 10),
    (N'Asm', N'Edit', N'Remarks', N'Remarks', N'', 1, 0, 11);
GO
