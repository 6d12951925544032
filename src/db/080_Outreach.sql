-- Community outreach: volunteers (an ID and access key for a role), visits to an area (by
-- grouping code) over a period, and the units each volunteer is assigned.
CREATE TABLE dbo.tblCOVolunteers (
    VolID nvarchar(50) NOT NULL PRIMARY KEY,
    AccessKey nvarchar(100) NOT NULL,
    RoleID int NOT NULL
);
GO
CREATE TABLE dbo.tblCOVisits (
    VisitID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    GroupingCode nvarchar(50) NOT NULL,
    ShortDescription nvarchar(200) NULL,
    VisitRemarks nvarchar(max) NULL,
    AddrPart nvarchar(200) NULL,
    VisitFrom datetime NOT NULL,
    VisitTo datetime NOT NULL
);
GO
CREATE TABLE dbo.tblCOVisitUnits (
    VisitID int NOT NULL,
    UnitNo nvarchar(20) NOT NULL,
    AssignedRoleID int NULL,
    Title nvarchar(20) NULL, FirstName nvarchar(100) NULL, LastName nvarchar(100) NULL, Sex nvarchar(10) NULL,
    Race nvarchar(50) NULL, Religion nvarchar(50) NULL, ContactNo nvarchar(50) NULL, Email nvarchar(150) NULL,
    SpokenLang nvarchar(100) NULL, FamilyGroup nvarchar(100) NULL, Responsiveness nvarchar(50) NULL,
    Remarks nvarchar(max) NULL, VisitResult nvarchar(100) NULL,
    LastUpdateDate datetime NULL, LastUpdatedByRoleID int NULL, LastUpdatedBy nvarchar(150) NULL,
    CONSTRAINT PK_tblCOVisitUnits PRIMARY KEY (VisitID, UnitNo)
);
GO
CREATE PROCEDURE dbo.spCO_ValidateAccess @VolID nvarchar(50), @AccessKey nvarchar(100), @PersonalRoleID int OUTPUT, @DispName nvarchar(150) OUTPUT, @RetMsg nvarchar(500) OUTPUT AS
BEGIN
    SELECT @PersonalRoleID = V.RoleID, @DispName = P.DisplayName FROM dbo.tblCOVolunteers V INNER JOIN dbo.vwCtcPRoles P ON V.RoleID = P.RoleID
    WHERE V.VolID = @VolID AND V.AccessKey = @AccessKey;
    IF @PersonalRoleID IS NULL
    BEGIN
        SET @PersonalRoleID = 0;
        SET @RetMsg = N'Invalid ID/AccessKey.';
    END
    ELSE
        SET @RetMsg = N'';
END
GO
-- The visits to an area under way now.
CREATE FUNCTION dbo.tfCO_GetVisitInfo (@GroupingCode nvarchar(50), @RoleID int) RETURNS TABLE AS
RETURN (SELECT VisitID, ShortDescription, VisitRemarks, AddrPart FROM dbo.tblCOVisits
    WHERE GroupingCode = @GroupingCode AND VisitFrom <= GETDATE() AND VisitTo >= GETDATE())
GO
-- The units of a visit assigned to a volunteer.
CREATE FUNCTION dbo.tfCO_GetVisitUnitData (@VisitID int, @RoleID int, @GroupingCode nvarchar(50)) RETURNS TABLE AS
RETURN (SELECT U.UnitNo, U.Title, U.FirstName, U.LastName, U.Sex, U.Race, U.Religion, U.ContactNo, U.Email, U.SpokenLang, U.FamilyGroup,
        U.Responsiveness, U.Remarks, U.VisitResult, U.LastUpdateDate, U.LastUpdatedBy
    FROM dbo.tblCOVisitUnits U INNER JOIN dbo.tblCOVisits V ON U.VisitID = V.VisitID
    WHERE U.VisitID = @VisitID AND V.GroupingCode = @GroupingCode AND U.AssignedRoleID = @RoleID)
GO
-- A volunteer's result for one of their units in the area's current visit.
CREATE PROCEDURE dbo.spCO_UpdateVisitInfo @GroupingCode nvarchar(50), @UnitNo nvarchar(20), @RoleID int, @DispName nvarchar(150),
    @Title nvarchar(20), @FirstName nvarchar(100), @LastName nvarchar(100), @Sex nvarchar(10), @Race nvarchar(50), @Religion nvarchar(50),
    @ContactNo nvarchar(50), @Email nvarchar(150), @SpokenLang nvarchar(100), @FamilyGroup nvarchar(100), @Responsiveness nvarchar(50),
    @Remarks nvarchar(max), @VisitResult nvarchar(100), @Success bit OUTPUT, @LastUpdateDate datetime OUTPUT, @RetMsg nvarchar(500) OUTPUT AS
