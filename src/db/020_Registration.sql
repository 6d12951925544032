-- Event registration ("Evt"): the set-up of an event (a group of tblCtcGroups, EventGID = GroupID),
-- its priced options, the registrations with their field values and participants, price quotes,
-- and the billing rows (invoices and receipts) that the confirmation pages read.

CREATE TABLE dbo.tblEvtSetup (
    EventGID int NOT NULL PRIMARY KEY,
    EventType nvarchar(50) NOT NULL,
    ProjectID nvarchar(50) NULL,
    LongDesc nvarchar(500) NULL,
    Duration nvarchar(100) NULL,
    MoreDetailURL nvarchar(500) NULL,
    CustomSignupURL nvarchar(500) NULL,
    StartDate datetime NULL,
    EndDate datetime NULL,
    RegOpenDate datetime NULL,
    RegDate1 datetime NULL,
    RegDate2 datetime NULL,
    RegDate3 datetime NULL,
    RegCloseDate datetime NULL,
    MaxSize int NULL
);
GO
-- Per event type: the procedures run when a registration is submitted, and the pages that show it.
CREATE TABLE dbo.tblEvtSetupTemplates (
    EventType nvarchar(50) NOT NULL PRIMARY KEY,
    SignupProcSP nvarchar(150) NULL,
    PreProcessSubmitSP nvarchar(150) NULL,
    ConfirmPage nvarchar(100) NOT NULL DEFAULT 'RegCfm.aspx',
    AckPage nvarchar(100) NOT NULL DEFAULT 'RegAck.aspx'
);
GO
-- Options of an event's form with their price in each registration period (FieldName PromoCode:
-- a promo code and its discount).
CREATE TABLE dbo.tblEvtSetupOptions (
    OptionID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EventGID int NOT NULL,
    FieldName nvarchar(100) NOT NULL,
    FieldVal nvarchar(200) NOT NULL,
    Description nvarchar(500) NULL,
    TagData nvarchar(500) NULL,
    DispOrder int NOT NULL DEFAULT 0,
    RegOpenPrice money NULL,
    RegDate1Price money NULL,
    RegDate2Price money NULL,
    RegDate3Price money NULL
);
GO
CREATE TABLE dbo.tblEvtRegistration (
    RegID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Status nvarchar(20) NOT NULL,
    EventGID int NOT NULL,
    RawJson nvarchar(max) NULL,
    RegDate datetime NULL,
    RegCategory nvarchar(100) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL,
    ResultMsg nvarchar(max) NULL,
    InvoiceRecID nvarchar(30) NULL,
    AdminRemarks nvarchar(max) NULL
);
GO
CREATE TABLE dbo.tblEvtRegIndexAll (
    RegID int NOT NULL,
    RegIndex int NOT NULL,
    FieldName nvarchar(100) NOT NULL,
    FieldVal nvarchar(max) NULL,
    RegAmt money NULL
);
GO
-- One row per participant of a registration, built from its field values.
CREATE TABLE dbo.tblEvtRegIndexMain (
    RegID int NOT NULL,
    RegIndex int NOT NULL,
    EventGID int NOT NULL,
    IndexCategory nvarchar(100) NOT NULL DEFAULT '',
    DisplayName nvarchar(200) NULL,
    FirstName nvarchar(100) NULL,
    LastName nvarchar(100) NULL,
    Email nvarchar(150) NULL,
    Mobile nvarchar(50) NULL,
    Tel nvarchar(50) NULL,
    Sex nvarchar(10) NULL,
    EntityKey nvarchar(50) NULL,
    EntityKeyType nvarchar(10) NULL,
    BirthDate nvarchar(30) NULL,
    NOKName nvarchar(150) NULL,
    NOKContactNo nvarchar(50) NULL,
    RoleID int NULL,
    Custom01 nvarchar(200) NULL,
    Custom02 nvarchar(200) NULL,
    Custom05 nvarchar(200) NULL,
    Custom07 nvarchar(200) NULL,
    CONSTRAINT PK_tblEvtRegIndexMain PRIMARY KEY (RegID, RegIndex)
);
GO
CREATE TABLE dbo.tblEvtTempRegistration (
    TempRegID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    EventGID int NOT NULL,
    RawJson nvarchar(max) NULL,
    RegDate datetime NULL,
    RegCategory nvarchar(100) NULL,
    CreatedBy int NULL,
    CreatedDate datetime NULL
);
GO
CREATE TABLE dbo.tblEvtTempRegIndexAll (
    TempRegID int NOT NULL,
    RegIndex int NOT NULL,
    FieldName nvarchar(100) NOT NULL,
    FieldVal nvarchar(max) NULL,
    RegAmt money NULL
);
GO
-- Billing records: invoices (RecType I) and the receipts (RecType R) that pay them (InvoiceRecID).
CREATE TABLE dbo.tblBPRecMain (
    RecID nvarchar(30) NOT NULL PRIMARY KEY,
    RecType nvarchar(1) NOT NULL,
    RecTitle nvarchar(500) NULL,
    Status nvarchar(20) NOT NULL,
    Amount money NOT NULL DEFAULT 0,
    InvoiceRecID nvarchar(30) NULL,
    PayType nvarchar(50) NULL,
    Bank nvarchar(100) NULL,
    ChequeNo nvarchar(50) NULL,
    ReceiptNo nvarchar(50) NULL,
    RecDate datetime NULL,
    CreatedBy int NULL
);
GO
-- Items of a checked-out billing record (a credit note being made from an invoice).
CREATE TABLE dbo.tblBPTempRecItems (
    TempItemID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    TempID int NOT NULL,
    Description nvarchar(500) NULL,
    Amount money NOT NULL DEFAULT 0
);
GO
CREATE TABLE dbo.tblBPTempRec (
    TempID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SourceRecID nvarchar(30) NOT NULL,
    RecType nvarchar(10) NOT NULL,
    CreatedBy int NULL
);
GO
-- An invoice's total, what its received receipts paid, and what remains.
CREATE VIEW dbo.vwBPRecMainAmtCalcInvoice AS
SELECT I.RecID, I.Amount AS Main_PhaseGrandTotal,
    ISNULL((SELECT SUM(R.Amount) FROM dbo.tblBPRecMain R WHERE R.RecType = 'R' AND R.InvoiceRecID = I.RecID AND R.Status = 'Received'), 0) AS PaidUpAmount,
    I.Amount - ISNULL((SELECT SUM(R.Amount) FROM dbo.tblBPRecMain R WHERE R.RecType = 'R' AND R.InvoiceRecID = I.RecID AND R.Status = 'Received'), 0) AS Remainder
