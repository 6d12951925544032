-- Administration of event registrations: listings and exports, receipts, and the credit note that
-- cancels a paid invoice.

-- An event's registrations with their invoice amounts; Status and PayStats ('Paid', 'Partial',
-- 'Unpaid') filter when not ''.
CREATE FUNCTION dbo.tfEvt_GetMainRegList (@EventGID nvarchar(20), @Status nvarchar(20), @PayStats nvarchar(20)) RETURNS TABLE AS
RETURN (SELECT R.RegID, R.RegDate, R.Status, R.RegCategory, M.DisplayName, M.Mobile, M.Email,
        (SELECT COUNT(*) FROM dbo.tblEvtRegIndexMain X WHERE X.RegID = R.RegID) AS TotalPax,
        I.Main_PhaseGrandTotal AS TotalFee, I.PaidUpAmount AS PaidUp, I.Remainder AS BalanceDue,
        CASE WHEN I.RecID IS NULL THEN 'No invoice' WHEN I.Remainder <= 0 THEN 'Paid' WHEN I.PaidUpAmount > 0 THEN 'Partial' ELSE 'Unpaid' END AS PayDetails,
        R.InvoiceRecID, R.AdminRemarks
    FROM dbo.tblEvtRegistration R LEFT OUTER JOIN dbo.tblEvtRegIndexMain M ON R.RegID = M.RegID AND M.RegIndex = 1
        LEFT OUTER JOIN dbo.vwBPRecMainAmtCalcInvoice I ON R.InvoiceRecID = I.RecID
    WHERE R.EventGID = @EventGID AND (@Status = '' OR R.Status = @Status)
        AND (@PayStats = '' OR @PayStats = CASE WHEN I.RecID IS NULL THEN 'No invoice' WHEN I.Remainder <= 0 THEN 'Paid' WHEN I.PaidUpAmount > 0 THEN 'Partial' ELSE 'Unpaid' END))
GO
-- Every field value of an event's registrations.
CREATE FUNCTION dbo.tfEvt_GetMainRegListDetails (@EventGID nvarchar(20)) RETURNS TABLE AS
RETURN (SELECT R.RegID, R.RegDate, R.Status, A.RegIndex, A.FieldName, A.FieldVal, A.RegAmt
    FROM dbo.tblEvtRegistration R INNER JOIN dbo.tblEvtRegIndexAll A ON R.RegID = A.RegID
    WHERE R.EventGID = @EventGID)
GO
-- The participants of an event's registrations.
CREATE FUNCTION dbo.tfEvt_GetParticipantList (@EventGID nvarchar(20)) RETURNS TABLE AS
RETURN (SELECT M.RegID, M.RegIndex, M.DisplayName, M.Sex, M.Mobile, M.Email, M.EntityKey, M.IndexCategory, R.Status
    FROM dbo.tblEvtRegIndexMain M INNER JOIN dbo.tblEvtRegistration R ON M.RegID = R.RegID
    WHERE M.EventGID = @EventGID)
GO
-- The participants of an event by the group they registered in (field Group), with the invoice state.
CREATE VIEW dbo.vwEvtParticipantGroups AS
SELECT M.EventGID, G.RegIndex AS GrpIndex, M.RegID, M.RegIndex, M.DisplayName, M.Sex, M.Mobile, M.Email, M.IndexCategory, R.Status,
    I.Main_PhaseGrandTotal AS TotalFee, I.PaidUpAmount AS PaidUp, I.Remainder AS BalanceDue
FROM dbo.tblEvtRegIndexMain M INNER JOIN dbo.tblEvtRegistration R ON M.RegID = R.RegID
    LEFT OUTER JOIN dbo.tblEvtRegIndexAll G ON G.RegID = M.RegID AND G.FieldName = 'Group' AND G.FieldVal = CONVERT(nvarchar(10), M.RegIndex)
    LEFT OUTER JOIN dbo.vwBPRecMainAmtCalcInvoice I ON R.InvoiceRecID = I.RecID
WHERE R.Status <> 'Cancelled';
GO
CREATE PROCEDURE dbo.spEvt_ParticipantListing_GrpReport @GroupID int, @LoginID int AS
BEGIN
    SET NOCOUNT ON;
    SELECT GrpIndex, RegID, RegIndex, DisplayName, Sex, Mobile, Email, IndexCategory, TotalFee, PaidUp, BalanceDue
    FROM dbo.vwEvtParticipantGroups WHERE EventGID = @GroupID ORDER BY RegID, GrpIndex, RegIndex;
END
GO
CREATE PROCEDURE dbo.spEvt_ParticipantListing_GrpReportPaid @GroupID int, @LoginID int AS
BEGIN
    SET NOCOUNT ON;
    SELECT GrpIndex, RegID, RegIndex, DisplayName, Sex, Mobile, Email, IndexCategory, TotalFee, PaidUp, BalanceDue
    FROM dbo.vwEvtParticipantGroups WHERE EventGID = @GroupID AND BalanceDue <= 0 ORDER BY RegID, GrpIndex, RegIndex;
