Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols

Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Security
Imports System.Web.Profile

Imports Telerik.Web.UI
Imports Telerik.Web.UI.Widgets

Imports iEventAttendance.modSystem

Imports iControls.modControls
Imports iControls.iForm
Imports iControls.iField
Imports iControls.iFormDev

Partial Public Class JSON
    Implements System.Web.IHttpHandler, System.Web.SessionState.IReadOnlySessionState

    ''' <summary>
    ''' Entry point for every AJAX call to this handler: it parses the posted JSON once, then runs
    ''' exactly one branch chosen by the Action parameter; each branch builds its own SQL, queries
    ''' or updates the database and writes its own JSON reply through modJSON. The class also
    ''' implements IReadOnlySessionState, so session data can be read here but not changed.
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        ' Unstructured error handling: any runtime error in any branch jumps to ERR_HANDLER at the
        ' end. That includes reading Rows(0) of an empty table or reading a JSON member the
        ' payload lacks. The error is logged and a generic reply is sent.
        On Error GoTo ERR_HANDLER
        ' oJSON is the late-bound parsed payload used by every branch, dt receives query results
        ' through ExecSQLDR, and Params keeps the raw JSON text. Registration branches store
        ' Params verbatim, and some helper calls receive it.
        Dim oJSON As Object = Nothing, dt As DataTable = Nothing, ResultMsg As String = "", SQL As String = "", RetVal As String = "", Params As String = ""

        ' oJSON starts as Nothing and is never assigned again in this method, so the branches
        ' below depend on this call to fill it. When the call returns False the request ends here
        ' and no branch runs.
        If Not modJSON.PreprocessWebPart(context, oJSON, True) Then Exit Sub
        ' The payload is normally the "data" form field. When that field is absent, the body is
        ' re-parsed by the cross-domain helper and its "data" item is used instead, so both paths
        ' leave the same raw JSON text in Params.
        If context.Request.Form("data") Is Nothing Then
            Params = modJSON.GetPOSTParams_IECrossDomain_BugFix(context.Request).Item("data")
        Else
            Params = context.Request.Form("data")
        End If

        Dim SuccessfulReg As Integer = 0

        ResultMsg = String.Empty
        RetVal = String.Empty
        SuccessfulReg = 0
        dt = Nothing

        ' HttpRequest.Params merges query string, form, cookies and server variables, so Action
        ' may come from any of them. An Action value matching no Case falls through the Select and
        ' the request ends without any reply.
        Select Case context.Request.Params("Action")

            Case "FinCenter"
                SQL = String.Empty
                ' Lists each financial centre once for a picker; DISTINCT removes repeats.
                SQL = "SELECT DISTINCT FinCenter FROM tblBPFinancialCenters"
                modData.ExecSQLDR(SQL, dt)

                ' An ExpandoObject is used so a Tbl property can be attached at run time and
                ' serialised as part of the reply object.
                Dim dynJSON As Object = New Dynamic.ExpandoObject

                ' In this branch and several like it, an empty result sends no reply at all. Other
                ' branches send NoAccess_InvalidData instead, so callers must treat an empty
                ' response as "no rows" here.
                If dt.Rows.Count > 0 Then
                    ' JSONRetTbl wraps the DataTable so the rows are serialised under the Tbl
                    ' property.
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                End If

            Case "GetGroupDesc"

                SQL = String.Empty
                ' EGID is converted by NZInt with 0 as the fallback before being joined into the
                ' SQL. An absent id therefore queries GroupID=0.
                SQL = "SELECT * FROM tblCtcGroups WHERE GroupID=" & modData.NZInt(oJSON.EGID, 0)

                modData.ExecSQLDR(SQL, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject

                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                End If

            Case "EventType"

                SQL = String.Empty
                ' Event types come from the shared lookup table, filtered by category and returned
                ' in their configured display order.
                SQL = "SELECT LookupKey,Description FROM tblCtcLookup WHERE LookupCat='EventType' ORDER BY DispOrder"

                modData.ExecSQLDR(SQL, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject

                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                End If

            Case "CourseDetails"
                ' The lookup runs only for a positive EventGID. A missing or zero id falls out of
                ' the branch and sends no reply.
                If modData.NZInt(oJSON.EventGID, 0) > 0 Then
                    Dim SQL_1 As String = String.Empty, dt_1 As DataTable = Nothing
                    SQL_1 = String.Empty
                    dt_1 = Nothing
                    ' The query is a LEFT JOIN, but the WHERE filter on G.GroupID keeps only
                    ' detail rows that have a matching group.
                    SQL_1 = "SELECT * FROM tblCtcRegDetails R LEFT JOIN tblCtcGroups G ON R.EventGID=G.GroupID WHERE G.GroupID=" & modData.NZInt(oJSON.EventGID, 0)
                    modData.ExecSQLDR(SQL_1, dt_1)
                    Dim dynJSON_1 As Object = New Dynamic.ExpandoObject
                    If dt_1.Rows.Count > 0 Then
                        dynJSON_1.Tbl = New modJSON.JSONRetTbl(dt_1)
                        modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON_1)
                    End If
                End If

            Case "EvtLoginInfo"

                dt = Nothing
                SQL = String.Empty

                ' Looks up an existing user by the posted Username within the scope of the current
                ' login. The login id falls back to 0 when no one is logged in.
                SQL = "SELECT * FROM tfEvt_GetExistUserDetails(" & modData.SQLQuotes(oJSON.Username, modData.DBType.DBStringN) & "," & modData.NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) & ")"
                modData.ExecSQLDR(SQL, dt)
                Dim dynJSON As Object = New Dynamic.ExpandoObject
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                End If

            Case "EventLogin"
                dt = Nothing
                SQL = String.Empty
                ' Runs the same query and reply as EvtLoginInfo; both Action names give identical
                ' results.
                SQL = "SELECT * FROM tfEvt_GetExistUserDetails(" & modData.SQLQuotes(oJSON.Username, modData.DBType.DBStringN) & "," & modData.NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) & ")"
                modData.ExecSQLDR(SQL, dt)
                Dim dynJSON As Object = New Dynamic.ExpandoObject
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                End If

            Case "CourseRegister"
                ' Registration runs only when GroupID is positive; otherwise the branch ends
                ' without a reply.
                If modData.NZInt(oJSON.GroupID, 0) > 0 Then
                    SQL = String.Empty
                    ' A single batch declares the two OUTPUT variables, calls the registration
                    ' procedure, and then SELECTs both outputs. That final SELECT always returns
                    ' exactly one row, which is why Rows(0) can be read directly below.
                    SQL = "DECLARE @ResultMsg NVARCHAR(MAX),@RegID INT;" &
                        "EXEC spCtc_RegEvent " &
                        modData.SQLQuotes(oJSON.UserName, modData.DBType.DBStringN) & "," &
                        modData.SQLQuotes(oJSON.FirstName, modData.DBType.DBStringN) & "," &
                        modData.SQLQuotes(oJSON.LastName, modData.DBType.DBStringN) & "," &
                        modData.SQLQuotes(oJSON.EmailAddress, modData.DBType.DBStringN) & "," &
                        modData.SQLQuotes(oJSON.ContactNumber, modData.DBType.DBStringN) & "," &
                        modData.NZInt(oJSON.GroupID, 0) & "," &
                        modData.SQLQuotes(oJSON.Mobile, modData.DBType.DBStringN) & "," &
                        modData.SQLQuotes(oJSON.EntityKey, modData.DBType.DBStringN) & "," &
                        modData.SQLQuotes(oJSON.RoleName, modData.DBType.DBStringN) &
                        ", @ResultMsg OUTPUT,@RegID OUTPUT;" &
                        "SELECT @ResultMsg AS ResultMsg,@RegID AS RegID;"

                    modData.ExecSQLDR(SQL, dt)

                    ' ResultMsg and RegID are read from that single output row. A NULL RegID would
                    ' fail the Integer conversion and jump to the error handler.
                    ResultMsg = dt.Rows(0)("ResultMsg")
                    Dim RegID As Integer = dt.Rows(0)("RegID")

                    ' Work continues only when the procedure returned a message. The reply,
                    ' carrying the message as both text and data, is sent before the signup step
                    ' below, so the signup result and the admin email never reach the caller.
                    If Len(ResultMsg) > 0 Then
                        modJSON.SendJSON(modJSON.ResultCodes.Success, ResultMsg, ResultMsg)

                        ' A second batch runs the signup for the new RegID and again SELECTs its
                        ' four OUTPUT values as one row.
                        SQL = "" &
                   "DECLARE @SuccessBit Bit, @Result NVARCHAR(MAX), @RoleID INT, @EventTitle NVARCHAR(MAX);" &
                    "EXEC spEvent_Signup " & RegID & ",@SuccessBit OUTPUT,@Result OUTPUT,@RoleID OUTPUT,@EventTitle OUTPUT;" &
                    "SELECT @SuccessBit AS SuccessBit,@Result AS Resultmsg,@RoleID AS RoleID,@EventTitle AS EventTitle;"
                        dt = Nothing
                        modData.ExecSQLDR(SQL, dt)
                        ' When the signup reports failure the branch stops quietly, because the
                        ' reply has already been sent.
                        If Not dt.Rows(0)("SuccessBit") Then
                            Exit Sub
                        Else
                            ' The RoleID returned by the signup selects which admin gets the
                            ' notification. NZInt and NZStr turn NULLs into 0 and "".
                            Dim AdminRoleID As Integer = modData.NZInt(dt.Rows(0)("RoleID"), 0)
                            Dim EventTitle As String = modData.NZStr(dt.Rows(0)("EventTitle"), "")
                            ' The admin's email is taken from Email1 of that role. When nothing is
                            ' found, a fixed fallback address is used instead.
                            Dim AdminEmail As String = modData.NZStr(modData.ExecSQLScalar("SELECT Email1 FROM vwCtcPRoles WHERE RoleID=" & AdminRoleID), "")
                            If Len(AdminEmail) = 0 Then AdminEmail = "support@helpdesk.example"

                            Dim strTemplate As String = ""
                            Dim EmailFrom As String = ""

                            ' The subject line is read from a text template, with no tokens
                            ' replaced.
                            strTemplate = BizCubeMain.modMain.GetFileTextAndProcessTokens("iBiz\EventSignupSubject.txt", New String() {}, New String() {}, "", "", "")
                            ' The sender string is the default from-address. When a non-blank
                            ' display name is configured, it is appended after a "|" separator in
                            ' the form address|name.
                            EmailFrom = iContact.iContact.GetDefaultEmailSettings().DefaultFromAddress
                            If Len(Trim(iContact.iContact.GetDefaultEmailSettings().DefaultFromName)) > 0 Then
                                EmailFrom &= "|" & iContact.iContact.GetDefaultEmailSettings().DefaultFromName
                            End If

                            ' Sends the HTML signup template to the admin address, with
                            ' {{EventTitle}} replaced by the title returned by the signup
                            ' procedure.
                            iContact.iContact.SendEmailFromTemplateFile(strTemplate,
                                                                        "iBiz\EventSignup.html",
                                                                        New String() {"{{EventTitle}}"},
                                                                        New String() {EventTitle},
                                                                        "", "",
                                                                        EmailFrom, AdminEmail, "", "",
                                                                        1,
                                                                        "")

                        End If
                    End If
                End If

            Case "GetAvailCourses"

                Dim SQL_1 As String = String.Empty, dt_1 As DataTable = Nothing
                SQL_1 = String.Empty : dt_1 = Nothing

                ' The date range is passed as DBDate-typed values to the available-course
                ' function.
                SQL_1 = "SELECT * FROM fnCtc_GetAvailCourse (" & modData.SQLQuotes(oJSON.DateFrom, modData.DBType.DBDate) & "," & modData.SQLQuotes(oJSON.DateTo, modData.DBType.DBDate) & ")"

                modData.ExecSQLDR(SQL_1, dt_1)

                Dim dynJSON_1 As Object = New Dynamic.ExpandoObject
                ' Unlike the earlier lookups, an empty result still gets a reply:
                ' NoAccess_InvalidData with an object that has no Tbl property.
                If dt_1.Rows.Count > 0 Then
                    dynJSON_1.Tbl = New modJSON.JSONRetTbl(dt_1)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON_1)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON_1)
                End If

            Case "RegisterConference"
                Dim SQL_1 As String = String.Empty, RegistrationID As Integer = 0
                ' Checks run in this order: event id, then login, then closing date. Each failure
                ' sends its own result code and ends the request before anything is written.
                Dim EGID As Integer = modData.NZInt(oJSON.EGID, 0)

                If EGID <= 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_InvalidData, "EventGID is a mandatory field that needs to be specified (registration may not have been configured properly) - please check with support.")
                    Exit Sub
                End If

                If modData.NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) <= 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_LoginRequired, "Login is required for registration (registration may not have been configured properly) - please check with support.")
                    Exit Sub
                End If

                ' Counts detail rows whose closing date has already passed. A NULL RegCloseDate
                ' never satisfies <=, so an event with no closing date stays open.
                SQL_1 = "SELECT COUNT(*) FROM tblCtcRegDetails WHERE RegCloseDate<=GETDATE() AND EventGID=" & EGID
                If modData.ExecSQLScalar(SQL_1) > 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_RegistrationClosed, "Registration already closed - Thank You.")
                    Exit Sub
                End If

                ' The column list and the VALUES list are built in parallel, and both start with
                ' the same five columns. AddInsertField appends a column to one and its value to
                ' the other, so they stay aligned. RegRoleName is always an empty string in this
                ' branch.
                Dim SQL_RegisterHead As String = "INSERT INTO tblCtcRegistration (EventGID,RawJson,RegRoleName,CreatedBy,CreatedDate"
                Dim SQL_RegisterValues As String = "VALUES (" & EGID & "," & modData.SQLQuotes(Params, modData.DBType.DBStringN) & ",''," & modData.NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) & ",GETDATE()"
                Dim SQL_RegOth As String = "", FieldCnt As Integer = 0

                ' Each entry of RegDetails is a FieldName/FieldData pair. Known names go to
                ' columns of the main row; any other name is queued for tblCtcRegOth.
                For i As Integer = 0 To UBound(oJSON.RegDetails, 1)
                    ' The field name is lower-cased, so matching is case-insensitive; "Email" and
                    ' "EMAIL" both map to the Email column.
                    Select Case LCase(oJSON.RegDetails(i).FieldName)
                        Case "given_name"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "FirstName", modData.DBType.DBStringN)
                        Case "nric_fin"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "EntityKey", modData.DBType.DBStringN)
                            ' An identity number also fills EntityKeyType, which the database
                            ' computes from the same value with fnCtc_CheckSGID.
                            SQL_RegisterHead &= ",EntityKeyType"
                            SQL_RegisterValues &= ",dbo.fnCtc_CheckSGID(" & modData.SQLQuotes(oJSON.RegDetails(i).FieldData, modData.DBType.DBStringN) & ")"
                        Case "contact"
                            Dim FieldData As String = modData.NZStr(oJSON.RegDetails(i).FieldData, "")
                            ' Spaces, commas, "+65" and parentheses are removed only to classify
                            ' the number. For example, "+65 (9123) 4567" becomes "91234567": 8
                            ' digits starting with 9, so it is treated as a mobile. "6123 4567"
                            ' becomes "61234567" and goes to Tel. The original unstripped text is
                            ' what gets stored.
                            FieldData = Replace(Replace(Replace(Replace(Replace(FieldData, " ", ""), ",", ""), "+65", ""), "(", ""), ")", "")
                            If Len(FieldData) = 8 Then
                                If FieldData.StartsWith("8") Or FieldData.StartsWith("9") Then
                                    ' Continue For skips the Tel insert below, so each contact
                                    ' value lands in exactly one of Mobile or Tel.
                                    modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Mobile", modData.DBType.DBStringN)
                                    Continue For
                                End If
                            End If
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Tel", modData.DBType.DBStringN)
                        Case "email"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Email", modData.DBType.DBStringN)
                        Case Else
                            ' Unrecognised fields are counted, and each becomes its own INSERT.
                            ' The {{RegID}} placeholder stands in for the id, which does not exist
                            ' until the main row is saved.
                            FieldCnt += 1
                            SQL_RegOth &= "INSERT INTO tblCtcRegOth (RegID, FieldName, FieldData) VALUES ({{RegID}}, " & modData.SQLQuotes(oJSON.RegDetails(i).FieldName, modData.DBType.DBStringN) & ", " & modData.SQLQuotes(oJSON.RegDetails(i).FieldData, modData.DBType.DBStringN) & "); "

                    End Select
                Next
                ' The main insert and SCOPE_IDENTITY run in one batch, so the id returned is the
                ' one generated by this insert.
                SQL_1 = SQL_RegisterHead & ") " & SQL_RegisterValues & "); SELECT SCOPE_IDENTITY();"
                RegistrationID = modData.NZInt(modData.ExecSQLScalar(SQL_1), 0)
                ' A result of 0, or no result at all, counts as a failed save. The full SQL is
                ' logged at urgent level and a save-failed code is returned.
                If RegistrationID <= 0 Then
                    modSupport.ModuleLog("Err saving main registration data data: " & SQL_1, modLogging.SeverityLvl.ErrorNotifyUrgent)
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_SaveFailed, "Error saving main registration data - please check with support.")
                    Exit Sub
                End If
                If Len(SQL_RegOth) > 0 Then
                    ' The placeholder is replaced with the new id, and all extra-field inserts run
                    ' as one batch. Each insert adds one row, so the total affected count must
                    ' equal FieldCnt. For example, 3 extra fields must report 3 rows.
                    SQL_RegOth = Replace(SQL_RegOth, "{{RegID}}", RegistrationID)
                    If modData.ExecSQLNonQuery(SQL_RegOth) <> FieldCnt Then
                        modSupport.ModuleLog("Err inserting additional data (Field Cnt:" & FieldCnt & "): " & SQL_RegOth, modLogging.SeverityLvl.ErrorNotifyUrgent)
                        ' On a count mismatch the error is reported, but the main registration row
                        ' already inserted is left in place.
                        modJSON.SendJSON(modJSON.ResultCodes.NoAccess_SaveOthFailed, "Error saving other registration data - please check with support.")
                        Exit Sub
                    End If
                End If

                ' On success, the new registration id is returned as the reply data.
                modJSON.SendJSON(modJSON.ResultCodes.Success, "", RegistrationID)

            Case "GetDetailByID"

                Dim SQL_1 As String = String.Empty, dt_1 As DataTable = Nothing
                SQL_1 = String.Empty

                ' Returns the registration's detail rows ordered by RegIndex.
                SQL_1 = "SELECT * FROM [dbo].[tfEvt_GetRegDetailByID] (" & modData.NZInt(oJSON.RID, 0) & ") ORDER BY RegIndex ASC"

                modData.ExecSQLDR(SQL_1, dt_1)

                Dim dynJSON_1 As Object = New Dynamic.ExpandoObject
                If dt_1.Rows.Count > 0 Then
                    dynJSON_1.Tbl = New modJSON.JSONRetTbl(dt_1)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON_1)
                End If

            Case "Register"
                Dim SQL_1 As String = String.Empty
                Dim EGID As Integer = modData.NZInt(oJSON.EGID, 0)
                ' Unlike RegisterConference, this branch also requires a registration category,
                ' which is stored as RegRoleName.
                Dim RegCat As String = modData.NZStr(oJSON.RegCat, "")

                If EGID <= 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_InvalidData, "EventGID is a mandatory field that needs to be specified (registration may not have been configured properly) - please check with support.")
                    Exit Sub
                End If

                If Len(RegCat) <= 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_Param, "Registration category (RegCat) is a mandatory field that needs to be specified (registration may not have been configured properly) - please check with support.")
                    Exit Sub
                End If

                If modData.NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) <= 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_LoginRequired, "Login is required for registration (registration may not have been configured properly) - please check with support.")
                    Exit Sub
                End If

                ' Uses the same closing-date rule as RegisterConference: any detail row whose
                ' RegCloseDate has passed closes the event.
                SQL_1 = "SELECT COUNT(*) FROM tblCtcRegDetails WHERE RegCloseDate<=GETDATE() AND EventGID=" & EGID
                If modData.ExecSQLScalar(SQL_1) > 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_RegistrationClosed, "Registration already closed - Thank You.")
                    Exit Sub
                End If

                ' Holds the display name from a "member" field. It stays empty when the payload
                ' has no such field.
                Dim SQL_UserParam As String = ""

                Dim SQL_RegisterHead As String = "INSERT INTO tblCtcRegistration (EventGID,RawJson,RegRoleName,CreatedBy,CreatedDate"
                Dim SQL_RegisterValues As String = "VALUES (" & EGID & "," & modData.SQLQuotes(Params, modData.DBType.DBStringN) & "," & modData.SQLQuotes(RegCat, modData.DBType.DBStringN) & "," & modData.NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) & ",GETDATE()"
                Dim SQL_RegOth As String = "", FieldCnt As Integer = 0

                ' Maps more field names than RegisterConference: name parts, mobile, tel, gender
                ' and birth date. Everything unrecognised again goes to tblCtcRegOth.
                For i As Integer = 0 To UBound(oJSON.RegDetails, 1)
                    Select Case LCase(oJSON.RegDetails(i).FieldName)
                        Case "surname"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "LastName", modData.DBType.DBStringN)
                        Case "given_name"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "FirstName", modData.DBType.DBStringN)
                        Case "full_name"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "DisplayName", modData.DBType.DBStringN)
                        Case "nric_fin"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "EntityKey", modData.DBType.DBStringN)
                            SQL_RegisterHead &= ",EntityKeyType"
                            SQL_RegisterValues &= ",dbo.fnCtc_CheckSGID(" & modData.SQLQuotes(oJSON.RegDetails(i).FieldData, modData.DBType.DBStringN) & ")"
                        Case "contact"
                            Dim FieldData As String = modData.NZStr(oJSON.RegDetails(i).FieldData, "")
                            FieldData = Replace(Replace(Replace(Replace(Replace(FieldData, " ", ""), ",", ""), "+65", ""), "(", ""), ")", "")
                            If Len(FieldData) = 8 Then
                                If FieldData.StartsWith("8") Or FieldData.StartsWith("9") Then
                                    modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Mobile", modData.DBType.DBStringN)
                                    Continue For
                                End If
                            End If
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Tel", modData.DBType.DBStringN)
                        Case "mobile"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Mobile", modData.DBType.DBStringN)
                        Case "tel"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Tel", modData.DBType.DBStringN)
                        Case "email"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Email", modData.DBType.DBStringN)
                        Case "gender"
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "Sex", modData.DBType.DBStringN)
                        Case "date_of_birth"
                            ' The birth date is passed as a string value, not a typed date, so its
                            ' text form must be one the database can convert.
                            modData.AddInsertField(SQL_RegisterHead, SQL_RegisterValues, oJSON.RegDetails(i).FieldData, "BirthDate", modData.DBType.DBStringN)
                        Case "member"
                            ' A "member" field is not stored on the registration. It is kept only
                            ' to look up a RoleID after the save; if it appears more than once,
                            ' the last value wins.
                            SQL_UserParam = oJSON.RegDetails(i).FieldData
                        Case Else
                            FieldCnt += 1
                            SQL_RegOth &= "INSERT INTO tblCtcRegOth (RegID, FieldName, FieldData) VALUES ({{RegID}}, " & modData.SQLQuotes(oJSON.RegDetails(i).FieldName, modData.DBType.DBStringN) & ", " & modData.SQLQuotes(oJSON.RegDetails(i).FieldData, modData.DBType.DBStringN) & "); "

                    End Select
                Next
                SQL_1 = SQL_RegisterHead & ") " & SQL_RegisterValues & "); SELECT SCOPE_IDENTITY();"
                ' Save and extra-field handling mirror RegisterConference: a non-positive id or a
                ' count mismatch ends the request with an error code.
                Dim CurrentRegID As Integer = modData.NZInt(modData.ExecSQLScalar(SQL_1), 0)
                If CurrentRegID <= 0 Then
                    modSupport.ModuleLog("Err saving main registration data data: " & SQL_1, modLogging.SeverityLvl.ErrorNotifyUrgent)
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_SaveFailed, "Error saving main registration data - please check with support.")
                    Exit Sub
                End If
                If Len(SQL_RegOth) > 0 Then
                    SQL_RegOth = Replace(SQL_RegOth, "{{RegID}}", CurrentRegID)
                    If modData.ExecSQLNonQuery(SQL_RegOth) <> FieldCnt Then
                        modSupport.ModuleLog("Err inserting additional data (Field Cnt:" & FieldCnt & "): " & SQL_RegOth, modLogging.SeverityLvl.ErrorNotifyUrgent)
                        modJSON.SendJSON(modJSON.ResultCodes.NoAccess_SaveOthFailed, "Error saving other registration data - please check with support.")
                        Exit Sub
                    End If
                End If

                Dim LoginID As Integer = 0
                ' Although named LoginID, this variable receives the RoleID of the visitor whose
                ' DisplayName matches the "member" value, among the visitors of the current login.
                ' It is 0 when there is no match or no member field.
                SQL_1 = "SELECT RoleID FROM [dbo].[tfEvt_GetLoginVisitors] (" & modData.NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) & ") WHERE DisplayName=" & modData.SQLQuotes(SQL_UserParam, modData.DBType.DBStringN)
                LoginID = modData.NZInt(modData.ExecSQLScalar(SQL_1), 0)

                ' The signup procedure name comes from the registration template for the event's
                ' type. ISNULL turns a missing template into "".
                SQL_1 = "SELECT ISNULL(T.SignupProcSP,'') FROM tblCtcRegDetails D LEFT JOIN tblCtcRegTemplate T ON D.EventType=T.EventType WHERE D.EventGID=" & modData.NZInt(EGID, 0)
                Dim RegProcSP As String = modData.ExecSQLScalar(SQL_1)

                If Len(RegProcSP) > 0 Then
                    SQL_1 = "DECLARE @Success BIT,@ResultMsg NVARCHAR(MAX), @RedirectURL NVARCHAR(MAX);"
                    ' The configured name is placed inside brackets in the EXEC. Every such
                    ' procedure must accept (RoleID, RegID, @Success OUTPUT, @ResultMsg OUTPUT,
                    ' @RedirectURL OUTPUT) in that order.
                    SQL_1 &= "EXEC [dbo].[" & RegProcSP & "] " & LoginID & "," & modData.NZInt(CurrentRegID, 0) & ",@Success OUTPUT,@ResultMsg OUTPUT,@RedirectURL OUTPUT;"
                    SQL_1 &= "SELECT @Success AS Success, @ResultMsg AS ResultMsg, @RedirectURL AS RedirectURL;"
                    ' The complete batch is logged at debug level before it runs.
                    modSupport.ModuleLog(SQL_1, modLogging.SeverityLvl.DebugInfo)
                    dt = Nothing
                    modData.ExecSQLDR(SQL_1, dt)
                    If dt.Rows.Count > 0 Then
                        ' A non-zero Success sends the Success code; otherwise NoAccess_Custom is
                        ' sent. Both pass the procedure's message and its redirect URL as data.
                        If modData.NZInt(dt.Rows(0)("Success"), 0) Then
                            modJSON.SendJSON(modJSON.ResultCodes.Success, modData.NZStr(dt.Rows(0)("ResultMsg"), ""), modData.NZStr(dt.Rows(0)("RedirectURL"), ""))
                        Else
                            modJSON.SendJSON(modJSON.ResultCodes.NoAccess_Custom, modData.NZStr(dt.Rows(0)("ResultMsg"), ""), modData.NZStr(dt.Rows(0)("RedirectURL"), ""))
                        End If
                    Else
                        ' This case is reached only when the batch returns no row.
                        modJSON.SendJSON(modJSON.ResultCodes.Custom, "I'm sorry an unexepected error occurred and has been logged-please try again and it it occurs, notify support.")
                    End If
                Else
                    ' When the event type has no signup procedure, the registration saved above
                    ' remains, but the caller receives NoAccess_NoSignupProc.
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_NoSignupProc, "I'm sorry an unexepected error occurred and has been logged-please try again and it it occurs, notify support.")
                End If

            Case "GetEventDate"

                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty

                ' CONVERT(DATE, ...) drops the time part of StartDate before it is returned.
                SQL_1 = "SELECT CONVERT(DATE,StartDate) FROM tblCtcRegDetails WHERE EventGID=" & modData.NZInt(oJSON.EGID, 0)

                ResultMsg = modData.ExecSQLScalar(SQL_1)

                ' When there is no detail row, the Custom code is sent with no message.
                If Len(ResultMsg) <= 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.Custom)
                Else
                    modJSON.SendJSON(modJSON.ResultCodes.Success, "", ResultMsg)
                End If

            Case "GetMembers"

                Dim SQL_1 As String = String.Empty
                SQL_1 = String.Empty

                Dim LoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID()

                ' The login id is quoted as a string argument to the visitors function.
                SQL_1 = "SELECT * FROM [dbo].[tfEvt_GetLoginVisitors] (" & modData.SQLQuotes(LoginID, modData.DBType.DBStringN) & ")"

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject
                ' Both outcomes send Success here. An empty list is a valid answer and simply has
                ' no Tbl property.
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                End If

            Case "GetGroupMembers"

                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty

                Dim LoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID()

                SQL_1 = "SELECT * FROM [dbo].[fnCtc_GetLoginMembers] (" & modData.SQLQuotes(LoginID, modData.DBType.DBStringN) & ")"

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    ' Here an empty member list is reported as NoAccess_InvalidData rather than
                    ' Success.
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            Case "GetGroupMembersByGroup"

                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty

                Dim LoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID()

                ' Same as GetGroupMembers, but limited to one GroupID, which falls back to 0.
                SQL_1 = "SELECT * FROM [dbo].[tfEvt_GetLoginMembersByGroup] (" & modData.SQLQuotes(LoginID, modData.DBType.DBStringN) & "," & modData.NZInt(oJSON.GroupID, 0) & ")"

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            Case "GetLoginGroups"

                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty

                Dim LoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID()

                SQL_1 = "SELECT * FROM [dbo].[fnCtc_GetLoginGroups] (" & modData.SQLQuotes(LoginID, modData.DBType.DBStringN) & ")"

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            Case "GetRegCategory"

                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty

                Dim RegType As String = modData.NZStr(oJSON.RegType, "")
                Dim EGID As Integer = modData.NZInt(oJSON.EGID, 0)

                ' Categories are produced by a stored procedure from the registration type and
                ' event id.
                SQL_1 = "EXEC [dbo].[spEvt_GetRegCategory] " & modData.SQLQuotes(RegType, modData.DBType.DBStringN) & "," & EGID

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            Case "GetRegDate"

                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty

                ' Style 106 formats a date as "dd mon yyyy", and NVARCHAR(6) keeps only "dd mon".
                ' For example, 05 Mar 2024 becomes "05 Mar". DISTINCT then applies to that text,
                ' so the same day and month in different years collapse into one entry.
                SQL_1 = "SELECT DISTINCT CONVERT(NVARCHAR(6),RegDate,106) AS RegDate FROM tblCtcRegDateFees "

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            Case "GetRegLang"

                Dim SQL_1 As String = String.Empty
                SQL_1 = String.Empty

                ' Event languages come from the shared lookup table in their display order.
                SQL_1 = "SELECT LookupKey, Description FROM tblCtcLookup WHERE LookupCat='EventLanguage' ORDER BY DispOrder ASC"

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject
                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            ' Both action names share this branch and return details for the given DisplayName
            ' within the current login.
            Case "GetVisitorInfo", "GetMemberInfo"

                Dim SQL_1 As String = String.Empty, LoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID()
                SQL_1 = String.Empty
                SQL_1 = "SELECT * FROM [dbo].[tfEvt_GetVisitorDetails] (" & modData.SQLQuotes(LoginID, modData.DBType.DBStringN) & "," & modData.SQLQuotes(oJSON.DisplayName, modData.DBType.DBStringN) & ")"

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject

                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            Case "GetEvtStatus"

                Dim SQL_1 As String = String.Empty
                SQL_1 = String.Empty
                ' Returns each status code actually used by this event's registrations, excluding
                ' NULLs.
                SQL_1 = "SELECT DISTINCT [Status] AS [Status] FROM tblCtcRegistration WHERE [Status] IS NOT NULL AND EventGID=" & modData.NZInt(oJSON.EGID, 0)
                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject

                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)

                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            Case "GetEventType"

                Dim SQL_1 As String = String.Empty, EventType As String = ""

                SQL_1 = String.Empty

                ' Takes the event type from the first matching detail row. A missing row gives ""
                ' and a Custom reply.
                SQL_1 = "SELECT TOP 1 EventType FROM tblCtcRegDetails WHERE EventGID=" & modData.NZInt(oJSON.EGID, 0)
                EventType = modData.NZStr(modData.ExecSQLScalar(SQL_1), "")
                If Len(EventType) <= 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.Custom)
                Else
                    modJSON.SendJSON(modJSON.ResultCodes.Success, "", EventType)
                End If

            Case "EvtConfirm"

                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty

                ' The confirmation procedure returns Success and ResultMsg through OUTPUT
                ' parameters, which are SELECTed as one row. RID is passed as a quoted string.
                SQL_1 = "DECLARE @Success BIT, @ResultMsg NVARCHAR(MAX); EXEC [dbo].[spEvt_Confirm] " & modData.NZInt(oJSON.EGID, 0) & "," & modData.SQLQuotes(oJSON.RID, modData.DBType.DBStringN) & "," & modData.NZInt(IGWebAppSecure.Main.GetCurrentLoginID(), 0) & ", @Success OUTPUT,@ResultMsg OUTPUT; SELECT @Success AS Success,@ResultMsg AS ResultMsg;"
                dt = Nothing
                modSupport.ModuleLog(SQL_1, modLogging.SeverityLvl.DebugInfo)
                modData.ExecSQLDR(SQL_1, dt)
                ' The message is sent both as the reply text and as the data. Only the result code
                ' differs between success and failure.
                If modData.NZInt(dt.Rows(0)("Success"), 0) Then
                    modJSON.SendJSON(modJSON.ResultCodes.Success, modData.NZStr(dt.Rows(0)("ResultMsg"), ""), modData.NZStr(dt.Rows(0)("ResultMsg"), ""))
                Else
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_Custom, modData.NZStr(dt.Rows(0)("ResultMsg"), ""), modData.NZStr(dt.Rows(0)("ResultMsg"), ""))
                End If

            Case "EvtRegList"
                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty
                ' An empty Status lists every registration for the event; otherwise only rows
                ' whose raw status code equals the posted value. The filter compares raw codes
                ' such as 'C', not the labels produced by the CASE.
                If oJSON.Status = "" Then
                    ' Dates are formatted as "d Mon yyyy": the month name is cut to three letters.
                    ' For example, 5 March 2024 becomes "5 Mar 2024". CreatedDate also gets "
                    ' hh:mm:ss" from style 108. Status is mapped C to Success, A to Confirmed, and
                    ' anything else, including NULL, to Fail.
                    SQL_1 = "SELECT R.RegID,R.EventGID,R.RawJson,R.RegRoleName,ISNULL(R.Title,'') AS Title,ISNULL(R.FirstName,'') AS FirstName " & _
                        ",ISNULL(R.MiddleName,'') AS MiddleName,ISNULL(R.LastName,'') AS LastName,ISNULL(R.OtherName,'') AS OtherName" & _
                        ",ISNULL(R.DisplayName,'') AS DisplayName,ISNULL(R.Organisation,'') AS Organisation,ISNULL(R.Designation,'') AS Designation" & _
                        ",ISNULL(R.Email,'') AS Email,ISNULL(R.Tel,'') AS Tel,ISNULL(R.Sex,'') AS Sex" & _
                        ",CAST(CONVERT(nvarchar(8), DATEPART(dd, R.BirthDate)) + ' ' + CONVERT(nvarchar(3), DATENAME(MONTH,DATEADD(MONTH,0,R.BirthDate))) + ' ' + CONVERT(nvarchar(8), DATEPART(yyyy, R.BirthDate)) AS NVARCHAR(100)) AS BirthDate" & _
                        ",ISNULL(R.NoOfAttendees,'') AS NoOfAttendees" & _
                        ",ISNULL(R.Mobile,'') AS Mobile,ISNULL(R.EntityKey,'') AS EntityKey,ISNULL(R.EntityKeyType,'') AS EntityKeyType" & _
                        ",R.RoleID,R.RegFees,R.InvoiceRecID" & _
                        ",CASE WHEN R.Status='C' THEN 'Success' WHEN R.Status='A' THEN 'Confirmed' ELSE 'Fail' END AS Status" & _
                        ",ISNULL(R.ResultMsg,'') AS ResultMsg,R.CreatedBy" & _
                        ",CAST(CONVERT(nvarchar(8), DATEPART(dd, R.CreatedDate)) + ' ' + CONVERT(nvarchar(3), DATENAME(MONTH,DATEADD(MONTH,0,R.CreatedDate))) + ' ' + CONVERT(nvarchar(8), DATEPART(yyyy, R.CreatedDate)) + ' ' + CONVERT(VARCHAR(8),R.CreatedDate,108) AS NVARCHAR(100)) AS CreatedDate" & _
                        ",PR.DisplayName AS CreatedName " & _
                        " FROM tblCtcRegistration R" & _
                        " LEFT JOIN vwCtcPRoles PR ON R.CreatedBy=PR.LoginID" & _
                        " WHERE R.EventGID=" & modData.NZInt(oJSON.EGID, 0) & _
                        " AND LEN(ISNULL(PR.Organisation,''))=0"
                Else
                    ' Identical to the query above except for the final Status filter. Column
                    ' changes must be made in both strings.
                    SQL_1 = "SELECT R.RegID,R.EventGID,R.RawJson,R.RegRoleName,ISNULL(R.Title,'') AS Title,ISNULL(R.FirstName,'') AS FirstName " & _
                        ",ISNULL(R.MiddleName,'') AS MiddleName,ISNULL(R.LastName,'') AS LastName,ISNULL(R.OtherName,'') AS OtherName" & _
                        ",ISNULL(R.DisplayName,'') AS DisplayName,ISNULL(R.Organisation,'') AS Organisation,ISNULL(R.Designation,'') AS Designation" & _
                        ",ISNULL(R.Email,'') AS Email,ISNULL(R.Tel,'') AS Tel,ISNULL(R.Sex,'') AS Sex" & _
                        ",CAST(CONVERT(nvarchar(8), DATEPART(dd, R.BirthDate)) + ' ' + CONVERT(nvarchar(3), DATENAME(MONTH,DATEADD(MONTH,0,R.BirthDate))) + ' ' + CONVERT(nvarchar(8), DATEPART(yyyy, R.BirthDate)) AS NVARCHAR(100)) AS BirthDate" & _
                        ",ISNULL(R.NoOfAttendees,'') AS NoOfAttendees" & _
                        ",ISNULL(R.Mobile,'') AS Mobile,ISNULL(R.EntityKey,'') AS EntityKey,ISNULL(R.EntityKeyType,'') AS EntityKeyType" & _
                        ",R.RoleID,R.RegFees,R.InvoiceRecID" & _
                        ",CASE WHEN R.Status='C' THEN 'Success' WHEN R.Status='A' THEN 'Confirmed' ELSE 'Fail' END AS Status" & _
                        ",ISNULL(R.ResultMsg,'') AS ResultMsg,R.CreatedBy" & _
                        ",CAST(CONVERT(nvarchar(8), DATEPART(dd, R.CreatedDate)) + ' ' + CONVERT(nvarchar(3), DATENAME(MONTH,DATEADD(MONTH,0,R.CreatedDate))) + ' ' + CONVERT(nvarchar(8), DATEPART(yyyy, R.CreatedDate)) + ' ' + CONVERT(VARCHAR(8),R.CreatedDate,108) AS NVARCHAR(100)) AS CreatedDate" & _
                        ",PR.DisplayName AS CreatedName" & _
                        " FROM tblCtcRegistration R" & _
                        " LEFT JOIN vwCtcPRoles PR ON R.CreatedBy=PR.LoginID" & _
                        " WHERE R.EventGID=" & modData.NZInt(oJSON.EGID, 0) & _
                        " AND LEN(ISNULL(PR.Organisation,''))=0" & _
                        " AND R.Status=" & modData.SQLQuotes(oJSON.Status, modData.DBType.DBStringN)
                End If
                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject

                If dt.Rows.Count > 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)

                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If

            Case "GetRegListing"
                Dim SQL_1 As String = String.Empty

                SQL_1 = String.Empty

                ' The current login id is passed as a numeric argument to the available-events
                ' procedure.
                SQL_1 = "EXEC [dbo].[spEvt_GetAvailEvents] " & modData.SQLQuotes(IGWebAppSecure.Main.GetCurrentLoginID(), modData.DBType.DBNumeric)

                dt = Nothing
                modData.ExecSQLDR(SQL_1, dt)

                Dim dynJSON As Object = New Dynamic.ExpandoObject

                If dt.Rows.Count >= 0 Then
                    dynJSON.Tbl = New modJSON.JSONRetTbl(dt)
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.Success, ResultMsg, dynJSON)
                Else
                    modJSON.SendJSON_Dynamic(modJSON.ResultCodes.NoAccess_InvalidData, ResultMsg, dynJSON)
                End If
            Case "UpdateDetails"

                ' CurRegID actually holds the current login id. It gates the update and is
                ' recorded as CreatedBy on new rows.
                Dim SQL_1 As String = String.Empty, CurRegID As Integer = IGWebAppSecure.Main.GetCurrentLoginID(), MaxSize As Integer = 0
                Dim TransId As String = ""
                SQL_1 = String.Empty
                If CurRegID <= 0 Then
                    ResultMsg = "You must be logged in to update"
                    modJSON.SendJSON(modJSON.ResultCodes.NoAccess_NoLogin, ResultMsg)
                    Exit Sub
                Else
                    ' An empty MaxSize is stored as 0; any other value goes through NZInt.
                    If Len(oJSON.MaxSize) = 0 Then
                        MaxSize = 0
                    Else
                        MaxSize = modData.NZInt(oJSON.MaxSize, 0)
                    End If


                    ' Takes one role name for the group, or "" when it has none. Without ORDER BY,
                    ' which row TOP(1) picks is unspecified when the group has several roles.
                    SQL_1 = "SELECT TOP(1)ISNULL(RoleName,'') FROM tblCtcGroupRoles WHERE GroupID=" & modData.NZInt(oJSON.EventGID, 0)
                    TransId = modData.NZStr(modData.ExecSQLScalar(SQL_1), "")
                    ' ResultMsg is reused to hold the signup URL. The default is
                    ' "?EGID=<id>&RC=<role>"; for example, EventGID 12 with role Member gives
                    ' "?EGID=12&RC=Member". A posted CustomSignupURL replaces it.
                    If Len(oJSON.CustomSignupURL) = 0 Then

                        ResultMsg = "?EGID=" & oJSON.EventGID & "&RC=" & TransId

                    Else

                        ResultMsg = oJSON.CustomSignupURL

                    End If
                    ' Fee rows are seeded only when the event has none yet. The seed adds one row
                    ' per group role, with an empty SubRoleName and Target '{Guest}'.
                    SQL_1 = "SELECT Count(*) FROM tblCtcRegFees WHERE EventGID=" & modData.NZInt(oJSON.EventGID, 0)
                    Dim CheckCnt As Integer = modData.NZInt(modData.ExecSQLScalar(SQL_1), 0)
                    If CheckCnt <= 0 Then

                        SQL_1 = "INSERT INTO tblCtcRegFees (EventGID,RoleName,SubRoleName,Target,CreatedBy,CreatedDate)" &
                                " SELECT GR.GroupID,GR.RoleName,''," &
                                 "'{Guest}'," & modData.SQLQuotes(CurRegID, modData.DBType.DBNumeric) & ",GETDATE()" &
                                " FROM tblCtcGroupRoles GR" &
                                " LEFT JOIN tblCtcRegDetails D ON D.EventGID=GR.GroupID" &
                                " WHERE GR.GroupID=" & modData.NZInt(oJSON.EventGID, 0)
                        modData.ExecSQLNonQuery(SQL_1)

                    End If

                    ' Chooses between updating existing detail rows and inserting a new one,
                    ' depending on whether the event already has details.
                    SQL_1 = "SELECT Count(*) FROM tblCtcRegDetails WHERE EventGID=" & modData.NZInt(oJSON.EventGID, 0)
                    Dim AdmCnt As Integer = modData.NZInt(modData.ExecSQLScalar(SQL_1), 0)

                    If AdmCnt > 0 Then


                        ' The update overwrites every listed column with the posted values;
                        ' WaitingListRole is not among them. CustomSignupURL receives the URL
                        ' built above.
                        SQL_1 = "UPDATE tblCtcRegDetails SET LongDesc=" & modData.SQLQuotes(oJSON.LongDesc, modData.DBType.DBStringN) &
                                 " , Duration=" & modData.SQLQuotes(oJSON.Duration, modData.DBType.DBStringN) &
                                 ", MoreDetailURL=" & modData.SQLQuotes(oJSON.MoreDetailURL, modData.DBType.DBStringN) &
                                 " , CustomSignupURL=" & modData.SQLQuotes(ResultMsg, modData.DBType.DBStringN) &
                                 ", MaxSize=" & modData.SQLQuotes(MaxSize, modData.DBType.DBNumeric) &
                                 " , StartDate=" & modData.SQLQuotes(oJSON.StartDate, modData.DBType.DBDateTime) &
                                 ", EndDate=" & modData.SQLQuotes(oJSON.EndDate, modData.DBType.DBStringN) &
                                 " , RegOpenDate=" & modData.SQLQuotes(oJSON.RegOpenDate, modData.DBType.DBDateTime) &
                                 " , RegCloseDate=" & modData.SQLQuotes(oJSON.RegCloseDate, modData.DBType.DBDateTime) &
                                 " , FinCenter=" & modData.SQLQuotes(oJSON.FinCenter, modData.DBType.DBStringN) &
                                 " , EventType=" & modData.SQLQuotes(oJSON.EventType, modData.DBType.DBStringN) &
                                " WHERE EventGID=" & modData.NZInt(oJSON.EventGID, 0)
                        modData.ExecSQLNonQuery(SQL_1)

                        ResultMsg = "Update Successfully"
                    Else
                        ' A new detail row stores WaitingListRole as well, and CurRegID as
                        ' CreatedBy.
                        SQL_1 = "INSERT INTO tblCtcRegDetails (EventGID,LongDesc,Duration,MoreDetailURL,CustomSignupURL,MaxSize,StartDate,EndDate,RegOpenDate,RegCloseDate,FinCenter,WaitingListRole,EventType,CreatedBy,CreatedDate) VALUES (" &
                       modData.NZInt(oJSON.EventGID, 0) & "," &
                               modData.SQLQuotes(oJSON.LongDesc, modData.DBType.DBStringN) & "," &
                               modData.SQLQuotes(oJSON.Duration, modData.DBType.DBStringN) & "," &
                               modData.SQLQuotes(oJSON.MoreDetailURL, modData.DBType.DBStringN) & "," &
                               modData.SQLQuotes(ResultMsg, modData.DBType.DBStringN) & "," &
                               modData.SQLQuotes(MaxSize, modData.DBType.DBNumeric) & "," &
                               modData.SQLQuotes(oJSON.StartDate, modData.DBType.DBDateTime) & "," &
                               modData.SQLQuotes(oJSON.EndDate, modData.DBType.DBDateTime) & "," &
                               modData.SQLQuotes(oJSON.RegOpenDate, modData.DBType.DBDateTime) & "," &
                               modData.SQLQuotes(oJSON.RegCloseDate, modData.DBType.DBDateTime) & "," &
                               modData.SQLQuotes(oJSON.FinCenter, modData.DBType.DBStringN) & "," &
                               modData.SQLQuotes(oJSON.WaitingListRole, modData.DBType.DBStringN) & "," &
                               modData.SQLQuotes(oJSON.EventType, modData.DBType.DBStringN) & "," &
                               modData.SQLQuotes(CurRegID, modData.DBType.DBNumeric) & ",GETDATE())"
                        modData.ExecSQLNonQuery(SQL_1)

                        ResultMsg = "Update Successfully"

                    End If

                End If

                ' Both paths above set ResultMsg to the confirmation text, so after a logged-in
                ' update this reply is always sent, with the text as both message and data.
                If Len(ResultMsg) > 0 Then
                    modJSON.SendJSON(modJSON.ResultCodes.Success, ResultMsg, ResultMsg)

                End If
            Case "GetCurAttTypes"

                ' Only the group id is passed, falling back to 0 when it is missing.
                GetCurAttTypes(modData.NZInt(oJSON.GroupID, 0))

            Case "LoadAtt"

                Dim AttDate As Date = Nothing

                ' oJSON is treated as a string-keyed dictionary, so an absent AttDate can be
                ' detected without a failing late-bound member read. When AttDate is absent or not
                ' a date, it stays at the Date default value.
                If CType(oJSON, IDictionary(Of String, Object)).ContainsKey("AttDate") Then
                    If IsDate(oJSON.AttDate) Then
                        AttDate = oJSON.AttDate
                    End If
                End If

                ' The contact and group ids are passed exactly as posted, with no NZInt
                ' conversion.
                LoadAtt(oJSON.AttContactID, oJSON.GroupID, oJSON.RefAttContactID, AttDate)

            Case "SaveAtt"

                ' Both the raw JSON text and the parsed payload are passed on.
                SaveAtt(Params, oJSON)

            Case "RegEvent"
                RegEvent(Params, oJSON)

            Case "GetEventSetup"

                GetEventSetup(oJSON)

            Case "GetEventOptions"

                GetEventOptions(oJSON)

            Case "GetEventOptionPricing"

                ' The two flags select the variant. Plain pricing passes (False, False), the Row
                ' action passes (True, False), and the Detailed action passes (False, True).
                GetEventOptionPricing(Params, oJSON, False, False)

            Case "GetEventOptionPricingRow"

                GetEventOptionPricing(Params, oJSON, True, False)

            Case "GetEventOptionPricingDetailed"

                GetEventOptionPricing(Params, oJSON, False, True)

            Case "UpdateRegPayment"
                UpdateRegPayment(oJSON)

            Case "SendConfirmation"

                SendConfirmation(oJSON)

            Case "GetMainRegListing"

                GetMainRegListing(oJSON)

            Case "CancelRegistration"

                CancelRegistration(oJSON)

            Case "GetParticipantListing"

                GetParticipantListing(oJSON)

            Case "GetEvtRegListing"

                GetEvtRegListing(oJSON)

            Case "UpdateRegIndexAllRemarks"

                UpdateRegIndexAllRemarks(oJSON)

            Case "UpdateParticipant"
                UpdateParticipant(oJSON)

        End Select


        ' Keeps the normal path from running into the error handler below.
        Exit Sub

ERR_HANDLER:
        ' The error number, description and full error text are logged at urgent level.
        modSupport.ModuleLog("Error in iEventAttendance.JSON.ashx.ProcessRequest() : " & Err.Number & ", Description: " & Err.Description & ", Error: " & Err.ToString, modLogging.SeverityLvl.ErrorNotifyUrgent)
        ' Every runtime error produces this same generic message under the NoAccess_NoLogin code,
        ' whichever branch failed.
        modJSON.SendJSON(modJSON.ResultCodes.NoAccess_NoLogin, "AJAX Error-Please retry. If this happens again, please inform support.")
    End Sub

End Class
