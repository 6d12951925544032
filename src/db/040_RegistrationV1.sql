-- Event set-up, course sign-up and the first registration scheme ("Ctc"): an event's details
-- and fees per role and date, the registrations with their extra fields, and the look-ups of the
-- sign-up pages.

CREATE TABLE dbo.tblBPFinancialCenters (
    FinCenter nvarchar(50) NOT NULL PRIMARY KEY
);
GO
CREATE TABLE dbo.tblCtcRegDetails (
    EventGID int NOT NULL PRIMARY KEY,
    LongDesc nvarchar(1000) NULL,
    Duration nvarchar(100) NULL,
    MoreDetailURL nvarchar(500) NULL,
    CustomSignupURL nvarchar(500) NULL,
    MaxSize int NULL,
    StartDate datetime NULL,
    EndDate datetime NULL,
    RegOpenDate datetime NULL,
    RegCloseDate datetime NULL,
    FinCenter nvarchar(50) NULL,
    WaitingListRole nvarchar(100) NULL,
    EventType nvarchar(50) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL
);
GO
-- Per event type, the procedure that completes a registration (RoleID, RegID, @Success, @ResultMsg, @RedirectURL).
CREATE TABLE dbo.tblCtcRegTemplate (
    EventType nvarchar(50) NOT NULL PRIMARY KEY,
    SignupProcSP nvarchar(150) NULL
);
GO
CREATE TABLE dbo.tblCtcRegFees (
    EventGID int NOT NULL,
    RoleName nvarchar(100) NOT NULL,
    SubRoleName nvarchar(100) NULL,
    Target nvarchar(100) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL
);
GO
-- Up to four registration dates per role of an event (RegSeq 1 to 4), each with its title and fee.
CREATE TABLE dbo.tblCtcRegDateFees (
    EventGID int NOT NULL,
    RoleName nvarchar(100) NOT NULL,
    RegSeq int NOT NULL,
    RegDate datetime NULL,
    RegTitle nvarchar(200) NULL,
    RegFees money NULL,
    SignupDesc nvarchar(500) NULL,
    CONSTRAINT PK_tblCtcRegDateFees PRIMARY KEY (EventGID, RoleName, RegSeq)
);
GO
-- A registration as submitted (Status C: done, A: confirmed).
CREATE TABLE dbo.tblCtcRegistration (
    RegID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EventGID int NULL,
    RawJson nvarchar(max) NULL,
    RegRoleName nvarchar(100) NULL,
    Title nvarchar(20) NULL,
    FirstName nvarchar(100) NULL,
    MiddleName nvarchar(100) NULL,
    LastName nvarchar(100) NULL,
    OtherName nvarchar(100) NULL,
    DisplayName nvarchar(200) NULL,
    Organisation nvarchar(200) NULL,
    Designation nvarchar(200) NULL,
    Email nvarchar(150) NULL,
    Tel nvarchar(50) NULL,
    Mobile nvarchar(50) NULL,
    Sex nvarchar(10) NULL,
    BirthDate nvarchar(30) NULL,
    NoOfAttendees nvarchar(10) NULL,
    PostalCode nvarchar(20) NULL,
    Block nvarchar(50) NULL,
    UnitNo nvarchar(50) NULL,
    Street nvarchar(200) NULL,
    BuildingName nvarchar(200) NULL,
    Country nvarchar(100) NULL,
    EntityKey nvarchar(50) NULL,
    EntityKeyType nvarchar(10) NULL,
    RoleID int NULL,
    RegFees money NULL,
    InvoiceRecID nvarchar(30) NULL,
    Status nvarchar(5) NULL,
    ResultMsg nvarchar(max) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL
);
GO
CREATE TABLE dbo.tblCtcRegOth (
    RegID int NOT NULL,
    FieldName nvarchar(100) NOT NULL,
    FieldData nvarchar(max) NULL
);
GO
-- Each role of an event with its four registration dates, titles and fees.
CREATE FUNCTION dbo.fnCtc_RegistrationDatesFees (@GroupID int) RETURNS TABLE AS
RETURN (SELECT GR.RoleName,
        (SELECT RegDate FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 1) AS RegDate1,
        (SELECT RegTitle FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 1) AS RegTitle1,
        (SELECT RegFees FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 1) AS RegFees1,
        (SELECT RegDate FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 2) AS RegDate2,
        (SELECT RegTitle FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 2) AS RegTitle2,
        (SELECT RegFees FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 2) AS RegFees2,
        (SELECT RegDate FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 3) AS RegDate3,
        (SELECT RegTitle FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 3) AS RegTitle3,
        (SELECT RegFees FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 3) AS RegFees3,
        (SELECT RegDate FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 4) AS RegDate4,
        (SELECT RegTitle FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 4) AS RegTitle4,
        (SELECT RegFees FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegSeq = 4) AS RegFees4,
        (SELECT MAX(SignupDesc) FROM dbo.tblCtcRegDateFees F WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName) AS SignupDesc
    FROM dbo.tblCtcGroupRoles GR WHERE GR.GroupID = @GroupID)