FROM dbo.tblBPRecMain I WHERE I.RecType = 'I';
GO
-- The price period of a registration date: 0 open price, 1 to 3 from RegDate1 to RegDate3, -1 closed.
CREATE FUNCTION dbo.fnEvt_GetRegistrationPeriod (@EventGID int, @RegDate datetime) RETURNS smallint AS
BEGIN
    RETURN (SELECT CASE WHEN @RegDate < S.RegOpenDate OR @RegDate > S.RegCloseDate THEN -1
        WHEN @RegDate >= S.RegDate3 THEN 3 WHEN @RegDate >= S.RegDate2 THEN 2 WHEN @RegDate >= S.RegDate1 THEN 1 ELSE 0 END
        FROM dbo.tblEvtSetup S WHERE S.EventGID = @EventGID)
END
GO
-- The participants of a registration from its field values (the default PreProcessSubmitSP).
CREATE PROCEDURE dbo.spEvt_ProcessRegBuildData @RegID int, @Success bit OUTPUT, @RetMsg nvarchar(500) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DELETE FROM dbo.tblEvtRegIndexMain WHERE RegID = @RegID;
    INSERT INTO dbo.tblEvtRegIndexMain (RegID, RegIndex, EventGID, IndexCategory, FirstName, LastName, DisplayName, Email, Mobile, Tel, Sex,
        EntityKey, EntityKeyType, BirthDate, NOKName, NOKContactNo, Custom05, Custom07)
    SELECT F.RegID, F.RegIndex, F.EventGID, ISNULL(F.Category, ''), F.GivenName, F.FamilyName, LTRIM(ISNULL(F.GivenName, '') + ' ' + ISNULL(F.FamilyName, '')),
        F.Email, F.ContactNo, F.Tel, F.Gender, F.NRIC, CASE WHEN F.NRIC IS NULL THEN NULL ELSE dbo.fnCtc_CheckSGID(F.NRIC) END,
        F.DOB, F.NOKName, F.NOKContactNo,
        CASE WHEN F.TransportTo = 'Yes' AND F.TransportFrom = 'Yes' THEN 'TransportBoth' WHEN F.TransportTo = 'Yes' THEN 'TransportTo'
            WHEN F.TransportFrom = 'Yes' THEN 'TransportFrom' END, F.PassportNo
    FROM (SELECT A.RegID, A.RegIndex, R.EventGID,
            MAX(CASE WHEN A.FieldName LIKE '%Category%' THEN A.FieldVal END) AS Category,
            MAX(CASE WHEN A.FieldName = 'GivenName' THEN A.FieldVal END) AS GivenName,
            MAX(CASE WHEN A.FieldName = 'FamilyName' THEN A.FieldVal END) AS FamilyName,
            MAX(CASE WHEN A.FieldName = 'Email' THEN A.FieldVal END) AS Email,
            MAX(CASE WHEN A.FieldName = 'ContactNo' THEN A.FieldVal END) AS ContactNo,
            MAX(CASE WHEN A.FieldName = 'Tel' THEN A.FieldVal END) AS Tel,
            MAX(CASE WHEN A.FieldName = 'Gender' THEN A.FieldVal END) AS Gender,
            MAX(CASE WHEN A.FieldName = 'NRIC' THEN A.FieldVal END) AS NRIC,
            MAX(CASE WHEN A.FieldName = 'DOB' THEN A.FieldVal END) AS DOB,
            MAX(CASE WHEN A.FieldName = 'NOKName' THEN A.FieldVal END) AS NOKName,
            MAX(CASE WHEN A.FieldName = 'NOKContactNo' THEN A.FieldVal END) AS NOKContactNo,
            MAX(CASE WHEN A.FieldName = 'TransportTo' THEN A.FieldVal END) AS TransportTo,
            MAX(CASE WHEN A.FieldName = 'TransportFrom' THEN A.FieldVal END) AS TransportFrom,
            MAX(CASE WHEN A.FieldName = 'PassportNo' THEN A.FieldVal END) AS PassportNo
        FROM dbo.tblEvtRegIndexAll A INNER JOIN dbo.tblEvtRegistration R ON R.RegID = A.RegID
        WHERE A.RegID = @RegID GROUP BY A.RegID, A.RegIndex, R.EventGID) F;
    SET @Success = 1;
    SET @RetMsg = '';
