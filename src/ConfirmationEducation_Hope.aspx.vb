' Shows the confirmation receipt for one event registration, identified by an encrypted RID in the
' query string. On the first load it decrypts the RID and checks that the registration exists. It
' then fills the registrant, category and fee labels from one grouped query, and the admin contact
' labels from a second query. Both queries share the same DataTable variable. Postbacks leave the
' labels as view state restored them.
Imports BizCubeMain.ctcModule.modTemplate
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class ConfirmationEducation_Hope
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not IsPostBack Then

            Dim dt As DataTable = Nothing
            Dim sqlstr As String = String.Empty
            Dim strAppPath As String = "", strSQL = ""
            Dim counter As Integer = 0, totalfees As Double = 0.0, regid As Integer = 0

            '-- Read Request : Only needed RID parameter.
            strAppPath = "EVT" & IGWebAppSecure.Main.GetReqAppPath()
            ' The decryption key is "EVT" plus the app path, so an RID made under another app path
            ' will not decode. NZInt turns a failed or non-numeric result into 0.
            regid = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), strAppPath), 0)
            ModuleLog("iEvt-Confirmation_Hope : This is the RID for Confirmation Page : " + CStr(regid) + " | Decrypt : " + Request.QueryString("RID"), modLogging.SeverityLvl.DebugInfo, False, False)
            '# Validate this is a legit RID...
            strSQL = "SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & regid
            ' Everything below runs only when at least one main-index row has this RegID.
            ' Otherwise the labels keep their markup defaults.
            If ExecSQLScalar(strSQL, 240, False, "") >= 1 Then

                'get the necessary details for the receipt
                sqlstr = "SELECT G.GroupName,M.RegIndex,M.EventGID,M.IndexCategory,O.Description AS Category,M.LastName,M.FirstName,M.DisplayName,M.Email,M.Mobile,M.EntityKey,M.EntityKeyType,ISNULL(SUM(A.RegAmt) ,0.00) AS RegAmt " &
                          "FROM tblEvtRegIndexMain M INNER JOIN tblEvtRegIndexAll A ON M.RegID=A.RegID AND M.RegIndex=A.RegIndex INNER JOIN tblCtcGroups G ON G.GroupID=M.EventGID " &
                          "LEFT JOIN tblEvtSetupOptions O ON M.EventGID=O.EventGID AND M.IndexCategory=O.FieldVal " &
                          "WHERE M.RegID=" & regid & " AND (A.RegAmt<>0 OR (M.RegIndex=1 AND A.FieldName LIKE '%Category%')) " &
                          "GROUP BY G.GroupName,M.RegIndex,M.EventGID,M.IndexCategory,O.Description,M.LastName,M.FirstName,M.DisplayName,M.Email,M.Mobile,M.EntityKey,M.EntityKeyType"

                ' The query returns one row per registrant index. It keeps indexes with a non-zero
                ' amount, plus the main registrant (index 1) when a Category field exists, even if
                ' that registration is free. ExecSQLDR fills dt and returns the row count.
                If ExecSQLDR(sqlstr, dt, 240, False, "") > 0 Then

                    For Each r As DataRow In dt.Rows
                        counter += 1

                        ' Only the index-1 row sets the labels. Without a category it sets just
                        ' the display name. With a category it sets the full receipt block.
                        If r("RegIndex") = 1 And NZStr(r("IndexCategory"), "") = "" Then
                            lblregistrant.Text = Server.HtmlEncode(NZStr(r("DisplayName"), ""))
                        ElseIf r("RegIndex") = 1 And NZStr(r("IndexCategory"), "") <> "" Then
                            lblregistrant.Text = Server.HtmlEncode(NZStr(r("DisplayName"), ""))
                            lbleventtitle.Text = Server.HtmlEncode(NZStr(r("GroupName"), ""))
                            lblsurname.Text = Server.HtmlEncode(NZStr(r("LastName"), ""))
                            lblgivenname.Text = Server.HtmlEncode(NZStr(r("FirstName"), ""))
                            lblcategory.Text = Server.HtmlEncode(NZStr(r("Category"), ""))
                            ' "{0:n}" uses the current culture's grouping with two decimals, e.g.
                            ' 1500 becomes "1,500.00".
                            lblfees.Text = String.Format("{0:n}", NZDbl(r("RegAmt"), 0))
                        End If

                        If (NZStr(r("IndexCategory"), "") = "") Then counter -= 1
                        ' Every returned row adds to the total, including index 1. For example,
                        ' 150 for index 1 plus 50 for index 2 shows "200.00".
                        totalfees += NZDbl(r("RegAmt"), 0)
                    Next
                    lbltotalfees.Text = String.Format("{0:n}", totalfees)
                    ' The displayed registration number is the decrypted RegID with an "MR"
                    ' prefix.
                    lblregid.Text = "MR" + regid.ToString()

                End If

                '=== Get the admin details ===
                sqlstr = "SELECT R.Email1 AS AdminEmail,R.Mobile AS AdminMobile " &
                         "FROM tblCtcPersons P INNER JOIN tblCtcRoles R ON P.PersonID=R.PersonID " &
                         "INNER JOIN tblCtcRoleTags RT ON R.RoleID=RT.RoleID " &
                         "INNER JOIN tblCtcGroupRoles GR ON RT.TagName = GR.TagName " &
                         "WHERE GR.GroupID=(SELECT TOP 1 EventGID FROM tblEvtRegIndexMain WHERE RegID=" & regid & ") AND GR.GroupRoleBitMask & 4=4 AND LEN(P.DisplayName)>0"

                ' The admins come from the roles tagged on the event's group whose group-role
                ' bitmask has bit 4 set. Each row overwrites the labels, so the last row returned
                ' is the one shown.
                If ExecSQLDR(sqlstr, dt, 240, False, "") > 0 Then

                    For Each row As DataRow In dt.Rows

                        lbladminemail.Text = NZStr(row("AdminEmail"), "")
                        lbladmincontact.Text = NZStr(row("AdminMobile"), "")

                    Next

                End If

            End If

        End If

    End Sub

End Class