GO
-- The roles one can sign up for, with the fee of the latest registration date passed.
CREATE FUNCTION dbo.fnCtc_GetListRoleFees (@GroupID int) RETURNS TABLE AS
RETURN (SELECT GR.RoleName, GR.RoleName + ISNULL(' ($' + CONVERT(nvarchar(20), (SELECT TOP 1 F.RegFees FROM dbo.tblCtcRegDateFees F
        WHERE F.EventGID = @GroupID AND F.RoleName = GR.RoleName AND F.RegDate <= GETDATE() ORDER BY F.RegDate DESC)) + ')', '') AS RoleFee
    FROM dbo.tblCtcGroupRoles GR WHERE GR.GroupID = @GroupID AND GR.GroupRoleBitMask & 4 = 0)
GO
-- Courses starting in a date range.
CREATE FUNCTION dbo.fnCtc_GetAvailCourse (@DateFrom datetime, @DateTo datetime) RETURNS TABLE AS
RETURN (SELECT D.EventGID, G.GroupName, D.LongDesc, D.Duration, D.StartDate, D.EndDate, D.RegCloseDate, D.MoreDetailURL, D.CustomSignupURL, D.EventType
    FROM dbo.tblCtcRegDetails D INNER JOIN dbo.tblCtcGroups G ON D.EventGID = G.GroupID
    WHERE D.StartDate >= @DateFrom AND D.StartDate < DATEADD(dd, 1, @DateTo))
GO
-- The details of the signed-in login's person, or of the person whose e-mail is Username.
CREATE FUNCTION dbo.tfEvt_GetExistUserDetails (@Username nvarchar(150), @LoginID int) RETURNS TABLE AS
RETURN (SELECT TOP 1 P.RoleID, P.PersonID, P.DisplayName, P.FirstName, P.LastName, P.EntityKey, P.Email1, P.Tel1, P.Mobile
    FROM dbo.vwCtcPRoles P WHERE (@LoginID > 0 AND P.LoginID = @LoginID) OR (@Username <> '' AND P.Email1 = @Username)
    ORDER BY CASE WHEN @LoginID > 0 AND P.LoginID = @LoginID THEN 0 ELSE 1 END, P.RoleID)
GO
-- Whom a login may register: its own person and the persons related to it.
CREATE FUNCTION dbo.tfEvt_GetLoginVisitors (@LoginID int) RETURNS TABLE AS
RETURN (SELECT P.RoleID, P.DisplayName FROM dbo.vwCtcPRoles P WHERE P.LoginID = @LoginID
    UNION
    SELECT P.RoleID, P.DisplayName FROM dbo.vwCtcPRoles L INNER JOIN dbo.tblCtcRelationships R ON R.RoleID_B = L.RoleID
        INNER JOIN dbo.vwCtcPRoles P ON R.RoleID_A = P.RoleID WHERE L.LoginID = @LoginID)
GO
-- The details of one of them by name.
CREATE FUNCTION dbo.tfEvt_GetVisitorDetails (@LoginID int, @DisplayName nvarchar(200)) RETURNS TABLE AS
RETURN (SELECT P.RoleID, P.DisplayName, P.FirstName, P.LastName, P.Sex, P.BirthDate, P.EntityKey, P.Email1, P.Tel1, P.Mobile
    FROM dbo.tfEvt_GetLoginVisitors(@LoginID) V INNER JOIN dbo.vwCtcPRoles P ON V.RoleID = P.RoleID WHERE V.DisplayName = @DisplayName)
GO
-- The members of a group that the login leads.
CREATE FUNCTION dbo.tfEvt_GetLoginMembersByGroup (@LoginID int, @GroupID int) RETURNS TABLE AS
RETURN (SELECT RoleID, PersonID, DisplayName, GroupID FROM dbo.fnCtc_GetLoginMembers(@LoginID) WHERE GroupID = @GroupID)
GO
-- The participants of a registration.
CREATE FUNCTION dbo.tfEvt_GetRegDetailByID (@RegID int) RETURNS TABLE AS
RETURN (SELECT M.RegID, M.RegIndex, M.DisplayName, M.FirstName, M.LastName, M.Email, M.Mobile, M.Tel, M.Sex, M.IndexCategory
    FROM dbo.tblEvtRegIndexMain M WHERE M.RegID = @RegID)