END
GO
-- Prices each field value from the event's options for the registration's period.
CREATE PROCEDURE dbo.spEvt_ProcessRegPricing @RegID int, @Success bit OUTPUT, @TotalAmount money OUTPUT, @RetMsg nvarchar(500) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @EventGID int, @Period smallint;
    SELECT @EventGID = EventGID, @Period = dbo.fnEvt_GetRegistrationPeriod(EventGID, RegDate) FROM dbo.tblEvtRegistration WHERE RegID = @RegID;
    IF @Period < 0
    BEGIN
        SET @Success = 0;
        SET @RetMsg = 'Registration is closed for this event.';
        RETURN;
    END
    UPDATE dbo.tblEvtRegIndexAll SET RegAmt = (SELECT CASE @Period WHEN 0 THEN O.RegOpenPrice WHEN 1 THEN O.RegDate1Price WHEN 2 THEN O.RegDate2Price ELSE O.RegDate3Price END
        FROM dbo.tblEvtSetupOptions O WHERE O.EventGID = @EventGID AND O.FieldName = tblEvtRegIndexAll.FieldName AND O.FieldVal = tblEvtRegIndexAll.FieldVal)
    WHERE RegID = @RegID AND FieldName <> 'PromoCode';
    SELECT @TotalAmount = ISNULL(SUM(RegAmt), 0) FROM dbo.tblEvtRegIndexAll WHERE RegID = @RegID;
    SET @Success = 1;
    SET @RetMsg = '';
