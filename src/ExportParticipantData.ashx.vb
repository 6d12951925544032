Imports BizCubeMain.modMain
Imports System.Web
Imports System.Web.Services
Imports System.IO
Public Class ExportParticipantData
    Implements System.Web.IHttpHandler

    ''' <summary>
    ''' Exports only the successful registrations for the EGID group, taking personal details from
    ''' the role linked by RoleID rather than from the registration itself.
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim Fld, FldL, Sql, FileName As String
        Dim Dt As DataTable
        Dim Dr As DataRow
        Dim GID As Integer

        ' A missing EGID falls back to 0, so the GID > 0 check stops all work and nothing is sent.
        GID = NZInt(context.Request.QueryString("EGID"), 0)
        Dt = Nothing
        Fld = ""
        FldL = ""
        Sql = ""

        ' for extra optional fields, put all within parentheses as a sub-query. Otherwise when there is no matching rows an empty set will be returned 
        If GID > 0 Then 'check event group is valid
            If ExecSQLDR("SELECT DISTINCT FieldName FROM tblCtcRegistration R INNER JOIN tblCtcRegOth O ON R.RegID=O.RegID WHERE R.EventGID=" + CStr(GID) + " ORDER BY FieldName", Dt, 0, False, "") > 0 Then
                For Each Dr In Dt.Rows
                    Fld = NZStr(Dr.Item("FieldName"), "")
                    ' Each non-empty name adds one correlated sub-query column, with commas only
                    ' between them; names Diet then Shirt give (SELECT ... 'Diet') AS Diet,(SELECT
                    ' ... 'Shirt') AS Shirt.
                    If Len(Fld) > 0 Then FldL += CStr(IIf(Len(FldL) > 0, ",", "")) + "(SELECT FieldData FROM tblCtcRegOth O WHERE R.RegID=O.RegID AND O.FieldName=" + SQLQuotes(Fld, DBType.DBStringN) + ") AS " + SanitizeField(Fld, 50, True)
                Next
            End If

            ' Since the WHERE keeps only Status C, the CASE always gives Success. The INNER JOIN
            ' on L drops registrations whose CreatedBy has no vwCtcPRoles row. The LEFT JOIN on
            ' RoleID keeps registrations that have no role and leaves their PR columns NULL.
            Sql = "SELECT DISTINCT R.RegID, G.GroupName, R.RegRoleName, PR.Title, PR.LastName AS Surname, PR.FirstName AS GivenName, PR.MiddleName AS ChristianName, PR.OtherName, PR.DisplayName, R.DisplayName AS [WaterBap DisplayName] , PR.Email1, PR.Tel1, PR.Sex, PR.BirthDate, PR.Mobile, PR.EntityKey, " +
                "CASE WHEN R.Status='C' THEN 'Success' WHEN R.Status='A' THEN 'Confirmed' ELSE 'Fail' END AS [Status], R.ResultMsg, L.DisplayName AS SubmittedBy, R.CreatedDate AS SubmittedDate" + CStr(IIf(Len(FldL) > 0, "," + FldL, "")) +
                " FROM tblCtcRegistration R LEFT JOIN vwCtcPRoles PR ON R.RoleID=PR.RoleID" +
                " INNER JOIN tblCtcGroups G ON R.EventGID=G.GroupID" +
                " INNER JOIN vwCtcPRoles L ON L.LoginID=R.CreatedBy" +
                " WHERE R.EventGID=" + CStr(GID) +
                " AND R.Status='C'"

            ' This clears the field-name table, so a result is sent only when the main query fills
            ' Dt.
            Dt = Nothing
            ExecSQLDR(Sql, Dt, 0, False, "")
            If Dt IsNot Nothing Then
                FileName = NZStr(context.Request.QueryString("FN"), "") ' downloaded file name, if not specified, use "EventRegList.csv"
                If Len(FileName) = 0 Then FileName = "EventRegList"
                ' Report becomes Report.csv, and Report.txt becomes Report.txt.csv.
                If Path.GetExtension(FileName) <> ".csv" Then FileName = FileName + ".csv"

                mSendCSV(Dt, FileName, True)

            End If
        End If
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            ' With False, a new handler instance serves each request.
            Return False
        End Get
    End Property

End Class
