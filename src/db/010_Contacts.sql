-- The contacts core: persons and their roles, groups and group roles, relationships, profile data,
-- contact records with their recipients and follow-ups, lookups and the module's settings.

CREATE TABLE dbo.tblCtcPersons (
    PersonID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    LoginID int NULL,
    Title nvarchar(20) NULL,
    DisplayName nvarchar(150) NULL,
    FirstName nvarchar(100) NULL,
    MiddleName nvarchar(100) NULL,
    LastName nvarchar(100) NULL,
    OtherName nvarchar(100) NULL,
    Sex nvarchar(10) NULL,
    EntityKey nvarchar(50) NULL,
    EntityKeyType nvarchar(10) NULL,
    BirthdayDD int NULL,
    BirthdayMM int NULL,
    BirthdayYY int NULL,
    EstBirthdayYY int NULL,
    Organisation nvarchar(200) NULL,
    Remarks nvarchar(max) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL,
    ModifiedBy int NULL,
    ModifiedDate datetime NULL
);
GO
CREATE TABLE dbo.tblCtcRoles (
    RoleID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    PersonID int NOT NULL,
    Tel1 nvarchar(50) NULL,
    Tel2 nvarchar(50) NULL,
    Mobile nvarchar(50) NULL,
    Email1 nvarchar(150) NULL,
    Email2 nvarchar(150) NULL,
    Country nvarchar(100) NULL,
    PostalCode nvarchar(20) NULL,
    AddrP1 nvarchar(200) NULL,
    AddrP2 nvarchar(200) NULL,
    AddrP3 nvarchar(200) NULL,
    AddrP4 nvarchar(200) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL,
    ModifiedBy int NULL,
    ModifiedDate datetime NULL
);
GO
-- One row per role with its person: the central contact view.
CREATE VIEW dbo.vwCtcPRoles AS
SELECT R.RoleID, P.PersonID, P.LoginID, P.Title, P.DisplayName, P.FirstName, P.MiddleName, P.LastName, P.OtherName, P.Sex,
    P.EntityKey, P.EntityKeyType, P.BirthdayDD, P.BirthdayMM, P.BirthdayYY, P.EstBirthdayYY,
    CASE WHEN P.BirthdayYY > 0 AND P.BirthdayMM BETWEEN 1 AND 12 AND P.BirthdayDD BETWEEN 1 AND 31
        THEN DATEFROMPARTS(P.BirthdayYY, P.BirthdayMM, P.BirthdayDD) END AS BirthDate,
    CASE WHEN P.BirthdayYY > 0 THEN YEAR(GETDATE()) - P.BirthdayYY END AS Age,
    P.Organisation, P.Remarks, R.Tel1, R.Tel2, R.Mobile, R.Email1, R.Email2, R.Country, R.PostalCode, R.AddrP1, R.AddrP2, R.AddrP3, R.AddrP4
FROM dbo.tblCtcRoles R INNER JOIN dbo.tblCtcPersons P ON R.PersonID = P.PersonID;
GO
CREATE TABLE dbo.tblCtcGroups (
    GroupID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    GroupName nvarchar(200) NOT NULL,
    GroupType nvarchar(100) NULL
);
GO
-- A group's roles. GroupRoleBitMask: 2 a regular role, 4 a leader role, 0 a visitor role.
CREATE TABLE dbo.tblCtcGroupRoles (
    TagName nvarchar(100) NOT NULL PRIMARY KEY,
    GroupID int NOT NULL,
    RoleName nvarchar(100) NOT NULL,
    GroupRoleBitMask int NOT NULL DEFAULT 0,
    CONSTRAINT UQ_tblCtcGroupRoles UNIQUE (GroupID, RoleName)
);
GO
-- A role holds a group role when it carries the group role's tag.
CREATE TABLE dbo.tblCtcRoleTags (
    RoleID int NOT NULL,
    TagName nvarchar(100) NOT NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL,
    ModifiedBy int NULL,
    ModifiedDate datetime NULL,
    CONSTRAINT PK_tblCtcRoleTags PRIMARY KEY (RoleID, TagName)
);
GO
-- Direct group membership (Depth 0) with the bits of every role held in the group.
CREATE VIEW dbo.tblCtcRoleGDA AS
SELECT GR.GroupID, RT.RoleID, R.PersonID, 0 AS Depth,
    MAX(GR.GroupRoleBitMask & 4) | MAX(GR.GroupRoleBitMask & 2) | MAX(GR.GroupRoleBitMask & 1) AS ConsolidatedBitMask
FROM dbo.tblCtcRoleTags RT INNER JOIN dbo.tblCtcGroupRoles GR ON RT.TagName = GR.TagName
    INNER JOIN dbo.tblCtcRoles R ON RT.RoleID = R.RoleID