END
GO
-- The same for a price quote.
CREATE PROCEDURE dbo.spEvt_ProcessTempRegPricing @TempRegID int, @Success bit OUTPUT, @TotalAmount money OUTPUT, @RetMsg nvarchar(500) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @EventGID int, @Period smallint;
    SELECT @EventGID = EventGID, @Period = dbo.fnEvt_GetRegistrationPeriod(EventGID, RegDate) FROM dbo.tblEvtTempRegistration WHERE TempRegID = @TempRegID;
    IF @Period < 0
    BEGIN
        SET @Success = 0;
        SET @RetMsg = 'Registration is closed for this event.';
        RETURN;
    END
    UPDATE dbo.tblEvtTempRegIndexAll SET RegAmt = (SELECT CASE @Period WHEN 0 THEN O.RegOpenPrice WHEN 1 THEN O.RegDate1Price WHEN 2 THEN O.RegDate2Price ELSE O.RegDate3Price END
        FROM dbo.tblEvtSetupOptions O WHERE O.EventGID = @EventGID AND O.FieldName = tblEvtTempRegIndexAll.FieldName AND O.FieldVal = tblEvtTempRegIndexAll.FieldVal)
    WHERE TempRegID = @TempRegID AND FieldName <> 'PromoCode';
    SELECT @TotalAmount = ISNULL(SUM(RegAmt), 0) FROM dbo.tblEvtTempRegIndexAll WHERE TempRegID = @TempRegID;
    SET @Success = 1;
    SET @RetMsg = '';
END
GO
-- Applies a promo code (an option PromoCode of the event) to a quote (TempRegID) or a
-- registration (RegID): its discount is added as a negative amount of the main participant.
CREATE PROCEDURE dbo.spEvt_ApplyPromoCode @TempRegID int, @RegID int, @PromoCode nvarchar(100), @PromoDesc nvarchar(500) OUTPUT,
    @FinalPrice money OUTPUT, @Success bit OUTPUT, @RetMsg nvarchar(max) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @EventGID int, @Period smallint, @Discount money;
    IF @TempRegID > 0
        SELECT @EventGID = EventGID, @Period = dbo.fnEvt_GetRegistrationPeriod(EventGID, RegDate) FROM dbo.tblEvtTempRegistration WHERE TempRegID = @TempRegID;
    ELSE
        SELECT @EventGID = EventGID, @Period = dbo.fnEvt_GetRegistrationPeriod(EventGID, RegDate) FROM dbo.tblEvtRegistration WHERE RegID = @RegID;
    SELECT @PromoDesc = Description, @Discount = CASE @Period WHEN 0 THEN RegOpenPrice WHEN 1 THEN RegDate1Price WHEN 2 THEN RegDate2Price ELSE RegDate3Price END
    FROM dbo.tblEvtSetupOptions WHERE EventGID = @EventGID AND FieldName = 'PromoCode' AND FieldVal = @PromoCode;
    IF @Discount IS NULL
    BEGIN
        SET @Success = 0;
        SET @RetMsg = 'The promo code ' + @PromoCode + ' is not valid for this event.';
        RETURN;
    END
    IF @TempRegID > 0
    BEGIN
        INSERT INTO dbo.tblEvtTempRegIndexAll (TempRegID, RegIndex, FieldName, FieldVal, RegAmt) VALUES (@TempRegID, 1, 'PromoCode', @PromoCode, -@Discount);
        SELECT @FinalPrice = SUM(RegAmt) FROM dbo.tblEvtTempRegIndexAll WHERE TempRegID = @TempRegID;
    END
    ELSE
    BEGIN
        INSERT INTO dbo.tblEvtRegIndexAll (RegID, RegIndex, FieldName, FieldVal, RegAmt) VALUES (@RegID, 1, 'PromoCode', @PromoCode, -@Discount);
        SELECT @FinalPrice = SUM(RegAmt) FROM dbo.tblEvtRegIndexAll WHERE RegID = @RegID;
    END
    SET @Success = 1;
    SET @RetMsg = '';