GO
-- Registers a user for a course (GroupID) in RoleName; ResultMsg tells the outcome.
CREATE PROCEDURE dbo.spCtc_RegEvent @UserName nvarchar(150), @FirstName nvarchar(100), @LastName nvarchar(100), @EmailAddress nvarchar(150), @ContactNumber nvarchar(50),
    @GroupID int, @Mobile nvarchar(50), @EntityKey nvarchar(50), @RoleName nvarchar(100), @ResultMsg nvarchar(max) OUTPUT, @RegID int OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @MaxSize int, @Taken int;
    SET @RegID = 0;
    SELECT @MaxSize = MaxSize FROM dbo.tblCtcRegDetails WHERE EventGID = @GroupID;
    SELECT @Taken = COUNT(*) FROM dbo.tblCtcRegistration WHERE EventGID = @GroupID AND Status IN ('C', 'A');
    IF @MaxSize > 0 AND @Taken >= @MaxSize
    BEGIN
        SET @ResultMsg = 'Sorry, this course is full.';
        RETURN;
    END
    INSERT INTO dbo.tblCtcRegistration (EventGID, RegRoleName, FirstName, LastName, DisplayName, Email, Tel, Mobile, EntityKey, EntityKeyType, Status, CreatedDate)
    VALUES (@GroupID, @RoleName, @FirstName, @LastName, LTRIM(@FirstName + ' ' + @LastName), @EmailAddress, @ContactNumber, @Mobile, @EntityKey, dbo.fnCtc_CheckSGID(@EntityKey), 'C', GETDATE());
    SET @RegID = SCOPE_IDENTITY();
    SET @ResultMsg = 'Thank you ' + @FirstName + ', you are registered (registration ' + CONVERT(nvarchar(20), @RegID) + ').';
END
GO
-- For the notice of a new sign-up: the event's title and the role of its administrator (a leader of the event group).
CREATE PROCEDURE dbo.spEvent_Signup @RegID int, @SuccessBit bit OUTPUT, @Result nvarchar(max) OUTPUT, @RoleID int OUTPUT, @EventTitle nvarchar(max) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    SET @SuccessBit = 0;
    SELECT @EventTitle = ISNULL(D.LongDesc, G.GroupName), @RoleID = (SELECT TOP 1 L.RoleID FROM dbo.tblCtcRoleGDA L WHERE L.GroupID = R.EventGID AND L.ConsolidatedBitMask & 4 = 4 ORDER BY L.RoleID)
    FROM dbo.tblCtcRegistration R INNER JOIN dbo.tblCtcGroups G ON R.EventGID = G.GroupID LEFT OUTER JOIN dbo.tblCtcRegDetails D ON D.EventGID = R.EventGID
    WHERE R.RegID = @RegID;
    IF @EventTitle IS NULL
    BEGIN
        SET @Result = 'Registration not found.';
        RETURN;
    END
    SET @SuccessBit = 1;
    SET @Result = 'OK';
END
GO
-- Saves a role's registration dates, titles and fees after checking them.
CREATE PROCEDURE dbo.spCtc_CheckRegDateFees @LoginID int, @GroupID int, @RoleName nvarchar(100),
    @RegDate1 nvarchar(50), @RegTitle1 nvarchar(200), @RegFees1 money, @RegDate2 nvarchar(50), @RegTitle2 nvarchar(200), @RegFees2 money,
    @RegDate3 nvarchar(50), @RegTitle3 nvarchar(200), @RegFees3 money, @RegDate4 nvarchar(50), @RegTitle4 nvarchar(200), @RegFees4 money,
    @SignupDesc nvarchar(500), @SuccessBit bit OUTPUT, @OutputResult nvarchar(800) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    SET @SuccessBit = 0;
    IF (@RegDate1 IS NOT NULL AND ISDATE(@RegDate1) = 0) OR (@RegDate2 IS NOT NULL AND ISDATE(@RegDate2) = 0)
        OR (@RegDate3 IS NOT NULL AND ISDATE(@RegDate3) = 0) OR (@RegDate4 IS NOT NULL AND ISDATE(@RegDate4) = 0)
    BEGIN
        SET @OutputResult = 'A registration date of ' + @RoleName + ' is not a date.';
        RETURN;
    END
    DELETE FROM dbo.tblCtcRegDateFees WHERE EventGID = @GroupID AND RoleName = @RoleName;
    INSERT INTO dbo.tblCtcRegDateFees (EventGID, RoleName, RegSeq, RegDate, RegTitle, RegFees, SignupDesc)
    SELECT @GroupID, @RoleName, S.RegSeq, CONVERT(datetime, S.RegDate), S.RegTitle, S.RegFees, @SignupDesc FROM (
        SELECT 1 AS RegSeq, @RegDate1 AS RegDate, @RegTitle1 AS RegTitle, @RegFees1 AS RegFees UNION ALL SELECT 2, @RegDate2, @RegTitle2, @RegFees2
        UNION ALL SELECT 3, @RegDate3, @RegTitle3, @RegFees3 UNION ALL SELECT 4, @RegDate4, @RegTitle4, @RegFees4) S
    WHERE S.RegDate IS NOT NULL OR S.RegTitle IS NOT NULL OR S.RegFees IS NOT NULL;
    SET @SuccessBit = 1;
    SET @OutputResult = 'Saved';