GROUP BY GR.GroupID, RT.RoleID, R.PersonID;
GO
-- The kinds of relationship: RoleID_A is RelKeyAB of RoleID_B, and RoleID_B is RelKeyBA of RoleID_A.
CREATE TABLE dbo.tblCtcRelationSetUp (
    RelLookupID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RelKeyAB nvarchar(50) NOT NULL,
    RelKeyBA nvarchar(50) NOT NULL,
    RelationshipLevel int NOT NULL DEFAULT 1
);
GO
-- Each relationship is two rows, one each way, sharing a LinkID.
CREATE TABLE dbo.tblCtcRelationships (
    RelationshipID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    LinkID nvarchar(50) NOT NULL,
    RoleID_A int NOT NULL,
    RoleID_B int NOT NULL,
    RelKeyAB nvarchar(50) NOT NULL
);
GO
CREATE TABLE dbo.tblCtcRoleData (
    RoleID int NOT NULL,
    FieldName nvarchar(100) NOT NULL,
    FieldData nvarchar(max) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL,
    ModifiedBy int NULL,
    ModifiedDate datetime NULL,
    CONSTRAINT PK_tblCtcRoleData PRIMARY KEY (RoleID, FieldName)
);
GO
CREATE TABLE dbo.tblCtcLookup (
    LookupCat nvarchar(50) NOT NULL,
    LookupKey nvarchar(100) NOT NULL,
    Description nvarchar(500) NULL,
    DispOrder int NOT NULL DEFAULT 0,
    CONSTRAINT PK_tblCtcLookup PRIMARY KEY (LookupCat, LookupKey)
);
GO
CREATE TABLE dbo.tblCtcAddrLookup (
    Country nvarchar(100) NOT NULL,
    PostalCode nvarchar(20) NOT NULL,
    AddrP1 nvarchar(200) NULL,
    AddrP2 nvarchar(200) NULL,
    AddrP3 nvarchar(200) NULL,
    AddrP4 nvarchar(200) NULL,
    AddrP5 nvarchar(200) NULL,
    CONSTRAINT PK_tblCtcAddrLookup PRIMARY KEY (Country, PostalCode)
);
GO
-- A contact record: an event (Category Attendance, Misc the group id), an e-mail or SMS, or a follow-up.
CREATE TABLE dbo.tblCtcContact (
    ContactID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ContactPerson int NULL,
    Subject nvarchar(500) NULL,
    TargetDate datetime NULL,
    EndDate datetime NULL,
    Misc nvarchar(100) NULL,
    Category nvarchar(100) NULL,
    Message nvarchar(max) NULL,
    RoleTag nvarchar(max) NULL,
    FilterCond nvarchar(max) NULL,
    FilterRoleTag nvarchar(max) NULL,
    FromAddress nvarchar(300) NULL,
    BCCAddress nvarchar(max) NULL,
    Medium nvarchar(50) NULL,
    URL nvarchar(1000) NULL,
    RecCount int NULL,
    InfoID int NULL,
    FileID int NULL,
    ReportID nvarchar(100) NULL,
    Direction nvarchar(1) NULL,
    OStatus nvarchar(10) NULL,
    LastContactedOn datetime NULL,
    CreatedDate datetime NULL,
    ModifiedDate datetime NULL
);
GO
-- The recipients or attendees of a contact record.
CREATE TABLE dbo.tblCtcContactInfo (
    ContactInfoID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ContactID int NOT NULL,
    RoleID int NOT NULL,
    Status nvarchar(10) NULL,
    ContactDate datetime NULL,
    ContactedVia nvarchar(300) NULL
);
GO
CREATE TABLE dbo.tblCtcContactFollowup (
    ContactFollowupID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    ContactID int NOT NULL,
    RoleID int NOT NULL,
    ContactDate datetime NULL,
    FollowupType nvarchar(100) NULL,
    Message nvarchar(max) NULL,
    Status nvarchar(50) NULL
);
GO
-- Settings of the attendance module (modSupport.GetLookupValue / SetLookupValue).
CREATE TABLE dbo.tblAttLookup (
    LookupCat nvarchar(50) NOT NULL,
    LookupKey nvarchar(100) NOT NULL,
    Description nvarchar(500) NULL,
    CONSTRAINT UQ_tblAttLookup UNIQUE (LookupCat, LookupKey)
);
GO
-- "Name (relationship)" for each person related to the role.
CREATE FUNCTION dbo.fnCtc_GetRelationships (@RoleID int) RETURNS nvarchar(max) AS
BEGIN
    RETURN (SELECT STRING_AGG(CAST(P.DisplayName + ' (' + R.RelKeyAB + ')' AS nvarchar(max)), ', ')
        FROM dbo.tblCtcRelationships R INNER JOIN dbo.vwCtcPRoles P ON R.RoleID_A = P.RoleID WHERE R.RoleID_B = @RoleID)
