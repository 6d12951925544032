' Serves AJAX requests from the community outreach visit pages and answers them in JSON. Each
' request must carry a web part context and a "data" field. That field is parsed into a late-bound
' object, and its ID and AccessKey are checked through a stored procedure that returns a role ID
' and a display name. The role ID and name then feed the chosen Action: GetVisitList reads the
' current visit and its assigned units, and UpdateVisit saves one unit's details. Each path ends
' by sending a JSON reply, including the error handler.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Serialization
Imports JsonFx.Json
Imports System.Dynamic

Public Class CommOutreach_JSON
    Implements System.Web.IHttpHandler, System.Web.SessionState.IReadOnlySessionState
    Private JR As New JsonFx.Json.JsonReader
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' Any runtime error below jumps to EH, which logs it and replies with NoAccess_NoLogin;
        ' this includes a late-bound lookup of a property that the posted JSON lacks.
        On Error GoTo EH
        PreprocessWebPart(context, Nothing, False)
        ' Requests where preprocessing left no WebPartID in the request items are refused before
        ' the body is read.
        If Len(NZStr(HttpContext.Current.Items("WebPartID"), "")) <= 0 Then SendJSON(ResultCodes.NoAccess, "AJAX Error") : Exit Sub
        Dim JSONObj As Object, VolKey As String, VolID As String
        Dim JR As New JsonFx.Json.JsonReader, RetCode As Integer, ErrMsg As String
        Dim JSONString As String = context.Request.Form("data")
        ' When the form has no "data" field, the same field is taken from the raw POST through the
        ' cross-domain helper.
        If JSONString Is Nothing Then JSONString = GetPOSTParams_IECrossDomain_BugFix(context.Request).Item("data")
        ' JSONObj is a plain Object, so members such as ID, AccessKey and UnitInfo are resolved
        ' only at run time.
        JSONObj = JR.Read(JSONString)		'read the json string passed
        ModuleLog("iEventAttendance.CommOutreach_JSON.ProcessRequest (" & context.Request.Params("Action") & "): " & Len(JSONString) & " chars")
        VolID = JSONObj.ID : VolKey = JSONObj.AccessKey		'get key DB's
        ' From here on, RetCode holds the validated role ID and ErrMsg holds the caller's display
        ' name; both are passed into the Action queries.
        RetCode = 0 : ErrMsg = ""
        ' Len of Nothing is 0, so a missing ID or key falls through to BadParams.
        If Len(VolID) > 0 And Len(VolKey) > 0 Then	'validate access
            Dim SQL As String, dt As DataTable
            SQL = "DECLARE @PersonalRoleID int, @DispName nvarchar(150), @RetMsg nvarchar(500); " &
                  "EXEC dbo.spCO_ValidateAccess " & SQLQuotes(VolID, DBType.DBStringN) & "," & SQLQuotes(VolKey, DBType.DBStringN) & ",@PersonalRoleID OUTPUT, @DispName OUTPUT, @RetMsg OUTPUT; " &
                  "SELECT @PersonalRoleID AS PersonalRoleID, @DispName AS DispName, @RetMsg AS RetMsg;"
            dt = Nothing
            ' A result from ExecSQLDR that is not positive means no row came back, and that is
            ' treated as a bad ID/key pair.
            If ExecSQLDR(SQL, dt) > 0 Then
                RetCode = NZInt(dt.Rows(0)("PersonalRoleID"), 0)
                ErrMsg = NZStr(dt.Rows(0)("DispName"), "")
                ' A role ID of zero or less is a refusal, including a null that NZInt turns into
                ' 0; the procedure's RetMsg is passed on to the client.
                If RetCode <= 0 Then SendJSON(ResultCodes.NoAccess, "AJAX Error: " & NZStr(dt.Rows(0)("RetMsg"), "")) : Exit Sub
            Else
                SendJSON(ResultCodes.NoAccess, "Invalid ID/AccessKey provided.") : Exit Sub
            End If
        Else
            SendJSON(ResultCodes.BadParams, "AJAX Error-No ID/AccessKey provided.") : Exit Sub
        End If
        Select Case context.Request.Params("Action")
            Case "GetVisitList"
                '-----------------------------------------------------------
                Dim SQL As String, dt As DataTable, unit_dt As DataTable
                Dim GroupCode As String, VisitID As Integer
                ' A null GroupingCode becomes an empty string before it is quoted into both
                ' queries.
                unit_dt = Nothing : dt = Nothing : GroupCode = NZStr(JSONObj.GroupingCode, "")
                SQL = "SELECT VisitID, ShortDescription, VisitRemarks, AddrPart, GETDATE() AS CurDBDate FROM dbo.tfCO_GetVisitInfo(" & SQLQuotes(GroupCode, DBType.DBStringN) & "," & RetCode & ");"
                dt = Nothing
                If ExecSQLDR(SQL, dt) <= 0 Then SendJSON(ResultCodes.NoData, "There are no visits configured for this time period (Please check with support if you feel this is in error)") : Exit Sub
                ' Only the first visit row is used: its VisitID keys the unit query, and its
                ' fields fill the header of the reply.
                VisitID = NZInt(dt.Rows(0)("VisitID"), 0)
                SQL = "SELECT * FROM dbo.tfCO_GetVisitUnitData(" & VisitID & "," & RetCode & "," & SQLQuotes(GroupCode, DBType.DBStringN) & ") ORDER BY UnitNo;"
                unit_dt = Nothing
                ' A visit with no units for this role stops here with NoData, so the client never
                ' gets an empty UnitData.
                If ExecSQLDR(SQL, unit_dt) <= 0 Then SendJSON(ResultCodes.NoData, "You have not been assigned any units to visit (Please check with support if you feel this is in error)") : Exit Sub
                Dim outdata As Object, JSONtbl As JSONRetTbl
                outdata = New ExpandoObject
                ' A null database date falls back to the web server's clock; the time follows a
                ' literal T with milliseconds, for example T14:05:09.123.
                outdata.CurDBDate = Format(NZDate(dt.Rows(0)("CurDBDate"), Now), "yyyy-MM-ddTHH:mm:ss.fff")
                outdata.MyRoleID = RetCode
                outdata.MyName = ErrMsg
                outdata.GroupingCode = GroupCode
                outdata.PostalCode = GroupCode      'this is here for old dysfunctional versions that call it PostalCode, whereas we need a more generic name that can be used in a multitude of ways
                outdata.VisitID = VisitID
                outdata.ShortDescription = NZStr(dt.Rows(0)("ShortDescription"), "")
                outdata.VisitRemarks = NZStr(dt.Rows(0)("VisitRemarks"), "")
                outdata.AddrPart = NZStr(dt.Rows(0)("AddrPart"), "")
                ' The unit rows go out as a JSONRetTbl built from unit_dt with the flag set to
                ' True.
                JSONtbl = New JSONRetTbl(unit_dt, True)
                outdata.UnitData = JSONtbl
                SendJSON_Dynamic(ResultCodes.Success, , outdata)
                '-----------------------------------------------------------
            Case "UpdateVisit"
                '-----------------------------------------------------------
                Dim SQL As String, dt As DataTable
                dt = Nothing
                ' The caller's role ID and display name are passed alongside the unit fields.
                ' Success, LastUpdateDate and RetMsg come back together in one selected row.
                SQL = "DECLARE @Success bit, @LastUpdateDate datetime, @RetMsg nvarchar(500); " &
                       "EXEC dbo.spCO_UpdateVisitInfo " & SQLQuotes(NZStr(JSONObj.GroupingCode, ""), DBType.DBStringN) & "," & SQLQuotes(NZStr(JSONObj.UnitInfo.UnitNo, ""), DBType.DBStringN) &
                             "," & RetCode & "," & SQLQuotes(ErrMsg, DBType.DBStringN) & "," & SQLQuotes(NZStr(JSONObj.UnitInfo.Title, ""), DBType.DBStringN) & "," & SQLQuotes(NZStr(JSONObj.UnitInfo.FirstName, ""), DBType.DBStringN) &
                             "," & SQLQuotes(NZStr(JSONObj.UnitInfo.LastName, ""), DBType.DBStringN) & "," & SQLQuotes(NZStr(JSONObj.UnitInfo.Sex, ""), DBType.DBStringN) &
                             "," & SQLQuotes(NZStr(JSONObj.UnitInfo.Race, ""), DBType.DBStringN) & "," & SQLQuotes(NZStr(JSONObj.UnitInfo.Religion, ""), DBType.DBStringN) &
                             "," & SQLQuotes(NZStr(JSONObj.UnitInfo.ContactNo, ""), DBType.DBStringN) & "," & SQLQuotes(NZStr(JSONObj.UnitInfo.Email, ""), DBType.DBStringN) &
                             "," & SQLQuotes(NZStr(JSONObj.UnitInfo.SpokenLang, ""), DBType.DBStringN) & "," & SQLQuotes(NZStr(JSONObj.UnitInfo.FamilyGroup, ""), DBType.DBStringN) &
                             "," & SQLQuotes(NZStr(JSONObj.UnitInfo.Responsiveness, ""), DBType.DBStringN) &
                             "," & SQLQuotes(NZStr(JSONObj.UnitInfo.Remarks, ""), DBType.DBStringN) & "," & SQLQuotes(NZStr(JSONObj.UnitInfo.VisitResult, ""), DBType.DBStringN) &
                       ",@Success OUTPUT,@LastUpdateDate OUTPUT,@RetMsg OUTPUT; " &
                       "SELECT @Success AS Success,@LastUpdateDate AS LastUpdateDate,@RetMsg AS RetMsg;"
                If ExecSQLDR(SQL, dt) > 0 Then
                    ' Success is a bit that NZInt turns into 1 or 0, and any nonzero value counts
                    ' as True here.
                    If NZInt(dt.Rows(0)("Success"), 0) Then
                        ' The saved time goes back as the third argument, in the same text format
                        ' as CurDBDate.
                        SendJSON(ResultCodes.Success, NZStr(dt.Rows(0)("RetMsg"), ""), Format(dt.Rows(0)("LastUpdateDate"), "yyyy-MM-ddTHH:mm:ss.fff")) : Exit Sub
                    Else
                        SendJSON(ResultCodes.NoAccess, NZStr(dt.Rows(0)("RetMsg"), "")) : Exit Sub
                    End If
                Else
                    SendJSON(ResultCodes.NoResults, "Could not save unit data (Please check with support)") : Exit Sub
                End If
                '-----------------------------------------------------------
            Case Else
                ' Any other Action, including a missing one, gets Error_InvalidParams.
                SendJSON(ResultCodes.Error_InvalidParams, "AJAX Error-Invalid Action.")
        End Select
        ' Stops the normal path from running on into EH.
        Exit Sub
EH:
        ModuleLog("Error in iEventAttendance.CommOutreach_JSON.ProcessRequest() : " & Err.Number & ", Description: " & Err.Description & ", Error: " & Err.ToString, SeverityLvl.ErrorNotifyUrgent)
        SendJSON(ResultCodes.NoAccess_NoLogin, "AJAX Error-Please retry. If this happens again, please inform support.")
    End Sub
    ''' <summary>
    ''' Returning False makes ASP.NET build a new handler instance for each request.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class