END
GO
-- Confirms a registration of an event (RID: its number).
CREATE PROCEDURE dbo.spEvt_Confirm @EGID int, @RID nvarchar(200), @LoginID int, @Success bit OUTPUT, @ResultMsg nvarchar(max) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    SET @Success = 0;
    IF ISNUMERIC(@RID) = 0 OR NOT EXISTS (SELECT 1 FROM dbo.tblCtcRegistration WHERE RegID = CONVERT(int, @RID) AND EventGID = @EGID)
    BEGIN
        SET @ResultMsg = 'Registration not found.';
        RETURN;
    END
    UPDATE dbo.tblCtcRegistration SET Status = 'A' WHERE RegID = CONVERT(int, @RID);
    SET @Success = 1;
    SET @ResultMsg = 'Registration ' + @RID + ' is confirmed.';
END
GO
-- The events open for registration now.
CREATE PROCEDURE dbo.spEvt_GetAvailEvents @LoginID int AS
BEGIN
    SET NOCOUNT ON;
    SELECT D.EventGID, G.GroupName, D.LongDesc, D.StartDate, D.RegCloseDate, D.CustomSignupURL
    FROM dbo.tblCtcRegDetails D INNER JOIN dbo.tblCtcGroups G ON D.EventGID = G.GroupID
    WHERE (D.RegOpenDate IS NULL OR D.RegOpenDate <= GETDATE()) AND (D.RegCloseDate IS NULL OR D.RegCloseDate > GETDATE())
    ORDER BY D.StartDate;
END
GO
-- The registration categories (roles with fees) of an event, those of RegType when not ''.
CREATE PROCEDURE dbo.spEvt_GetRegCategory @RegType nvarchar(100), @EGID int AS
BEGIN
    SET NOCOUNT ON;
    SELECT RoleName, SubRoleName, Target FROM dbo.tblCtcRegFees WHERE EventGID = @EGID AND (@RegType = '' OR SubRoleName = @RegType OR RoleName = @RegType)
    ORDER BY RoleName;
END
GO
-- The default sign-up procedure: records who is registered and puts them in the event group's role.
CREATE PROCEDURE dbo.spCtc_SignupRegister @RoleID int, @RegID int, @Success bit OUTPUT, @ResultMsg nvarchar(max) OUTPUT, @RedirectURL nvarchar(max) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @TagName nvarchar(100);
    SET @RedirectURL = '';
    SET @Success = 0;
    IF @RoleID <= 0
    BEGIN
        SET @ResultMsg = 'Please choose whom to register.';
        RETURN;
    END
    SELECT @TagName = GR.TagName FROM dbo.tblCtcRegistration R INNER JOIN dbo.tblCtcGroupRoles GR ON GR.GroupID = R.EventGID AND GR.RoleName = R.RegRoleName WHERE R.RegID = @RegID;
    UPDATE dbo.tblCtcRegistration SET RoleID = @RoleID, Status = 'C', ResultMsg = 'Registered' WHERE RegID = @RegID;
    IF @TagName IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.tblCtcRoleTags WHERE RoleID = @RoleID AND TagName = @TagName)
        INSERT INTO dbo.tblCtcRoleTags (RoleID, TagName, CreatedDate) VALUES (@RoleID, @TagName, GETDATE());
    SET @Success = 1;
    SET @ResultMsg = 'Registration ' + CONVERT(nvarchar(20), @RegID) + ' is done.';
END
GO
INSERT INTO dbo.tblBPFinancialCenters (FinCenter) VALUES (N'Main'), (N'Missions');
GO
INSERT INTO dbo.tblCtcRegTemplate (EventType, SignupProcSP) VALUES (N'Course', N'spCtc_SignupRegister'), (N'Event', N'spCtc_SignupRegister');
GO