END
GO
-- The default sign-up procedure of an event type: invoices the registration and sends the
-- registrant to its status page.
CREATE PROCEDURE dbo.spEvt_SignupInvoice @LoginID int, @RegID int, @EncRID nvarchar(200), @Success bit OUTPUT, @ResultMsg nvarchar(max) OUTPUT,
    @RedirectURL nvarchar(max) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @InvoiceRecID nvarchar(30);
    SET @InvoiceRecID = 'INV' + CONVERT(nvarchar(20), @RegID);
    INSERT INTO dbo.tblBPRecMain (RecID, RecType, RecTitle, Status, Amount, RecDate, CreatedBy)
    SELECT @InvoiceRecID, 'I', S.LongDesc, 'Open', (SELECT ISNULL(SUM(A.RegAmt), 0) FROM dbo.tblEvtRegIndexAll A WHERE A.RegID = @RegID), GETDATE(), @LoginID
    FROM dbo.tblEvtRegistration R INNER JOIN dbo.tblEvtSetup S ON R.EventGID = S.EventGID WHERE R.RegID = @RegID;
    UPDATE dbo.tblEvtRegistration SET InvoiceRecID = @InvoiceRecID WHERE RegID = @RegID;
    SET @Success = 1;
    SET @ResultMsg = 'Your registration ' + CONVERT(nvarchar(20), @RegID) + ' has been received.';
    SET @RedirectURL = 'RegStatus.aspx?RID=' + @EncRID;
END
GO
-- The page that shows a registration now: WAIT while it is pending, the cancellation notice, the
-- acknowledgement once paid in full, else the confirmation; '' when there is no such registration.
CREATE PROCEDURE dbo.spEvt_GetRegStatusPage @RegID int, @EncRID nvarchar(200), @WaitSeconds int, @RedirectURL nvarchar(max) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @Status nvarchar(20), @Remainder money, @ConfirmPage nvarchar(100), @AckPage nvarchar(100);
    SET @RedirectURL = '';
    SELECT @Status = R.Status, @Remainder = I.Remainder, @ConfirmPage = ISNULL(T.ConfirmPage, 'RegCfm.aspx'), @AckPage = ISNULL(T.AckPage, 'RegAck.aspx')
    FROM dbo.tblEvtRegistration R LEFT OUTER JOIN dbo.vwBPRecMainAmtCalcInvoice I ON R.InvoiceRecID = I.RecID
        LEFT OUTER JOIN dbo.tblEvtSetup S ON R.EventGID = S.EventGID LEFT OUTER JOIN dbo.tblEvtSetupTemplates T ON S.EventType = T.EventType
    WHERE R.RegID = @RegID;
    IF @Status IS NULL OR @Status = 'Error' RETURN;
    IF @Status = 'Pending' SET @RedirectURL = 'WAIT';
    ELSE IF @Status = 'Cancelled' SET @RedirectURL = 'RegCancel.aspx?RID=' + @EncRID;
    ELSE IF @Remainder <= 0 SET @RedirectURL = @AckPage + '?RID=' + @EncRID;
    ELSE SET @RedirectURL = @ConfirmPage + '?RID=' + @EncRID;
END
GO
-- The receipts paid against a registration's invoice, each with the invoice's paid-up total and remainder.
CREATE PROCEDURE dbo.spEvt_GetRegPayDetails @RegID int AS
BEGIN
    SET NOCOUNT ON;
    SELECT P.PayType, LTRIM(ISNULL(P.Bank, '') + ' ' + ISNULL(P.ChequeNo, '') + ' ' + ISNULL(P.ReceiptNo, '')) AS PayDetails2, P.Amount AS PaidAmt,
        P.RecDate, ISNULL(C.DisplayName, '') AS DisplayName, I.PaidUpAmount, I.Remainder
    FROM dbo.tblEvtRegistration R INNER JOIN dbo.vwBPRecMainAmtCalcInvoice I ON R.InvoiceRecID = I.RecID
        INNER JOIN dbo.tblBPRecMain P ON P.InvoiceRecID = I.RecID AND P.RecType = 'R' AND P.Status = 'Received'
        LEFT OUTER JOIN dbo.tblCtcPersons C ON C.LoginID = P.CreatedBy
    WHERE R.RegID = @RegID
    ORDER BY P.RecDate;