BEGIN
    SET @LastUpdateDate = GETDATE();
    UPDATE dbo.tblCOVisitUnits SET Title = @Title, FirstName = @FirstName, LastName = @LastName, Sex = @Sex, Race = @Race, Religion = @Religion,
        ContactNo = @ContactNo, Email = @Email, SpokenLang = @SpokenLang, FamilyGroup = @FamilyGroup, Responsiveness = @Responsiveness,
        Remarks = @Remarks, VisitResult = @VisitResult, LastUpdateDate = @LastUpdateDate, LastUpdatedByRoleID = @RoleID, LastUpdatedBy = @DispName
    WHERE UnitNo = @UnitNo AND AssignedRoleID = @RoleID
        AND VisitID IN (SELECT VisitID FROM dbo.tfCO_GetVisitInfo(@GroupingCode, @RoleID));
    SET @Success = CASE WHEN @@ROWCOUNT > 0 THEN 1 ELSE 0 END;
    SET @RetMsg = CASE WHEN @Success = 1 THEN N'Saved' ELSE N'Unit ' + @UnitNo + N' is not assigned to you in this visit.' END;
END
GO
-- Door-knocking survey batches. Records without a PDPA acknowledgement (true, 1, y or -1) are
-- accepted but not kept.
CREATE TABLE dbo.tblDKUnits (
    ContactCode nvarchar(50) NOT NULL, UnitID nvarchar(50) NOT NULL, AddrP1 nvarchar(200) NULL, AddrP2 nvarchar(200) NULL, AddrP3 nvarchar(200) NULL,
    HouseholdIncome nvarchar(50) NULL, TotalAdultAbove25 nvarchar(10) NULL, TotalChildrenBelow25 nvarchar(10) NULL, YearsLived nvarchar(10) NULL,
    Remarks nvarchar(max) NULL, NameOfUser nvarchar(150) NULL, SurveyDate nvarchar(50) NULL, ChkOK nvarchar(10) NULL, Updated nvarchar(10) NULL,
    Respondents nvarchar(500) NULL, LoginID int NULL, CreatedDate datetime NULL
);
GO
CREATE TABLE dbo.tblDKPersons (
    ContactCode nvarchar(50) NOT NULL, UnitID nvarchar(50) NOT NULL, PIdx nvarchar(10) NULL, PersonID int NOT NULL,
    MaritalStatus nvarchar(50) NULL, Ethnicity nvarchar(50) NULL, Religion nvarchar(50) NULL, Nationality nvarchar(50) NULL, Occupation nvarchar(100) NULL,
    School nvarchar(100) NULL, Interests nvarchar(500) NULL, Skills nvarchar(500) NULL, VolunteerArea nvarchar(500) NULL, OtherInvolvement nvarchar(500) NULL,
    ExclusionList nvarchar(500) NULL, RecStatus nvarchar(10) NULL, Source nvarchar(100) NULL, SurveyDate nvarchar(50) NULL, Respondent nvarchar(10) NULL,
    LoginID int NULL, CreatedDate datetime NULL
);
GO
CREATE TABLE dbo.tblDKRelationships (
    ContactCode nvarchar(50) NOT NULL, UnitID nvarchar(50) NOT NULL, PIdx_A int NOT NULL, PIdx_B int NOT NULL,
    PersonID_A int NOT NULL, PersonID_B int NOT NULL, RelationshipAB nvarchar(50) NULL, LoginID int NULL, CreatedDate datetime NULL
);
GO
CREATE TABLE dbo.tblDKFollowups (
    FollowupID int IDENTITY(1,1) NOT NULL PRIMARY KEY, ContactCode nvarchar(50) NOT NULL, PersonID int NOT NULL, FLType nvarchar(100) NULL,
    FLRemarks nvarchar(max) NULL, SurveyDate nvarchar(50) NULL, NameOfUser nvarchar(150) NULL, LoginID int NULL, CreatedDate datetime NULL
);
GO
CREATE FUNCTION dbo.fnDK_IsAcknowledged (@AckPDPA nvarchar(10)) RETURNS bit AS
BEGIN
    RETURN CASE WHEN LOWER(LTRIM(RTRIM(ISNULL(@AckPDPA, N'')))) IN (N'true', N'1', N'y', N'-1') THEN 1 ELSE 0 END
END
GO
CREATE PROCEDURE dbo.spDK_Save_1UnitData @LoginID int, @ContactCode nvarchar(50), @UnitID nvarchar(50), @AddrP1 nvarchar(200), @AddrP2 nvarchar(200), @AddrP3 nvarchar(200),
    @HouseholdIncome nvarchar(50), @TotalAdultAbove25 nvarchar(10), @TotalChildrenBelow25 nvarchar(10), @YearsLived nvarchar(10), @Remarks nvarchar(max),
    @AckPDPA nvarchar(10), @NameOfUser nvarchar(150), @SurveyDate nvarchar(50), @ChkOK nvarchar(10), @Updated nvarchar(10), @Respondents nvarchar(500),
    @RetMsg nvarchar(max) OUTPUT AS
