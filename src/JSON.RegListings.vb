' These handlers read fields from a dynamic Data request object, build SQL text by joining those
' values through SQLQuotes or NZInt, run it with ExecSQLDR or ExecSQLNonQuery, and answer with
' SendJSON or SendJSON_Dynamic. The three listing methods each fill a DataTable, wrap it in
' JSONRetTbl under the Tbl property of an ExpandoObject, and send it with Success and an empty
' message. The main registration listing also adds an encrypted RegID column to every row.
' Cancellation is keyed by an invoice record ID. A paid invoice goes through
' check-out-and-convert, a temp item update and a check-in before its registrations are cancelled,
' while an unpaid one has its invoice and registrations marked Cancelled directly, and each
' failing step answers with its own result code.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel

Imports System.Dynamic
Imports Newtonsoft.Json
Imports BizCubeMain.modMainTblCols
Imports IGWebAppSecure.Main


Partial Public Class JSON
    Implements System.Web.IHttpHandler, System.Web.SessionState.IReadOnlySessionState


    ''' <summary>
    ''' Finds registrations with status Received whose SearchTxt matches the primary person's name
    ''' or phone as a substring, or the RegID, EntityKey or Email exactly. Joining only RegIndex=1
    ''' gives one row per registration, while TotalPax counts all of its index rows. The inner join
    ''' to tblBPRecMain drops registrations whose InvoiceRecID has no record there. The left join
    ''' leaves TotalFee, PaidUp and BalanceDue null when the invoice view has no row. Data must
    ''' carry SearchTxt in both branches.
    ''' </summary>
    Private Sub GetMainRegListing(Data)
        Dim tblR1 As DataTable = Nothing

        ' When EGID is given, results are limited to that event; otherwise the same search spans
        ' every event.
        If HasProperty(Data, "EGID") Then
            ' Example: SearchTxt "98" matches names and phones containing 98, RegID 98, or an
            ' EntityKey or Email exactly equal to "98".
            ExecSQLDR("SELECT R.RegID, R.RegDate, R.Status, R.RegCategory, M.DisplayName, M.Mobile, M.Tel, M.Email, " & _
                      "(SELECT FieldVal FROM tblEvtRegIndexAll WHERE RegID=R.RegID AND FieldName = 'Remarks') AS Remarks, " & _
                      "(SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID=R.RegID) AS TotalPax, R.InvoiceRecID, Inv.Main_PhaseGrandTotal AS TotalFee, Inv.PaidUpAmount AS PaidUp, Inv.Remainder AS BalanceDue, R.AdminRemarks, BPM.RecTitle " & _
                      "FROM tblEvtRegistration R " & _
                      "INNER JOIN tblEvtRegIndexMain M ON R.RegID=M.RegID AND M.RegIndex=1 " & _
                      "LEFT OUTER JOIN vwBPRecMainAmtCalcInvoice Inv ON R.InvoiceRecID=Inv.RecID " & _
                      "INNER JOIN tblBPRecMain BPM ON R.InvoiceRecID = BPM.RecID " & _
                      "WHERE R.EventGID=" & SQLQuotes(Data.EGID, DBType.DBNumeric) & " " & _
                      "AND (M.DisplayName LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN) & " OR " & _
                      "R.RegID = " & SQLQuotes(Data.SearchTxt, DBType.DBNumeric) & " OR " & _
                      "M.EntityKey = " & SQLQuotes(Data.SearchTxt, DBType.DBStringN) & " OR " & _
                      "Tel LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN) & " OR " & _
                      "Email = " & SQLQuotes(Data.SearchTxt, DBType.DBStringN) & ") " & _
                      "AND R.Status IN ('Received')", tblR1)
            ' The logged text repeats the executed query, so any change to the query must be made
            ' in both places to keep the log accurate.
            ModuleLog("SELECT R.RegID, R.RegDate, R.Status, R.RegCategory, M.DisplayName, M.Mobile, M.Tel, M.Email, " & _
                      "(SELECT FieldVal FROM tblEvtRegIndexAll WHERE RegID=R.RegID AND FieldName = 'Remarks') AS Remarks, " & _
                      "(SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID=R.RegID) AS TotalPax, R.InvoiceRecID, Inv.Main_PhaseGrandTotal AS TotalFee, Inv.PaidUpAmount AS PaidUp, Inv.Remainder AS BalanceDue, R.AdminRemarks, BPM.RecTitle " & _
                      "FROM tblEvtRegistration R " & _
                      "INNER JOIN tblEvtRegIndexMain M ON R.RegID=M.RegID AND M.RegIndex=1 " & _
                      "LEFT OUTER JOIN vwBPRecMainAmtCalcInvoice Inv ON R.InvoiceRecID=Inv.RecID " & _
                      "INNER JOIN tblBPRecMain BPM ON R.InvoiceRecID = BPM.RecID " & _
                      "WHERE R.EventGID=" & SQLQuotes(Data.EGID, DBType.DBNumeric) & " " & _
                      "AND (M.DisplayName LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN) & " OR " & _
                      "R.RegID = " & SQLQuotes(Data.SearchTxt, DBType.DBNumeric) & " OR " & _
                      "M.EntityKey = " & SQLQuotes(Data.SearchTxt, DBType.DBStringN) & " OR " & _
                      "Tel LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN) & " OR " & _
                      "Email = " & SQLQuotes(Data.SearchTxt, DBType.DBStringN) & ") " & _
                      "AND R.Status IN ('Received')")
        Else
            ' Same query as the EGID branch minus the EventGID condition, so the two branches must
            ' be edited together.
            ExecSQLDR("SELECT R.RegID, R.RegDate, R.Status, R.RegCategory, M.DisplayName, M.Mobile, M.Tel, M.Email, " & _
                      "(SELECT FieldVal FROM tblEvtRegIndexAll WHERE RegID=R.RegID AND FieldName = 'Remarks') AS Remarks, " & _
                      "(SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID=R.RegID) AS TotalPax, R.InvoiceRecID, Inv.Main_PhaseGrandTotal AS TotalFee, Inv.PaidUpAmount AS PaidUp, Inv.Remainder AS BalanceDue, R.AdminRemarks, BPM.RecTitle " &
                      "FROM tblEvtRegistration R " & _
                      "INNER JOIN tblEvtRegIndexMain M ON R.RegID=M.RegID AND M.RegIndex=1 " & _
                      "LEFT OUTER JOIN vwBPRecMainAmtCalcInvoice Inv ON R.InvoiceRecID=Inv.RecID " & _
                      "INNER JOIN tblBPRecMain BPM ON R.InvoiceRecID = BPM.RecID " & _
                      "WHERE (M.DisplayName LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN) & " OR " & _
                      "R.RegID = " & SQLQuotes(Data.SearchTxt, DBType.DBNumeric) & " OR " & _
                      "M.EntityKey = " & SQLQuotes(Data.SearchTxt, DBType.DBStringN) & " OR " & _
                      "Tel LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN) & " OR " & _
                      "Email = " & SQLQuotes(Data.SearchTxt, DBType.DBStringN) & ") " & _
                      "AND R.Status IN ('Received')", tblR1)
            ModuleLog("SELECT R.RegID, R.RegDate, R.Status, R.RegCategory, M.DisplayName, M.Mobile, M.Tel, M.Email, " & _
                      "(SELECT FieldVal FROM tblEvtRegIndexAll WHERE RegID=R.RegID AND FieldName = 'Remarks') AS Remarks, " & _
                      "(SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID=R.RegID) AS TotalPax, R.InvoiceRecID, Inv.Main_PhaseGrandTotal AS TotalFee, Inv.PaidUpAmount AS PaidUp, Inv.Remainder AS BalanceDue, R.AdminRemarks, BPM.RecTitle " &
                      "FROM tblEvtRegistration R " & _
                      "INNER JOIN tblEvtRegIndexMain M ON R.RegID=M.RegID AND M.RegIndex=1 " & _
                      "LEFT OUTER JOIN vwBPRecMainAmtCalcInvoice Inv ON R.InvoiceRecID=Inv.RecID " & _
                      "INNER JOIN tblBPRecMain BPM ON R.InvoiceRecID = BPM.RecID " & _
                      "WHERE (M.DisplayName LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN) & " OR " & _
                      "R.RegID = " & SQLQuotes(Data.SearchTxt, DBType.DBNumeric) & " OR " & _
                      "M.EntityKey = " & SQLQuotes(Data.SearchTxt, DBType.DBStringN) & " OR " & _
                      "Tel LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN) & " OR " & _
                      "Email = " & SQLQuotes(Data.SearchTxt, DBType.DBStringN) & ") " & _
                      "AND R.Status IN ('Received')")
        End If

        ' The column is added after the query fills the table so that every returned row can carry
        ' the URL-safe encrypted form of its RegID.
        tblR1.Columns.Add("EncryptID", Type.GetType("System.String"))
        ' The key is built from the request's application path, so anything decrypting EncryptID
        ' must derive the same "EVT" plus path key.
        Dim EncKey As String = "EVT" & GetReqAppPath
        For Each R As DataRow In tblR1.Rows
            R("EncryptID") = cTripleDES_Simple.SimpleEncrypt_URLSafe(NZStr(R("RegID"), ""), EncKey, Nothing)
        Next

        ' The Tbl property on an ExpandoObject is the response shape shared by all three listings
        ' in this class.
        Dim objExpando As Object = New ExpandoObject()
        objExpando.Tbl = New JSONRetTbl(tblR1)
        SendJSON_Dynamic(ResultCodes.Success, "", objExpando)
    End Sub


    ''' <summary>
    ''' The selected columns come from the grid configuration named "EVT.ApplicantListing", so the
    ''' output shape follows that setting. Rows come from tfEvt_GetParticipantList for the EGID,
    ''' which is passed as a string. Sorting by RegID and then RegIndex keeps each registration's
    ''' participants together in index order.
    ''' </summary>
    Private Sub GetParticipantListing(Data)
        Dim SQL As String = String.Empty

        Dim tblR1 As DataTable = Nothing

        Dim ColNames As String = String.Empty
        ColNames = GetModuleSlickGridColNames("EVT.ApplicantListing")
        SQL = "SELECT " & ColNames & " FROM dbo.tfEvt_GetParticipantList(" & SQLQuotes(Data.EGID, DBType.DBStringN) & ")"

        ' SearchTxt goes through NZInt with a fallback of 0, so quick search here is always an
        ' integer match on RegID rather than a text match.
        If HasProperty(Data, "SearchTxt") Then 'Quick Search
            SQL &= " WHERE RegID = " & NZInt(Data.SearchTxt, 0)
        End If
        SQL &= " ORDER BY RegID, RegIndex;"

        ' The statement is logged before it runs, so the log holds it even if execution fails.
        ModuleLog("EvtParticipantListing sql: " & SQL)
        ExecSQLDR(SQL, tblR1)

        Dim objExpando As Object = New ExpandoObject()
        objExpando.Tbl = New JSONRetTbl(tblR1)
        SendJSON_Dynamic(ResultCodes.Success, "", objExpando)
    End Sub


    ''' <summary>
    ''' Columns come from the "EVT.RegListing" grid configuration. EGID, Status and PayStats are all
    ''' passed to tfEvt_GetMainRegList as strings, so Data must supply all three. Sorting by RegID
    ''' descending puts the newest registrations first.
    ''' </summary>
    Private Sub GetEvtRegListing(Data)
        Dim SQL As String = String.Empty

        Dim tblR1 As DataTable = Nothing

        Dim ColNames As String = String.Empty
        ColNames = GetModuleSlickGridColNames("EVT.RegListing")
        SQL = "SELECT " & ColNames & " FROM dbo.tfEvt_GetMainRegList(" & SQLQuotes(Data.EGID, DBType.DBStringN) & ", " & SQLQuotes(Data.Status, DBType.DBStringN) & ", " & SQLQuotes(Data.PayStats, DBType.DBStringN) & ") "

        ' Unlike the participant listing, quick search here is a substring match on PayDetails
        ' only.
        If HasProperty(Data, "SearchTxt") Then 'Quick Search
            SQL &= " WHERE PayDetails LIKE " & SQLQuotes("%" & Data.SearchTxt & "%", DBType.DBStringN)
        End If
        SQL &= " ORDER BY RegID DESC"

        ModuleLog("EvtRegListing sql: " & SQL)
        ExecSQLDR(SQL, tblR1)

        Dim objExpando As Object = New ExpandoObject()
        objExpando.Tbl = New JSONRetTbl(tblR1)
        SendJSON_Dynamic(ResultCodes.Success, "", objExpando)
    End Sub
    ''' <summary>
    ''' Data.InvoiceID picks the invoice and Data.Reason supplies the cancellation text. The branch
    ''' depends on whether anything has been paid against the invoice.
    ''' </summary>
    Private Sub CancelRegistration(Data)
        Dim InvRecID As String = NZStr(Data.InvoiceID, "")

        Dim tblR1, tblR2 As DataTable
        tblR1 = Nothing
        tblR2 = Nothing

        ' Only a paid amount above 0 takes the check-out-and-convert route; anything else cancels
        ' directly.
        Dim TotalPaidUp As Double = 0
        TotalPaidUp = NZDbl(ExecSQLScalar("SELECT PaidUpAmount FROM vwBPRecMainAmtCalcInvoice WHERE RecID = " & SQLQuotes(InvRecID, DBType.DBStringN)), 0)

        If TotalPaidUp > 0 Then

            Dim session_returnmsg As String = String.Empty
            Dim i As Integer = 0
            session_returnmsg = String.Empty
            ' The procedure receives the invoice ID, the current login ID, template
            ' 'Tmpl:DefaultCI', type 'CI' and the flag 1. It returns TempID and ReturnMsg through
            ' a single trailing SELECT, and an empty ReturnMsg is read as success.
            ModuleLog("DECLARE @TempID integer, @ReturnMsg nvarchar(MAX); EXEC spBP__CheckOutAndConvert_Direct " & SQLQuotes(InvRecID, DBType.DBStringN) & ", " & GetCurrentLoginID() & ", 'Tmpl:DefaultCI', 'CI', 1, @TempID OUTPUT, @ReturnMsg OUTPUT; SELECT @TempID AS TempID, @ReturnMsg AS ReturnMsg;")
            ExecSQLDR("DECLARE @TempID integer, @ReturnMsg nvarchar(MAX); EXEC spBP__CheckOutAndConvert_Direct " & SQLQuotes(InvRecID, DBType.DBStringN) & ", " & GetCurrentLoginID() & ", 'Tmpl:DefaultCI', 'CI', 1, @TempID OUTPUT, @ReturnMsg OUTPUT; SELECT @TempID AS TempID, @ReturnMsg AS ReturnMsg;", tblR1)
            ' Row 0 is read directly because the trailing SELECT of output variables yields one
            ' row.
            session_returnmsg = NZStr(tblR1.Rows(0).Item("ReturnMsg"), "")
            i = NZInt(tblR1.Rows(0).Item("TempID"), 0)
            If String.IsNullOrEmpty(session_returnmsg) Then
                ' The Reason becomes the Description of the temp record's items. The update must
                ' touch at least one row before check-in is attempted, otherwise the handler
                ' answers CantUpdateBRT.
                ModuleLog("UPDATE tblBPTempRecItems SET Description = " & SQLQuotes(Data.Reason, DBType.DBStringN) & " WHERE TempID = " & NZInt(i, 0), SeverityLvl.ErrorNotify)
                If ExecSQLNonQuery("UPDATE tblBPTempRecItems SET Description = " & SQLQuotes(Data.Reason, DBType.DBStringN) & " WHERE TempID = " & NZInt(i, 0)) > 0 Then
                    ' The temp record i is checked in. As with the conversion, an empty ReturnMsg
                    ' from the procedure means success.
                    ExecSQLDR("DECLARE @RecID nvarchar(30), @ReturnMsg nvarchar(MAX); EXEC spBP_CheckInRec " & NZInt(i, 0) & ", " & GetCurrentLoginID() & ", @RecID OUTPUT, @ReturnMsg OUTPUT; SELECT @RecID AS RecID, @ReturnMsg AS ReturnMsg;", tblR2)
                    ModuleLog(tblR2.Rows(0).Item("ReturnMsg"))
                    session_returnmsg = NZStr(tblR2.Rows(0).Item("ReturnMsg"), "")
                    If String.IsNullOrEmpty(session_returnmsg) Then
                        ' The registrations are cancelled only after a successful check-in, and
                        ' every registration sharing this InvoiceRecID is cancelled together.
                        ExecSQLNonQuery("UPDATE tblEvtRegistration SET Status = 'Cancelled', AdminRemarks = " & SQLQuotes(Data.Reason, DBType.DBStringN) & " WHERE InvoiceRecID = " & SQLQuotes(InvRecID, DBType.DBStringN))
                        SendJSON(ResultCodes.Success)
                    Else
                        SendJSON(ResultCodes.CantCheckInCI, "An error has occurred while trying to check in CI. Please contact the administrator for support.")
                    End If
                Else
                    SendJSON(ResultCodes.CantUpdateBRT, "An error has occurred while trying to update BPTempRecItems. Please contact the administrator for support.")
                End If
            Else
                SendJSON(ResultCodes.CantCheckOutAndConvert, "An error has occurred while trying to check out and convert invoice. Please contact the administrator for support.")
            End If
        Else

            ' On the unpaid route the invoice record itself is cancelled first, and the
            ' registrations are updated only if that touched a row. For example, an InvoiceID with
            ' no tblBPRecMain row updates 0 rows and answers CantUpdateBP, leaving the
            ' registrations unchanged.
            If ExecSQLNonQuery("UPDATE tblBPRecMain SET Status = 'Cancelled' WHERE RecID = " & SQLQuotes(InvRecID, DBType.DBStringN)) > 0 Then
                ' The registration update must also affect at least one row for Success to be
                ' sent.
                If ExecSQLNonQuery("UPDATE tblEvtRegistration SET Status = 'Cancelled', AdminRemarks = " & SQLQuotes(Data.Reason, DBType.DBStringN) & " WHERE InvoiceRecID = " & SQLQuotes(InvRecID, DBType.DBStringN)) > 0 Then
                    SendJSON(ResultCodes.Success)
                Else
                    SendJSON(ResultCodes.CantUpdateStatus, "An error has occurred while trying to update the status of the registration. Please contact the administrator for support.")
                End If
            Else
                SendJSON(ResultCodes.CantUpdateBP, "An error has occurred while trying to update the status of the BP. Please contact the administrator for support.")
            End If
        End If
    End Sub

End Class
