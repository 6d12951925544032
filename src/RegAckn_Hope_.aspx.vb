' On the first request only, the page gets an encrypted registration ID from the query string, or
' from the session when the query string has none, and decrypts it with a passphrase built from
' the application path. It then runs two queries keyed on that ID. The first builds an HTML table
' of payment records and reads the paid-up total. The second fills the registrant's contact
' labels, the participant count and the summed registration amount. A closing script block passes
' the ID and the paid-up total to client script; the two queries share one DataTable variable,
' cleared between them.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web.UI
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Calendar
Imports iEventAttendance.modData
Imports iEventAttendance.modLogging
Imports iEventAttendance.modMail
Imports iEventAttendance.modSupport
Imports System.Web

Public Class RegAckn_Hope_
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' All work sits inside the non-postback branch, so postbacks leave the controls untouched by
    ''' this handler.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        If Not IsPostBack = True Then

            Dim intGst As Integer = 0
            Dim intRes As Integer = 0
            Dim dtRegRA As DataTable = Nothing
            Dim dtRegGst As DataTable = Nothing


            Dim intRegHID As Integer = 0
            Dim strFileName As String = String.Empty
            Dim strTxt As String = String.Empty
            Dim intRegidx As Integer = 0
            Dim intSdtState As Integer = 0
            Dim intGID As Integer = 0

            Dim dblipaid As Double = 0.0

            Dim sbRAContents As New System.Text.StringBuilder
            Dim sbRAItem As New System.Text.StringBuilder


            ' These are Doubles despite the prefix; if no payment rows come back they stay 0, and
            ' the script block then emits 0.00.
            Dim decPaidUpAmt As Double = 0.00
            Dim decBal As Double = 0.00

            ''SET Passphrase
            Dim strPassPhrase As String = "EVT" & IGWebAppSecure.Main.GetReqAppPath()

            ' A missing query value becomes an empty string, which triggers the session fallback;
            ' that fallback is logged at error-notify level.
            Dim strEncRID As String = NZStr(Request.QueryString("RID"), "")
            If Len(strEncRID) = 0 Then
                strEncRID = NZStr(HttpContext.Current.Session("EvtEncRID"), "")
                ModuleLog("RegAckn_Hope_ : WARNING - no RID from QS, falling back to session variable!", SeverityLvl.ErrorNotify, False, False)
            End If
            ' NZInt turns the decrypted text into an integer, falling back to 0, and both queries
            ' below then run with that ID.
            Dim intRID As Integer = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(strEncRID, strPassPhrase), 0)
            ModuleLog("RegAckn_Hope_ : This is the RID for RegAckn_Hope_ Page : " & intRID & " | Decrypt : " & Request.QueryString("RID"), SeverityLvl.DebugInfo, False, False)


            Dim strSQLPay As String = "EXEC [dbo].[spEvt_GetRegPayDetails] " & intRID

            ' The payment table and the collected amount are built only when the call returns a
            ' count above zero.
            If ExecSQLDR(strSQLPay, dtRegRA, 240, False) > 0 Then

                sbRAItem.Append("<table style=""width:100%;border-collapse:collapse;""><tbody>")
                sbRAItem.Append("<tr><th style=""text-align:center; width:150px;"">Pay Type</th><th style=""text-align:center;"">Payment Details</th><th style=""text-align:center;"">Amount</th><th style=""text-align:center;"">Registration Date</th><th style=""text-align:center;"">Collected By</th></tr>")

                ' Both totals are read from the first row alone; these columns in later rows are
                ' ignored.
                decPaidUpAmt = dtRegRA.Rows(0)("PaidUpAmount")
                decBal = dtRegRA.Rows(0)("Remainder")

                For Each row As DataRow In dtRegRA.Rows

                    sbRAItem.Append("<tr>")
                    sbRAItem.Append("<td style=""text-align:center;"">" & HttpUtility.HtmlEncode(NZStr(row("PayType"), "")) & "</td>")
                    sbRAItem.Append("<td style=""text-align:center;"">" & HttpUtility.HtmlEncode(NZStr(row("PayDetails2"), "")) & "</td>")
                    ' The n format gives two decimals and group separators, so 1234.5 shows as SGD
                    ' $ 1,234.50.
                    sbRAItem.Append("<td style=""text-align:center;""> SGD $ " & String.Format("{0:n}", row("PaidAmt")) & "</td>")
                    ' A missing record date is shown as the current server time.
                    sbRAItem.Append("<td style=""text-align:center;"">" & Format(NZDate(row("RecDate"), Now), "dd-MMM-yyyy HH:mm") & "</td>")
                    sbRAItem.Append("<td style=""text-align:center;"">" & HttpUtility.HtmlEncode(NZStr(row("DisplayName"), "")) & "</td>")
                    sbRAItem.Append("</tr>")

                Next
                sbRAItem.Append("</table>")

                paydetailinfo.Text = sbRAItem.ToString
                lblamtcollect.Text = String.Format("{0:n}", decPaidUpAmt)

            End If
            ' The table is cleared so the second query starts with an empty variable.
            dtRegRA = Nothing

            'get data from tblEvtRegIndexMain for NRIC, Display name, email address and contact number
            Dim strSQLField As String = "SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & intRID
            ' The joined query runs only when at least one main index row exists for this ID.
            If ExecSQLScalar(strSQLField, 240, False) >= 1 Then

                ''All Registrations - Counter & Total Amount
                '' use this query as query filters out not only $0 amount but also any Category (zero Amount) records, for accurate pax count
                strSQLField = "SELECT G.GroupName,M.RegIndex,M.EventGID,M.IndexCategory,M.DisplayName,M.Email,M.Mobile,M.EntityKey,M.EntityKeyType," &
                "ISNULL(A.RegAmt ,0.00) AS RegAmt " &
                "FROM tblEvtRegIndexMain M " &
                "INNER JOIN tblEvtRegIndexAll A ON M.RegID=A.RegID AND M.RegIndex=A.RegIndex " &
                "INNER JOIN tblCtcGroups G ON G.GroupID=M.EventGID " &
                "WHERE M.RegID=" & intRID & " AND (A.RegAmt>0 OR (M.RegIndex=1 AND A.FieldName LIKE '%Category%'))"

                If ExecSQLDR(strSQLField, dtRegRA, 240, False) > 0 Then
                    For Each rowGst As DataRow In dtRegRA.Rows

                        intGst += 1

                        ' Rows with RegIndex 1 fill the registrant labels, and intRes counts them.
                        If rowGst("RegIndex") = 1 Then
                            intRes += 1
                            lbleventtitle.Text = NZStr(rowGst("GroupName"), "")
                            lblregistrant.Text = HttpUtility.HtmlEncode(NZStr(rowGst("DisplayName"), ""))
                            lbldisplayname.Text = HttpUtility.HtmlEncode(NZStr(rowGst("DisplayName"), ""))
                            lblemail.Text = HttpUtility.HtmlEncode(NZStr(rowGst("Email"), ""))
                            lblcontact.Text = HttpUtility.HtmlEncode(NZStr(rowGst("Mobile"), ""))
                            lblnric.Text = HttpUtility.HtmlEncode(NZStr(rowGst("EntityKey"), ""))
                        End If

                        ' Until a RegIndex 1 row has been seen, every row overwrites the labels.
                        ' With no such row, the last row's details remain.
                        If intRes < 1 Then

                            lbleventtitle.Text = NZStr(rowGst("GroupName"), "")
                            lblregistrant.Text = HttpUtility.HtmlEncode(NZStr(rowGst("DisplayName"), ""))
                            lbldisplayname.Text = HttpUtility.HtmlEncode(NZStr(rowGst("DisplayName"), ""))
                            lblemail.Text = HttpUtility.HtmlEncode(NZStr(rowGst("Email"), ""))
                            lblcontact.Text = HttpUtility.HtmlEncode(NZStr(rowGst("Mobile"), ""))
                            lblnric.Text = HttpUtility.HtmlEncode(NZStr(rowGst("EntityKey"), ""))

                        End If

                        ''BugFix to be #RA1 only! subtract 1 from display counter if IndexCategory is NULL to avoid calculated pax #
                        If NZStr(rowGst("IndexCategory"), "") = "" Then intGst -= 1

                        ' The sum includes every returned row, including rows whose empty category
                        ' was dropped from the count.
                        dblipaid += NZDbl(rowGst("RegAmt"), 0)

                    Next
                    ' For example, three rows where one has an empty IndexCategory give a pax of
                    ' 2, while the payable still adds all three amounts.
                    lblpax.Text = intGst.ToString
                    lblpayable1.Text = String.Format("{0:n}", dblipaid)
                    lblpayable2.Text = String.Format("{0:n}", dblipaid)
                    ' The same prefixed ID is written to two labels, just as the payable is
                    ' written to two.
                    lblregid1.Text = "MR" & intRID.ToString
                    lblregid2.Text = "MR" & intRID.ToString

                End If
            End If
            ' Invariant culture keeps a dot as the decimal separator whatever the server culture,
            ' so 150.5 becomes 150.50 and stays a valid script number.
            headjs.Text = "<script type='text/javascript'>window.RID={ ""RegID"": " & intRID & " };window.PaidUp={ ""PaidUpAmount"": " & NZStr(decPaidUpAmt.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture), "") & "};</script>"

        End If

    End Sub

End Class