BEGIN
    IF dbo.fnDK_IsAcknowledged(@AckPDPA) = 1
        INSERT INTO dbo.tblDKUnits (ContactCode, UnitID, AddrP1, AddrP2, AddrP3, HouseholdIncome, TotalAdultAbove25, TotalChildrenBelow25, YearsLived, Remarks,
            NameOfUser, SurveyDate, ChkOK, Updated, Respondents, LoginID, CreatedDate)
        VALUES (@ContactCode, @UnitID, @AddrP1, @AddrP2, @AddrP3, @HouseholdIncome, @TotalAdultAbove25, @TotalChildrenBelow25, @YearsLived, @Remarks,
            @NameOfUser, @SurveyDate, @ChkOK, @Updated, @Respondents, @LoginID, GETDATE());
    SET @RetMsg = N'OK';
END
GO
-- A surveyed person becomes a contact (or updates the one given by PersonID); answers 0 when not kept.
CREATE PROCEDURE dbo.spDK_Save_2PersonData @LoginID int, @ContactCode nvarchar(50), @UnitID nvarchar(50), @AddrP2 nvarchar(200), @PersonID nvarchar(20), @PIdx nvarchar(10),
    @DisplayName nvarchar(150), @Sex nvarchar(10), @BirthDate nvarchar(50), @Tel1 nvarchar(50), @Mobile nvarchar(50), @Email1 nvarchar(150),
    @MaritalStatus nvarchar(50), @Ethnicity nvarchar(50), @Religion nvarchar(50), @Nationality nvarchar(50), @Occupation nvarchar(100), @School nvarchar(100),
    @Interests nvarchar(500), @Skills nvarchar(500), @VolunteerArea nvarchar(500), @OtherInvolvement nvarchar(500), @ExclusionList nvarchar(500),
    @RecStatus nvarchar(10), @Source nvarchar(100), @SurveyDate nvarchar(50), @Respondent nvarchar(10), @AckPDPA nvarchar(10), @RetMsg nvarchar(max) OUTPUT AS
BEGIN
    DECLARE @PID int;
    IF dbo.fnDK_IsAcknowledged(@AckPDPA) = 0
    BEGIN
        SET @RetMsg = N'0';
        RETURN;
    END
    SELECT @PID = PersonID FROM dbo.tblCtcPersons WHERE CAST(PersonID AS nvarchar(20)) = @PersonID;
    IF @PID IS NULL
    BEGIN
        INSERT INTO dbo.tblCtcPersons (DisplayName, FirstName, Sex, CreatedBy, CreatedDate) VALUES (@DisplayName, @DisplayName, @Sex, @LoginID, GETDATE());
        SET @PID = SCOPE_IDENTITY();
        INSERT INTO dbo.tblCtcRoles (PersonID, Tel1, Mobile, Email1, AddrP2, CreatedBy, CreatedDate) VALUES (@PID, @Tel1, @Mobile, @Email1, @AddrP2, @LoginID, GETDATE());
    END
    INSERT INTO dbo.tblDKPersons (ContactCode, UnitID, PIdx, PersonID, MaritalStatus, Ethnicity, Religion, Nationality, Occupation, School, Interests, Skills,
        VolunteerArea, OtherInvolvement, ExclusionList, RecStatus, Source, SurveyDate, Respondent, LoginID, CreatedDate)
    VALUES (@ContactCode, @UnitID, @PIdx, @PID, @MaritalStatus, @Ethnicity, @Religion, @Nationality, @Occupation, @School, @Interests, @Skills,
        @VolunteerArea, @OtherInvolvement, @ExclusionList, @RecStatus, @Source, @SurveyDate, @Respondent, @LoginID, GETDATE());
    SET @RetMsg = CAST(@PID AS nvarchar(20));
END
GO
CREATE PROCEDURE dbo.spDK_Save_3RelationshipData @LoginID int, @ContactCode nvarchar(50), @UnitID nvarchar(50), @PIdx_A int, @PIdx_B int, @PID_A int, @PID_B int,
    @RelationshipAB nvarchar(50), @AckPDPA nvarchar(10), @RetMsg nvarchar(max) OUTPUT AS
BEGIN
    IF dbo.fnDK_IsAcknowledged(@AckPDPA) = 1
        INSERT INTO dbo.tblDKRelationships (ContactCode, UnitID, PIdx_A, PIdx_B, PersonID_A, PersonID_B, RelationshipAB, LoginID, CreatedDate)
        VALUES (@ContactCode, @UnitID, @PIdx_A, @PIdx_B, @PID_A, @PID_B, @RelationshipAB, @LoginID, GETDATE());
    SET @RetMsg = N'OK';
END
GO
CREATE PROCEDURE dbo.spDK_Save_4FollowupData @LoginID int, @ContactCode nvarchar(50), @PID int, @FLType nvarchar(100), @FLRemarks nvarchar(max),
    @SurveyDate nvarchar(50), @NameOfUser nvarchar(150), @AckPDPA nvarchar(10), @RetMsg nvarchar(max) OUTPUT AS
BEGIN
    IF dbo.fnDK_IsAcknowledged(@AckPDPA) = 1
        INSERT INTO dbo.tblDKFollowups (ContactCode, PersonID, FLType, FLRemarks, SurveyDate, NameOfUser, LoginID, CreatedDate)
        VALUES (@ContactCode, @PID, @FLType, @FLRemarks, @SurveyDate, @NameOfUser, @LoginID, GETDATE());
    SET @RetMsg = N'OK';
END
GO
