Imports System.Web.Mail
Imports iKnowledgeBase
Imports IGWebAppSecure
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.Script.Serialization 'Required to reference the Serialize/Deserialize (JavaScriptSerializer) classes
Imports System.Web.Caching
Imports System.Web.UI.WebControls
Imports iControls
Imports iEventAttendance.modJSON
Imports System.Web.UI
Imports System.Security.Cryptography
Imports Telerik.Web.UI
Imports iControls.BoundDataTable
Imports JsonFx.Json
Imports BizCubeMain
Imports System.Math
Imports System.Drawing


Partial Public Class JSON
    Implements System.Web.IHttpHandler, IReadOnlySessionState

    ''' <summary>
    ''' Handles the JSON requests for events: registering, pricing and listing options, recording a
    ''' payment receipt, logging a confirmation email and returning an event's setup. Every path of
    ''' each method ends in one SendJSON or SendJSON_Dynamic reply. RegEvent and
    ''' GetEventOptionPricing both start with ParseBaseRegData, which fills the event id, totals,
    ''' message and code by reference and returns the stored registration id, or a value ≤ 0 on
    ''' failure. RegEvent then runs the event type's handler procedure and records the outcome
    ''' through _UpdateRegStatus.
    ''' </summary>
    Private Sub RegEvent(ByVal SubmittedJSON As String, ByVal Data As Object)
        Dim tmpEGID As Integer = -1
        Dim tmpPayment As Decimal
        Dim tmpRetReg As Integer
        Dim tmpEncRID As String
        Dim tmpResultMsg As String
        Dim tmpRegDate As Date = Now()
        Dim tmpRegMethod As String = ""
        Dim tmpBfrPromoAmt As Decimal = 0.0
        Dim tmpPromoCode As String = ""
        Dim tmpDispMsg As String = ""
        Dim tmpResultCode As Integer = 0

        '==================================================
        'NOTE: This is the base method that the site will call for all event registrations

        tmpRetReg = ParseBaseRegData(SubmittedJSON, Data, False, tmpEGID, tmpRegDate, tmpRegMethod, tmpPayment, tmpPromoCode, tmpBfrPromoAmt, tmpDispMsg, tmpResultCode)
        ' A non-positive id means the submission was rejected. The reply code is offset by 10000,
        ' so a result code of 3 is sent as 10003 along with the display message.
        If tmpRetReg <= 0 Then
            SendJSON(10000 + tmpResultCode, tmpDispMsg, "", False, True)
            Exit Sub
        End If

        Dim rsSQL As String
        ' The event's type selects the template whose SignupProcSP handles signups. ISNULL turns a
        ' NULL into "", and a missing event row makes ExecSQLScalar return Nothing, which NZStr
        ' also turns into "". Both cases fall to the no-handler branch.
        rsSQL = "SELECT ISNULL(T.SignupProcSP,'') FROM tblEvtSetup S INNER JOIN tblEvtSetupTemplates T ON S.EventType=T.EventType WHERE S.EventGID=" & tmpEGID

        Dim tmpProcSP As String
        tmpProcSP = NZStr(ExecSQLScalar(rsSQL, 240, False, ""), "")

        If Len(tmpProcSP) > 0 Then
            Dim IPP As String
            IPP = "EVT" & Main.GetReqAppPath()
            ' Date.MinValue gives the token a tick prefix of 0, so it never expires.
            ' SimpleDecrypt_URLSafe can read it back only with the same "EVT" & path key and the
            ' site's EncryptionKey.
            tmpEncRID = cTripleDES_Simple.SimpleEncrypt_URLSafe(CStr(tmpRetReg), IPP, Date.MinValue)

            HttpContext.Current.Session("EvtEncRID") = tmpEncRID
            ' SanitizeField keeps only letters, digits, _ and spaces, at most 150 characters, in
            ' brackets. The procedure gets the login id, the registration id and the encrypted id,
            ' then three OUTPUT values that the final SELECT returns as one row.
            rsSQL = "DECLARE @Success BIT,@ResultMsg nvarchar(MAX),@RedirectURL nvarchar(MAX); EXEC [dbo]." & SanitizeField(tmpProcSP, 150, True) & " " & Main.GetCurrentLoginID() & "," & NZInt(tmpRetReg, 0) & "," & SQLQuotes(tmpEncRID, DBType.DBStringN) & ",@Success OUTPUT,@ResultMsg OUTPUT,@RedirectURL OUTPUT; SELECT @Success AS Success, @ResultMsg AS ResultMsg, @RedirectURL AS RedirectURL;"

            ModuleLog("RegEvent SQL: " & rsSQL, SeverityLvl.DebugInfo, False, False)

            Dim rsData As DataTable = Nothing
            ' ExecSQLDR returns the row count, or -1 on a SQL error. Any count above 0 means the
            ' closing SELECT ran and row 0 holds the outputs.
            If ExecSQLDR(rsSQL, rsData, 240, False, "") > 0 Then 'call the handler SP
                tmpResultMsg = NZStr(rsData.Rows(0)("ResultMsg"), "")
                ModuleLog("ResultMsg: " & tmpResultMsg & " | Success : " & NZStr(rsData.Rows(0)("Success"), ""), SeverityLvl.DebugInfo, False, False)
                ' A NULL Success becomes 0 and takes the error branch. In either branch,
                ' RedirectURL from the procedure is passed on to the client.
                If NZInt(rsData.Rows(0)("Success"), 0) <> 0 Then
                    _UpdateRegStatus(tmpRetReg, "Received", tmpResultMsg)
                    SendJSON(ResultCodes.Success, tmpResultMsg, NZStr(rsData.Rows(0)("RedirectURL"), ""), False, True)
                Else
                    _UpdateRegStatus(tmpRetReg, "Error", tmpResultMsg)
                    SendJSON(ResultCodes.ExceptionError, tmpResultMsg, NZStr(rsData.Rows(0)("RedirectURL"), ""), False, True)
                End If
            Else
                _UpdateRegStatus(tmpRetReg, "Error", "Unexpected error on registration")
                SendJSON(ResultCodes.UnexpectedError, "Unexpected error on registration - please check with support.", "", False, True)
            End If
        Else
            ' The registration row is already stored by this point, so it is marked Error rather
            ' than left without a status.
            _UpdateRegStatus(tmpRetReg, "Error", "No handler SP for registration (SignupProcSP)")
            SendJSON(ResultCodes.CannotLocateHandlerSP, "Unexpected error on registration - please check with support.", "", False, True)
        End If

        Exit Sub
    End Sub
    ''' <summary>
    ''' Sets Status and ResultMsg on one tblEvtRegistration row. The affected-row count is not
    ''' checked; SQL errors are only logged by ExecSQLNonQuery.
    ''' </summary>
    Private Sub _UpdateRegStatus(ByVal RegID As Integer, ByVal Status As String, ByVal ResultMsg As String)
        Dim rsSQL As String
        rsSQL = "UPDATE tblEvtRegistration SET Status=" & SQLQuotes(Status, DBType.DBStringN) & ", ResultMsg=" & SQLQuotes(ResultMsg, DBType.DBStringN) & " WHERE RegID=" & RegID
        ExecSQLNonQuery(rsSQL, 240, False, "")
    End Sub
    ''' <summary>
    ''' RowPricing is tested first, so it wins when both flags are True. With neither flag set, the
    ''' reply carries only the total as text.
    ''' </summary>
    Private Sub GetEventOptionPricing(ByVal SubmittedJSON As String, ByVal Data As Object, ByVal RowPricing As Boolean, ByVal DetailedBreakdown As Boolean)
        Dim tmpEGID As Integer = -1
        Dim tmpPayment As Decimal
        Dim tmpRetReg As Integer
        Dim tmpResultMsg As String = ""
        Dim tmpRegDate As Date = Now()
        Dim tmpRegMethod As String = ""
        Dim tmpBfrPromoAmt As Decimal = 0.0
        Dim tmpDispMsg As String = ""
        Dim tmpResultCode As Integer = 0

        '==================================================

        tmpPayment = 0.0
        ' True makes the stored registration temporary. The id returned here is the TempRegID used
        ' by the queries below.
        tmpRetReg = ParseBaseRegData(SubmittedJSON, Data, True, tmpEGID, tmpRegDate, tmpRegMethod, tmpPayment, tmpResultMsg, tmpBfrPromoAmt, tmpDispMsg, tmpResultCode)
        If tmpRetReg <= 0 Then
            SendJSON(10000 + tmpResultCode, tmpDispMsg, "", False, True)
            Exit Sub
        End If
        'NOTE: At this point we have stored the temporary registration and options

        If RowPricing Then
            'Returns new total price for each REGINDEX row (once promo code has been applied)
            Dim rsData As DataTable = Nothing
            Dim rsSQL As String
            ' Sums the non-NULL RegAmt values per RegIndex. For example, lines of 100 and 20 on
            ' RegIndex 1 give RowTotal 120.
            rsSQL = "SELECT R.RegIndex, SUM(R.RegAmt) AS RowTotal FROM tblEvtTempRegIndexAll R INNER JOIN tblEvtTempRegistration G ON R.TempRegID=G.TempRegID LEFT OUTER JOIN tblEvtSetupOptions S ON R.FieldName=S.FieldName AND R.FieldVal=S.FieldVal AND G.EventGID=S.EventGID WHERE R.TempRegID=" & tmpRetReg & " AND R.RegAmt IS NOT NULL GROUP BY R.RegIndex ORDER BY R.RegIndex;"
            ExecSQLDR(rsSQL, rsData, 240, False, "")

            Dim objRet As Object = New Dynamic.ExpandoObject()
            ' Both totals come from ParseBaseRegData. For example, 200 before and 180 after a
            ' promo code lets the client show the 20 discount.
            objRet.BeforePromoTotalAmt = tmpBfrPromoAmt
            objRet.RegTotalAmt = tmpPayment
            objRet.Tbl = New JSONRetTbl(rsData, False, False)
            SendJSON_Dynamic(ResultCodes.Success, tmpResultMsg, objRet, False, True)
        ElseIf DetailedBreakdown Then
            'Returns price of breakdowns (not exact, but taking the main reg price and prorating it based on the breakdown (so that integrity of the main total is maintained)
            Dim rsData As DataTable = Nothing
            Dim rsSQL As String
            ' The LEFT JOIN keeps option lines with no setup row, whose Description and TagData
            ' come back NULL. Rows are ordered by the setup's DispOrder within each RegIndex.
            rsSQL = "SELECT R.RegIndex, R.FieldName, R.FieldVal, S.Description, S.TagData, R.RegAmt FROM tblEvtTempRegIndexAll R INNER JOIN tblEvtTempRegistration G ON R.TempRegID=G.TempRegID LEFT OUTER JOIN tblEvtSetupOptions S ON R.FieldName=S.FieldName AND R.FieldVal=S.FieldVal AND G.EventGID=S.EventGID WHERE R.TempRegID=" & tmpRetReg & " AND R.RegAmt IS NOT NULL ORDER BY R.RegIndex, S.DispOrder, R.FieldName;"
            ExecSQLDR(rsSQL, rsData, 240, False, "")

            Dim objRet As Object = New Dynamic.ExpandoObject()
            objRet.BeforePromoTotalAmt = tmpBfrPromoAmt
            objRet.RegTotalAmt = tmpPayment
            objRet.Tbl = New JSONRetTbl(rsData, False, False)
            SendJSON_Dynamic(ResultCodes.Success, tmpResultMsg, objRet, False, True)
        Else
            'Returns just the total price
            SendJSON(ResultCodes.Success, tmpResultMsg, CStr(tmpPayment), False, True)
        End If
        Exit Sub
    End Sub
    Private Sub GetEventOptions(ByVal Data As Object)
        ' An EGID that is missing, non-numeric or ≤ 0 is rejected before any SQL is built, because
        ' NZInt returns 0 for those.
        Dim tmpEGID As Integer = NZInt(Data.EGID, 0)
        Dim tmpFieldName As String = ""
        If tmpEGID <= 0 Then
            SendJSON(ResultCodes.MandatoryInformationMissing, "EGID (EventGID) is a mandatory field that needs to be specified (registration may not have been configured properly) - please check with support.", "", False, True)
            Exit Sub
        End If
        Dim tmpRegDate As Date
        ' RegDate is optional. A value that is absent or not a date falls back to the current
        ' time.
        If HasProperty(Data, "RegDate") Then
            tmpRegDate = NZDate(Data.RegDate, Now())
        Else
            tmpRegDate = Now()
        End If
        If HasProperty(Data, "FieldName") Then
            tmpFieldName = NZStr(Data.FieldName, "")
        End If

        Dim tmpSQL As String, retObj As Object
        ' fnEvt_GetRegistrationPeriod maps the date to a period, and the CASE picks the price
        ' column for it; period 2, for example, gives RegDate2Price. Any period other than 0–3
        ' yields a NULL RegAmt.
        tmpSQL = "DECLARE @RegPeriod smallint; SET @RegPeriod=dbo.fnEvt_GetRegistrationPeriod(" & tmpEGID & "," & SQLQuotes(tmpRegDate, DBType.DBDateTime) & "); SELECT FieldName,FieldVal,Description,TagData,CASE @RegPeriod WHEN 0 THEN RegOpenPrice WHEN 1 THEN RegDate1Price WHEN 2 THEN RegDate2Price WHEN 3 THEN RegDate3Price ELSE NULL END AS RegAmt FROM tblEvtSetupOptions WHERE EventGID=" & tmpEGID
        If Len(tmpFieldName) > 0 Then
            ' A name containing %, _ or a [ ] pair is treated as a LIKE pattern. So "Meal%"
            ' matches every field starting with Meal, and "T_Shirt" also matches "TxShirt".
            If InStr(tmpFieldName, "%") > 0 Or InStr(tmpFieldName, "_") > 0 Or (InStr(tmpFieldName, "[") > 0 And InStr(tmpFieldName, "]") > 0) Then
                tmpSQL = tmpSQL & " AND FieldName LIKE " & SQLQuotes(tmpFieldName, DBType.DBStringN)
            Else
                tmpSQL = tmpSQL & " AND FieldName=" & SQLQuotes(tmpFieldName, DBType.DBStringN)
            End If
        End If
        tmpSQL = tmpSQL & " ORDER BY DispOrder, FieldName, Description, FieldVal"

        Dim rsData As DataTable = Nothing
        ExecSQLDR(tmpSQL, rsData, 240, False, "")

        retObj = New Dynamic.ExpandoObject()
        retObj.Tbl = New JSONRetTbl(rsData, False, False)
        SendJSON_Dynamic(ResultCodes.Success, "", retObj, False, True)
    End Sub
    ''' <summary>
    ''' Creates a receipt against an invoice through spBP_CreateReceipt_InvoiceID. Missing inputs
    ''' become "" or 0 before the call.
    ''' </summary>
    Private Sub UpdateRegPayment(ByVal Data As Object)
        Dim rsSQL As String = String.Empty
        Dim tmpInvoiceID As String
        Dim tmpAmount As Double
        Dim tmpBank As String
        Dim tmpChequeNo As String
        Dim tmpReceiptNo As String
        Dim tmpPayType As String
        Dim tmpTitle As String

        tmpInvoiceID = NZStr(Data.InvoiceRecID, "")
        tmpAmount = NZDbl(Data.Amount, 0)
        tmpPayType = NZStr(Data.PayType, "")
        tmpTitle = NZStr(Data.Title, "")
        tmpBank = NZStr(Data.Bank, "")
        tmpChequeNo = NZStr(Data.ChequeNo, "")
        tmpReceiptNo = NZStr(Data.ReceiptNo, "")

        Dim rsData As DataTable = Nothing
        ' The arguments are positional: invoice, amount, pay type, bank, cheque no, title, receipt
        ' no, login id, then the status 'Received'. The two OUTPUT values are selected back as one
        ' row.
        rsSQL = "DECLARE @ReceiptRecID nvarchar(30), @RetMsg nvarchar(200); EXEC spBP_CreateReceipt_InvoiceID " & SQLQuotes(tmpInvoiceID, DBType.DBStringN) & ", " & tmpAmount & ", " & SQLQuotes(tmpPayType, DBType.DBStringN) & ", " & SQLQuotes(tmpBank, DBType.DBStringN) & ", " & SQLQuotes(tmpChequeNo, DBType.DBStringN) & "," & SQLQuotes(tmpTitle, DBType.DBStringN) & ", " & SQLQuotes(tmpReceiptNo, DBType.DBStringN) & ", " & Main.GetCurrentLoginID() & ", 'Received', @ReceiptRecID OUTPUT, @RetMsg OUTPUT; SELECT @ReceiptRecID AS ReceiptRecID, @RetMsg AS RetMsg; "

        ModuleLog("SQL for update reg payment is: " & rsSQL, SeverityLvl.DebugInfo, False, False)

        ExecSQLDR(rsSQL, rsData, 240, False, "")
        Dim RetObj As Object = New Dynamic.ExpandoObject()
        RetObj.Tbl = New JSONRetTbl(rsData, False, False)
        ' With no row (including a SQL error, where ExecSQLDR leaves an empty table) the reply
        ' reports failure. A non-empty ReceiptRecID means success; otherwise the procedure's
        ' RetMsg is sent.
        If rsData.Rows.Count = 0 Then
            SendJSON(ResultCodes.MandatoryInformationMissing, "Unable to create receipt for " & tmpInvoiceID, "", False, True)
        ElseIf Len(rsData.Rows(0)("ReceiptRecID")) > 0 Then
            SendJSON(ResultCodes.Success, "Receipt created for " & tmpInvoiceID, "", False, True)
        Else
            SendJSON(ResultCodes.MandatoryInformationMissing, CStr(rsData.Rows(0)("RetMsg")), "", False, True)
        End If
    End Sub
    ''' <summary>
    ''' Sends no mail itself. It writes an outgoing ('O'), pending ('P') Email contact record plus a
    ''' recipient row, and reports success when the recipient row gets an id.
    ''' </summary>
    Private Sub SendConfirmation(ByVal Data As Object)
        Dim tmpMainEmail As String, tmpFromAddress As String
        Dim tmpBCCAddress As String, tmpSubject As String
        Dim tmpAssignedCID As Integer, tmpToAddress As String
        Dim tmpURL As String

        tmpMainEmail = GetProperty(Data, "MainEmail", True)
        ' An empty result stops the request before anything is written, and the main email is the
        ' only required property.
        If Len(tmpMainEmail) = 0 Then
            SendJSON(ResultCodes.MandatoryInformationMissing, "Main email is required.", "", False, True)
            Exit Sub
        End If

        tmpFromAddress = GetProperty(Data, "FromAddress", True)
        tmpBCCAddress = GetProperty(Data, "BccAddress", True)
        tmpSubject = GetProperty(Data, "Subject", True)
        tmpURL = GetProperty(Data, "URL", True)
        tmpToAddress = tmpMainEmail & IIf(Len(tmpBCCAddress) > 0, "||" & tmpBCCAddress, "")
        tmpAssignedCID = Main.GetCurrentLoginID()
        ' Without a logged-in user (id ≤ 0), the record is attributed to contact 1.
        If tmpAssignedCID <= 0 Then
            tmpAssignedCID = 1
        End If

        'NOTE: Medium 'Email' is used for tracking with web based email systems
        Dim rsSQL As String
        ' If the first insert yields no identity, the batch RETURNs before the final SELECT. In
        ' that case ExecSQLScalar returns Nothing, and @RetMsg never reaches the caller.
        rsSQL = "DECLARE @RetMsg nvarchar(500), @ContactID integer, @ContactInfoID integer; INSERT INTO tblCtcContact (ContactPerson,TargetDate,FromAddress,[Subject],[Message],URL,Medium,RecCount,Direction,BCCAddress,OStatus,CreatedDate,ModifiedDate,LastContactedOn) VALUES (" & tmpAssignedCID & ",GETDATE()," & SQLQuotes(tmpFromAddress, DBType.DBStringN) & "," & SQLQuotes(tmpSubject, DBType.DBStringN) & ",''," & SQLQuotes(tmpURL, DBType.DBStringN) & ",'Email',1,'O','','P',GETDATE(),GETDATE(),GETDATE()); SELECT @ContactID=SCOPE_IDENTITY(); IF NOT ISNULL(@ContactID,0)>0 BEGIN SET @RetMsg='Could not create email record in tblCtcContact'; RETURN; END INSERT INTO tblCtcContactInfo (RoleID,ContactID,ContactDate,[Status],ContactedVia) VALUES (1,@ContactID,NULL,'P'," & SQLQuotes(tmpToAddress, DBType.DBStringN) & "); SELECT @ContactInfoID=SCOPE_IDENTITY(); SELECT @ContactInfoID;"
        ' Nothing, from a SQL error or the early RETURN, compares as not greater than 0 and gives
        ' the failure reply.
        If ExecSQLScalar(rsSQL, 240, False, "") > 0 Then
            SendJSON(ResultCodes.Success, "A confirmation email has been sent to " & tmpMainEmail & ".", "", False, True)
        Else
            SendJSON(ResultCodes.UnexpectedError, "Unable to send confirmation email - please check with support.", "", False, True)
        End If
    End Sub
    Private Sub GetEventSetup(ByVal Data As Object)
        If HasProperty(Data, "EGID") Then
            Dim rsData As DataTable = Nothing
            Dim rsSQL As String
            Dim RetObj As Object
            ' DBNumeric turns a non-numeric EGID into NULL. "EventGID = NULL" then matches
            ' nothing, so the reply is Success with an empty table.
            rsSQL = "SELECT EventGID, EventType, ProjectID, LongDesc, Duration, MoreDetailURL, CustomSignupURL, StartDate, EndDate, RegOpenDate, RegDate1, RegDate2, RegDate3, RegCloseDate, MaxSize FROM tblEvtSetup WHERE EventGID = " & SQLQuotes(Data.EGID, DBType.DBNumeric)
            ExecSQLDR(rsSQL, rsData, 240, False, "")
            RetObj = New Dynamic.ExpandoObject()
            RetObj.Tbl = New JSONRetTbl(rsData, False, False)
            SendJSON_Dynamic(ResultCodes.Success, "", RetObj, False, True)
        Else
            SendJSON(ResultCodes.MandatoryInformationMissing, "Event ID is required.", "", False, True)
        End If
    End Sub
End Class
