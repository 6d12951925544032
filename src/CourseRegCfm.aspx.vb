Imports System.Data.SqlClient
Imports IGWebAppSecure
Imports System.Text
Imports iKnowledgeBase.cWikiDB_Interface
Imports iKnowledgeBase.cWikiMedia

Public Class CourseRegCfm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The page content is built only on the first request, not on postback. It fills labels for
    ''' one registration: payment history, paid-up and remaining amounts, registrant groupings, the
    ''' amount payable and the head count.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not IsPostBack Then

            Dim DT As DataTable = Nothing
            Dim RegDT As DataTable = Nothing

            Dim TotalRegAmt As Double = 0
            Dim totpax As Integer = 0


            ' The decryption key joins "EVT" with the path returned by GetReqAppPath. A RID value
            ' yields a registration ID only if it was encrypted with that same prefix and path.
            Dim sControl As String = "EVT" & IGWebAppSecure.Main.GetReqAppPath

            ' 0 is the fallback given to NZInt, so a RID that is absent or does not decrypt to a
            ' number leads the queries below to run with registration 0.
            Dim RegID As Integer = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), sControl), 0)

            Dim sRegID As String = Request.QueryString("RID")

            Dim rid0 As String = ""
            Dim rid1 As String = ""

            Dim payInfo As New StringBuilder
            ' RegID is an Integer, so only digits are joined into the procedure call. The payment
            ' table and the paid-up and remainder labels are filled only when ExecSQLDR returns a
            ' positive count.
            If ExecSQLDR("EXEC [dbo].[spEvt_GetRegPayDetails] " & RegID, DT) > 0 Then
                payInfo.Append("<table style=""width:100%;border-collapse:collapse;""><tbody>")
                payInfo.Append("<tr><th style=""text-align:center; width:150px;"">Pay Type</th><th style=""text-align:center;"">Payment Details</th><th style=""text-align:center;"">Amount Collected</th><th style=""text-align:center;"">Date of Collection</th><th style=""text-align:center;"">Collected By</th></tr>")

                ' The paid-up and remainder totals come from the first row only. Each row,
                ' including the first, still adds its own line to the table.
                Dim Paidup As Double = DT.Rows(0).Item("PaidUpAmount")
                Dim Balance As Double = DT.Rows(0).Item("Remainder")

                For Each col As DataRow In DT.Rows
                    payInfo.Append("<tr>")
                    payInfo.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(col.Item("PayType"), "")) & "</td>")
                    payInfo.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(col.Item("PayDetails2"), "")) & "</td>")
                    ' {0:n} adds group separators and two decimals under the current culture;
                    ' 1234.5 becomes "1,234.50". "SGD $" is literal text.
                    payInfo.Append("<td style=""text-align:center;""> SGD $ " & String.Format("{0:n}", col.Item("PaidAmt")) & "</td>")
                    ' A null RecDate shows the current time, because Now() is the fallback.
                    payInfo.Append("<td style=""text-align:center;"">" & Format(NZDate(col.Item("RecDate"), Now()), "dd-MMM-yyyy HH:mm") & "</td>")
                    payInfo.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(col.Item("DisplayName"), "")) & "</td>")
                    payInfo.Append("</tr>")
                Next
                payInfo.Append("</table>")
                Me.paydetailinfo.Text = payInfo.ToString()
                Me.lblpaidup.Text = String.Format("{0:n}", Paidup)
                Me.lblremainder.Text = String.Format("{0:n}", Balance)
            End If

            Dim groupHtml As New StringBuilder
            Dim grouptotalamt As Double = 0
            Dim GroupTotalPax As Integer = 0

            'Fix for multigroup registration
            Dim EvtGID As Integer = 0
            Dim Email As String = String.Empty
            Dim regIndex As Integer = 0
            ' DT is cleared so the registrant query below fills a fresh table rather than the
            ' payment rows.
            DT = Nothing
            ' Registrant details are read only when tblEvtRegIndexMain holds at least one row for
            ' this registration. With none, the head count and amount payable stay at 0 and the
            ' grouping list stays empty.
            If ExecSQLScalar("SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & RegID) >= 1 Then
                If ExecSQLDR("EXEC [dbo].[spEvt_GetIndividualRegDetails] " & RegID, DT) > 0 Then
                    registrantLbl.InnerText = "The registrant(s) and grouping(s) under this registration are as follows:"
                    ' Every returned row adds 1 to totpax and adds its SumRegAmt to TotalRegAmt.
                    ' Three rows of 50 give a head count of 3 and an amount payable of 150.00.
                    For Each row As DataRow In DT.Rows
                        ' The header labels take their values from rows with RegIndex 1. If
                        ' several rows match, the last one overwrites the earlier ones.
                        If row.Item("RegIndex") = 1 Then 'Only for the main registrant only
                            EvtGID = NZInt(row.Item("EventGID"), 0)
                            Email = NZStr(row.Item("Email1"), "")
                            Me.mainfirstname1.Text = "<strong>" & Server.HtmlEncode(NZStr(row.Item("FirstName"), "") & " " & NZStr(row.Item("LastName"), "")) & "</strong>,"
                            Me.mainfirstname2.Text = "<strong>" & Server.HtmlEncode(NZStr(row.Item("FirstName"), "") & " " & NZStr(row.Item("LastName"), "")) & "</strong>"
                            ' The mobile number is used when present. Tel1 is shown only when
                            ' Mobile is null or empty.
                            If Not String.IsNullOrEmpty(NZStr(row.Item("Mobile"), "")) Then
                                Me.maincontactno1.Text = Server.HtmlEncode(NZStr(row.Item("Mobile"), ""))
                            Else
                                Me.maincontactno1.Text = Server.HtmlEncode(NZStr(row.Item("Tel1"), ""))
                            End If
                            Me.eventname1.Text = Server.HtmlEncode(NZStr(row.Item("GroupName"), ""))
                            Me.eventname2.Text = Server.HtmlEncode(NZStr(row.Item("GroupName"), ""))
                            Me.eventname3.Text = Server.HtmlEncode(NZStr(row.Item("GroupName"), ""))
                        End If
                        totpax = totpax + 1
                        TotalRegAmt = TotalRegAmt + NZDbl(row.Item("SumRegAmt"), 0)
                        ' Only rows whose FieldName is "Course" and whose FieldVal is non-empty
                        ' produce output. Each such row gets its own table, with the name in
                        ' last-then-first order.
                        If NZStr(row.Item("FieldName"), "") = "Course" And NZStr(row.Item("FieldVal"), "") <> "" Then
                            groupHtml.Append("<table style=""width:100%;margin-bottom:20px;""><thead>")
                            groupHtml.Append("<tr><th style=""text-align:center; width:150px;"">Full Name</th><th style=""text-align:center;"">Mobile</th><th style=""text-align:center;"">NRIC/FIN</th><th style=""text-align:center;"">Category</th><th style=""text-align:center;"">Amount</th></tr>")
                            groupHtml.Append("</thead><tbody>")
                            groupHtml.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(row.Item("LastName"), "") & " " & NZStr(row.Item("FirstName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(row.Item("Mobile"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(row.Item("EntityKey"), "")) & "</td>")
                            ' This amount is the raw Double and not {0:n} formatted, so 150 shows
                            ' as "$150", not "$150.00".
                            groupHtml.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(row.Item("Category"), "")) & "</td><td style=""text-align:center;"">$" & NZDbl(row.Item("SumRegAmt"), 0) & "</td></tr>")
                            groupHtml.Append("</tbody></table>")
                        End If
                    Next
                    groupinglist.Text = groupHtml.ToString()
                End If
            End If

            ''END of Multigroup snippet

            Me.regid1.Text = RegID
            Me.regid2.Text = RegID
            ' The amount payable is the sum of the registrant rows' SumRegAmt, not the
            ' PaidUpAmount from the payment query.
            Me.amtpayable1.Text = String.Format("{0:n}", TotalRegAmt)
            Me.amtpayable2.Text = String.Format("{0:n}", TotalRegAmt)
            Me.totalpax.Text = totpax
            ' Client script can read the decrypted registration number as window.RID.RegID.
            ' Because RegID is an Integer, only a number is written into the script.
            Me.headjs.Text = "<script type='text/javascript'>window.RID={ ""RegID"": " & RegID & " };</script>"

        End If

    End Sub

End Class
