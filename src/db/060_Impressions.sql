-- A visitor's impression of an event (tblCtcContact ContactID), from the visitor cards.
CREATE TABLE dbo.tblCtcEventImpression (
    ImpressionID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    RoleID int NOT NULL,
    ContactID int NULL,
    InvitedbyRoleID int NULL,
    FirstVisit int NULL,
    Openness int NULL,
    BeforeChurch nvarchar(50) NULL,
    OverallImpression int NULL,
    WhatILikeAbtMtg nvarchar(500) NULL,
    WhatILikeAbtMtgOthers nvarchar(500) NULL,
    PeopleImpression nvarchar(50) NULL,
    LikeTo nvarchar(200) NULL,
    LikeToOthers nvarchar(500) NULL,
    IamChristian nvarchar(200) NULL,
    IamChristianChurch nvarchar(500) NULL,
    GodWantsMe nvarchar(1000) NULL,
    PrayFor nvarchar(1000) NULL,
    ReasonsForVisit nvarchar(1000) NULL,
    VisitRemarks nvarchar(max) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL,
    ModifiedBy int NULL,
    ModifiedDate datetime NULL
);
GO
-- The pre-event visitor card's categories: groups of type Pre-Event, each taking new friends.
INSERT INTO dbo.tblCtcGroups (GroupName, GroupType) VALUES (N'PIE', N'Pre-Event');
INSERT INTO dbo.tblCtcGroupRoles (TagName, GroupID, RoleName, GroupRoleBitMask)
    SELECT N'PIE-NewFriend', GroupID, N'New Friend', 0 FROM dbo.tblCtcGroups WHERE GroupName = N'PIE' AND GroupType = N'Pre-Event';
GO