END
GO
-- The kind of a Singapore identity number: NRIC, FIN or OTHERS.
CREATE FUNCTION dbo.fnCtc_CheckSGID (@EntityKey nvarchar(50)) RETURNS nvarchar(10) AS
BEGIN
    RETURN (CASE WHEN @EntityKey LIKE '[ST][0-9][0-9][0-9][0-9][0-9][0-9][0-9][A-Z]' THEN 'NRIC'
        WHEN @EntityKey LIKE '[FGM][0-9][0-9][0-9][0-9][0-9][0-9][0-9][A-Z]' THEN 'FIN' ELSE 'OTHERS' END)
END
GO
-- The entries of a separated list, e.g. e-mail addresses or mobile numbers.
CREATE FUNCTION dbo.fnCtc_GetMultipleEmailAddress (@List nvarchar(max), @Separator nvarchar(10)) RETURNS TABLE AS
RETURN (SELECT LTRIM(RTRIM(value)) AS EmailAddress FROM STRING_SPLIT(@List, @Separator) WHERE LEN(LTRIM(RTRIM(value))) > 0)
GO
-- 1 when the login may reach the person: it is the login's own person, or the login leads a group the person belongs to.
CREATE FUNCTION dbo.fnCtc_CanAccessPersonID (@LoginID int, @PersonID int, @Permission int) RETURNS int AS
BEGIN
    RETURN (CASE WHEN EXISTS (SELECT 1 FROM dbo.tblCtcPersons P WHERE P.LoginID = @LoginID AND P.PersonID = @PersonID)
        OR EXISTS (SELECT 1 FROM dbo.tblCtcRoleGDA L INNER JOIN dbo.tblCtcPersons P ON L.PersonID = P.PersonID
            INNER JOIN dbo.tblCtcRoleGDA M ON L.GroupID = M.GroupID
            WHERE P.LoginID = @LoginID AND L.ConsolidatedBitMask & 4 = 4 AND M.PersonID = @PersonID) THEN 1 ELSE 0 END)
END
GO
-- The groups of a login's person.
CREATE FUNCTION dbo.fnCtc_GetLoginGroups (@LoginID int) RETURNS TABLE AS
RETURN (SELECT DISTINCT G.GroupID, G.GroupName, G.GroupType FROM dbo.tblCtcRoleGDA GDA
    INNER JOIN dbo.tblCtcGroups G ON GDA.GroupID = G.GroupID INNER JOIN dbo.tblCtcPersons P ON GDA.PersonID = P.PersonID
    WHERE P.LoginID = @LoginID)
GO
-- The members of the groups that a login's person leads.
CREATE FUNCTION dbo.fnCtc_GetLoginMembers (@LoginID int) RETURNS TABLE AS
RETURN (SELECT DISTINCT PR.RoleID, PR.PersonID, PR.DisplayName, M.GroupID FROM dbo.tblCtcRoleGDA L
    INNER JOIN dbo.tblCtcPersons P ON L.PersonID = P.PersonID INNER JOIN dbo.tblCtcRoleGDA M ON L.GroupID = M.GroupID
    INNER JOIN dbo.vwCtcPRoles PR ON M.RoleID = PR.RoleID
    WHERE P.LoginID = @LoginID AND L.ConsolidatedBitMask & 4 = 4)
GO
-- The Index-th (from 1) part of a text split at Separator.
CREATE FUNCTION dbo.fnMain_GetStrSegment (@Text nvarchar(max), @Separator nvarchar(10), @Index int) RETURNS nvarchar(max) AS
BEGIN
    RETURN (SELECT value FROM STRING_SPLIT(@Text, @Separator, 1) WHERE ordinal = @Index)
END
GO
INSERT INTO dbo.tblCtcLookup (LookupCat, LookupKey, Description, DispOrder) VALUES
    (N'EventType', N'Course', N'Course', 1),
    (N'EventType', N'Event', N'Event', 2),
    (N'EventLanguage', N'English', N'English', 1),
    (N'iAtt.NoMeeting', N'PublicHoliday', N'No meeting - public holiday', 1),
    (N'iAtt.NoMeeting', N'Combined', N'No meeting - combined with another group', 2),
    (N'DefaultRoleName', N'New Friend', N'New Friend', 1);
GO
INSERT INTO dbo.tblCtcRelationSetUp (RelKeyAB, RelKeyBA, RelationshipLevel) VALUES
    (N'Father', N'Child', 1), (N'Mother', N'Child', 1), (N'Spouse', N'Spouse', 1), (N'Sibling', N'Sibling', 2), (N'Friend', N'Friend', 3);
GO
