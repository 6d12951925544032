''' <summary>
''' On first load only, this page decrypts the registration ID from the RID query value, using a key
''' built from "EVT" plus the application path. It then confirms that a main registration row exists
''' and loads that registration's index rows, joined to their amounts and event group. The row with
''' RegIndex 1 fills the registrant labels. Rows are counted as participants unless they have no
''' category, and their amounts are summed into the payable total. Postbacks change nothing.
''' </summary>
Public Class Confirmation_Hope
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not IsPostBack Then
            Dim dtRegDetails As DataTable = Nothing
            Dim strError As String = String.Empty
            Dim intRegCount As Integer = 0
            Dim totalAmountPayable As Double = 0.0
            Dim datakey As String = "EVT" & IGWebAppSecure.Main.GetReqAppPath()
            ' A missing or undecryptable RID falls back to 0, which the existence check below then
            ' tests like any other ID.
            Dim regID As Integer = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), datakey), 0)

            ModuleLog("iEvt-Confirmation_Hope : This is the RID for Confirmation Page : " & regID & " | Decrypt : " & Request.QueryString("RID"), SeverityLvl.DebugInfo, False, False)
            ' If no main row exists, the detail query is skipped and every label keeps its markup
            ' default.
            If ExecSQLScalar("SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & regID, 240, False, "") >= 1 Then

                ' The filter keeps priced rows plus the index-1 Category field row, so the main
                ' registrant still appears when the registration is free; a participant with
                ' several priced fields returns several rows.
                If ExecSQLDR("SELECT G.GroupName,M.RegIndex,M.EventGID,M.IndexCategory,M.DisplayName,M.Email,M.Mobile,M.EntityKey,M.EntityKeyType,ISNULL(A.RegAmt ,0.00) AS RegAmt " & _
                             "FROM tblEvtRegIndexMain M INNER JOIN tblEvtRegIndexAll A ON M.RegID=A.RegID AND M.RegIndex=A.RegIndex " &
                                                "INNER JOIN tblCtcGroups G ON G.GroupID=M.EventGID " & _
                                                "WHERE M.RegID=" & regID & " AND (A.RegAmt>0 OR (M.RegIndex=1 AND A.FieldName LIKE '%Category%'))", dtRegDetails, 240, False, "") > 0 Then

                    For Each dr As DataRow In dtRegDetails.Rows
                        intRegCount += 1
                        ' If index 1 returns more than one row, the last row's values are the ones
                        ' left in the labels.
                        If dr("RegIndex") = 1 Then 'If the index = 1 meaning the main pax
                            lbleventtitle.Text = NZStr(dr("GroupName"), "")
                            lblregistrant.Text = System.Web.HttpUtility.HtmlEncode(NZStr(dr("DisplayName"), ""))
                            lbldisplayname.Text = System.Web.HttpUtility.HtmlEncode(NZStr(dr("DisplayName"), ""))
                            lblemail.Text = System.Web.HttpUtility.HtmlEncode(NZStr(dr("Email"), ""))
                            lblcontact.Text = System.Web.HttpUtility.HtmlEncode(NZStr(dr("Mobile"), ""))
                            lblnric.Text = System.Web.HttpUtility.HtmlEncode(NZStr(dr("EntityKey"), ""))
                        End If
                        ' A blank category undoes the increment, so three rows with one blank give
                        ' a pax count of 2, while that row's amount is still added.
                        If NZStr(dr("IndexCategory"), "") = "" Then
                            intRegCount -= 1
                        End If

                        totalAmountPayable += NZDbl(dr("RegAmt"), 0)

                    Next

                    lblpax.Text = intRegCount.ToString()
                    ' The "n" format uses the current culture's grouping and two decimals, so
                    ' 1234.5 shows as something like "1,234.50".
                    lblpayable1.Text = String.Format("{0:n}", totalAmountPayable)
                    lblpayable2.Text = String.Format("{0:n}", totalAmountPayable)
                    ' The shown reference is the numeric ID with an "MR" prefix, so 57 becomes
                    ' "MR57".
                    lblregid1.Text = "MR" & regID.ToString
                    lblregid2.Text = "MR" & regID.ToString
                End If
            End If
        End If
    End Sub

End Class