END
GO
CREATE PROCEDURE dbo.spEvt_ParticipantListing_GrpReportUnpaid @GroupID int, @LoginID int AS
BEGIN
    SET NOCOUNT ON;
    SELECT GrpIndex, RegID, RegIndex, DisplayName, Sex, Mobile, Email, IndexCategory, TotalFee, PaidUp, BalanceDue
    FROM dbo.vwEvtParticipantGroups WHERE EventGID = @GroupID AND (BalanceDue > 0 OR BalanceDue IS NULL) ORDER BY RegID, GrpIndex, RegIndex;
END
GO
-- Records a receipt of Amount against an open invoice.
CREATE PROCEDURE dbo.spBP_CreateReceipt_InvoiceID @InvoiceRecID nvarchar(30), @Amount money, @PayType nvarchar(50), @Bank nvarchar(100), @ChequeNo nvarchar(50),
    @Title nvarchar(500), @ReceiptNo nvarchar(50), @LoginID int, @Status nvarchar(20), @ReceiptRecID nvarchar(30) OUTPUT, @RetMsg nvarchar(200) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    SET @ReceiptRecID = '';
    IF NOT EXISTS (SELECT 1 FROM dbo.tblBPRecMain WHERE RecID = @InvoiceRecID AND RecType = 'I' AND Status <> 'Cancelled')
    BEGIN
        SET @RetMsg = 'There is no open invoice ' + @InvoiceRecID + '.';
        RETURN;
    END
    IF @Amount <= 0
    BEGIN
        SET @RetMsg = 'The amount received must be more than 0.';
        RETURN;
    END
    SET @ReceiptRecID = 'RCP' + CONVERT(nvarchar(20), (SELECT COUNT(*) + 1 FROM dbo.tblBPRecMain WHERE RecType = 'R')) + '-' + @InvoiceRecID;
    INSERT INTO dbo.tblBPRecMain (RecID, RecType, RecTitle, Status, Amount, InvoiceRecID, PayType, Bank, ChequeNo, ReceiptNo, RecDate, CreatedBy)
    VALUES (@ReceiptRecID, 'R', @Title, @Status, @Amount, @InvoiceRecID, @PayType, @Bank, @ChequeNo, @ReceiptNo, GETDATE(), @LoginID);
    SET @RetMsg = '';
END
GO
-- Checks out a paid invoice as a draft credit note (TempID) whose items the caller describes.
CREATE PROCEDURE dbo.spBP__CheckOutAndConvert_Direct @InvoiceRecID nvarchar(30), @LoginID int, @Template nvarchar(100), @RecType nvarchar(10), @Direct int,
    @TempID integer OUTPUT, @ReturnMsg nvarchar(max) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    SET @TempID = 0;
    IF NOT EXISTS (SELECT 1 FROM dbo.tblBPRecMain WHERE RecID = @InvoiceRecID AND RecType = 'I' AND Status <> 'Cancelled')
    BEGIN
        SET @ReturnMsg = 'There is no open invoice ' + @InvoiceRecID + '.';
        RETURN;
    END
    INSERT INTO dbo.tblBPTempRec (SourceRecID, RecType, CreatedBy) VALUES (@InvoiceRecID, @RecType, @LoginID);
    SET @TempID = SCOPE_IDENTITY();
    INSERT INTO dbo.tblBPTempRecItems (TempID, Description, Amount) SELECT @TempID, RecTitle, Amount FROM dbo.tblBPRecMain WHERE RecID = @InvoiceRecID;
    SET @ReturnMsg = '';
END
GO
-- Checks in a draft credit note: it credits its invoice, which is then cancelled.
CREATE PROCEDURE dbo.spBP_CheckInRec @TempID int, @LoginID int, @RecID nvarchar(30) OUTPUT, @ReturnMsg nvarchar(max) OUTPUT AS
BEGIN
    SET NOCOUNT ON;
    DECLARE @InvoiceRecID nvarchar(30);
    SELECT @InvoiceRecID = SourceRecID FROM dbo.tblBPTempRec WHERE TempID = @TempID;
    IF @InvoiceRecID IS NULL
    BEGIN
        SET @ReturnMsg = 'There is no checked-out record ' + CONVERT(nvarchar(20), @TempID) + '.';
        RETURN;
    END
    SET @RecID = 'CN' + CONVERT(nvarchar(20), @TempID);
    INSERT INTO dbo.tblBPRecMain (RecID, RecType, RecTitle, Status, Amount, InvoiceRecID, RecDate, CreatedBy)
    SELECT @RecID, 'C', MAX(Description), 'Issued', SUM(Amount), @InvoiceRecID, GETDATE(), @LoginID FROM dbo.tblBPTempRecItems WHERE TempID = @TempID;
    UPDATE dbo.tblBPRecMain SET Status = 'Cancelled' WHERE RecID = @InvoiceRecID;
    DELETE FROM dbo.tblBPTempRecItems WHERE TempID = @TempID;
    DELETE FROM dbo.tblBPTempRec WHERE TempID = @TempID;
    SET @ReturnMsg = '';
END
GO