END
GO
-- One row per participant and priced field (or per participant without one), with the event and
-- the participant's details.
CREATE PROCEDURE dbo.spEvt_GetIndividualRegDetails @RegID int AS
BEGIN
    SET NOCOUNT ON;
    SELECT M.RegIndex, M.EventGID, M.Email AS Email1, M.FirstName, M.LastName, M.DisplayName, M.Mobile, M.Tel AS Tel1, G.GroupName, S.LongDesc,
        A.FieldName, A.FieldVal, A.RegAmt AS SumRegAmt, ISNULL(O.Description, M.IndexCategory) AS Category, M.EntityKey, M.Custom01, M.Custom02, M.Custom05, M.Custom07,
        (SELECT TOP 1 X.FieldVal FROM dbo.tblEvtRegIndexAll X WHERE X.RegID = M.RegID AND X.RegIndex = M.RegIndex AND X.FieldName = 'PassportExpiry') AS PassportExpiry
    FROM dbo.tblEvtRegIndexMain M INNER JOIN dbo.tblEvtSetup S ON M.EventGID = S.EventGID
        LEFT OUTER JOIN dbo.tblCtcGroups G ON M.EventGID = G.GroupID
        LEFT OUTER JOIN dbo.tblEvtRegIndexAll A ON A.RegID = M.RegID AND A.RegIndex = M.RegIndex AND A.RegAmt IS NOT NULL
        LEFT OUTER JOIN dbo.tblEvtSetupOptions O ON O.EventGID = M.EventGID AND O.FieldVal = M.IndexCategory AND M.IndexCategory <> ''
    WHERE M.RegID = @RegID
    ORDER BY M.RegIndex, A.FieldName;
END
GO
-- The same with each participant's camp id.
CREATE PROCEDURE dbo.spEvt_GetIndividualRegDetailsWithCampID @RegID int AS
BEGIN
    SET NOCOUNT ON;
    SELECT CONVERT(nvarchar(20), M.EventGID) + '-' + CONVERT(nvarchar(20), M.RegID) + '-' + CONVERT(nvarchar(20), M.RegIndex) AS PartID,
        M.RegIndex, M.EventGID, M.Email AS Email1, M.FirstName, M.LastName, M.DisplayName, M.Mobile, M.Tel AS Tel1, G.GroupName, S.LongDesc,
        A.FieldName, A.FieldVal, A.RegAmt AS SumRegAmt, ISNULL(O.Description, M.IndexCategory) AS Category, M.EntityKey, M.Custom01, M.Custom02, M.Custom05, M.Custom07,
        (SELECT TOP 1 X.FieldVal FROM dbo.tblEvtRegIndexAll X WHERE X.RegID = M.RegID AND X.RegIndex = M.RegIndex AND X.FieldName = 'PassportExpiry') AS PassportExpiry
    FROM dbo.tblEvtRegIndexMain M INNER JOIN dbo.tblEvtSetup S ON M.EventGID = S.EventGID
        LEFT OUTER JOIN dbo.tblCtcGroups G ON M.EventGID = G.GroupID
        LEFT OUTER JOIN dbo.tblEvtRegIndexAll A ON A.RegID = M.RegID AND A.RegIndex = M.RegIndex AND A.RegAmt IS NOT NULL
        LEFT OUTER JOIN dbo.tblEvtSetupOptions O ON O.EventGID = M.EventGID AND O.FieldVal = M.IndexCategory AND M.IndexCategory <> ''
    WHERE M.RegID = @RegID
    ORDER BY M.RegIndex, A.FieldName;
END
GO
INSERT INTO dbo.tblEvtSetupTemplates (EventType, SignupProcSP, PreProcessSubmitSP) VALUES (N'Event', N'spEvt_SignupInvoice', N'spEvt_ProcessRegBuildData');
GO
