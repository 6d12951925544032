Imports System.Text

''' <summary>
''' Builds the acknowledgement view for one registration: its payment history, paid-up and remaining
''' amounts, the main registrant's contact details, per-course registrant tables and totals, all
''' keyed by the registration ID in the query string.
''' </summary>
Public Class CourseRegAck
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The page is filled only on the first request; a postback runs none of this.
        If Not IsPostBack Then
            Dim dtPayDet As System.Data.DataTable = Nothing
            Dim dtRegDet As System.Data.DataTable = Nothing
            Dim iTotalPax As Integer = 0

            Dim sEmail As String = String.Empty
            Dim iEventGID As Integer = 0

            Dim dSumGroupTotal As Double = 0
            Dim sbGroupingList As New StringBuilder
            Dim sbRegDetails As New StringBuilder
            Dim dPaidUpAmt As Double = 0
            Dim dRemainder As Double = 0
            ' The decryption key is "EVT" joined with the request's application path, so it must
            ' match the key used when the RID value was produced.
            Dim sEvent As String = "EVT" & IGWebAppSecure.Main.GetReqAppPath()
            ' 0 is passed as NZInt's fallback when the decrypted RID value does not give an
            ' integer.
            Dim iRegID As Integer = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), sEvent), 0)

            'Get registrant details
            If ExecSQLDR("EXEC [dbo].[spEvt_GetRegPayDetails] " & iRegID, dtPayDet) > 0 Then
                sbRegDetails.Append("<table style=""width:100%;border-collapse:collapse;""><tbody>")
                sbRegDetails.Append("<tr><th style=""text-align:center; width:150px;"">Pay Type</th><th style=""text-align:center;"">Payment Details</th><th style=""text-align:center;"">Amount Collected</th><th style=""text-align:center;"">Collected Date</th><th style=""text-align:center;"">Collected By</th></tr>")

                ' PaidUpAmount and Remainder are taken from the first payment row only; every row,
                ' including the first, then adds its own line to the payment table.
                dPaidUpAmt = CDbl(dtPayDet.Rows(0)("PaidUpAmount"))
                dRemainder = CDbl(dtPayDet.Rows(0)("Remainder"))
                For Each drRow As System.Data.DataRow In dtPayDet.Rows
                    sbRegDetails.Append("<tr>")
                    ' Text columns go through Server.HtmlEncode before being placed in the markup;
                    ' the amount and date cells are only formatted.
                    sbRegDetails.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drRow.Item("PayType"), "")) & "</td>")
                    sbRegDetails.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drRow.Item("PayDetails2"), "")) & "</td>")
                    sbRegDetails.Append("<td style=""text-align:center;""> SGD $ " & String.Format("{0:n}", drRow.Item("PaidAmt")) & "</td>")
                    ' NZDate is given the current time as the fallback for a missing RecDate.
                    sbRegDetails.Append("<td style=""text-align:center;"">" & Format(NZDate(drRow.Item("RecDate"), Now), "dd-MMM-yyyy HH:mm") & "</td>")
                    sbRegDetails.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drRow.Item("DisplayName"), "")) & "</td>")
                    sbRegDetails.Append("</tr>")
                Next
                sbRegDetails.Append("</table>")
                paydetailinfo.Text = sbRegDetails.ToString
                lblpaidup.Text = String.Format("{0:n}", dPaidUpAmt)
                lblremainder.Text = String.Format("{0:n}", dRemainder)
            End If

            'Get individual registration details
            dtPayDet = Nothing
            ' The registrant detail procedure is called only when at least one index row exists
            ' for this RegID.
            If ExecSQLScalar("SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & iRegID) >= 1 Then
                If ExecSQLDR("EXEC [dbo].[spEvt_GetIndividualRegDetails] " & iRegID, dtRegDet) > 0 Then
                    registrantLbl.InnerText = "The registrant(s) and grouping(s) under this registration are as follows:"
                    For Each drRegRow As System.Data.DataRow In dtRegDet.Rows
                        ' The row with RegIndex 1 supplies the main registrant's name, email,
                        ' event group ID and the group name shown in three places.
                        If drRegRow.Item("RegIndex") = 1 Then
                            iEventGID = NZInt(drRegRow.Item("EventGID"), 0)
                            sEmail = NZStr(drRegRow.Item("Email1"), "")
                            mainfirstname1.Text = "<strong>" & Server.HtmlEncode(NZStr(drRegRow.Item("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(drRegRow.Item("LastName"), "")) & "</strong>,"
                            mainfirstname2.Text = "<strong>" & Server.HtmlEncode(NZStr(drRegRow.Item("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(drRegRow.Item("LastName"), "")) & "</strong>"
                            ' The mobile number is preferred; Tel1 is shown only when the mobile
                            ' is null or empty.
                            If Not String.IsNullOrEmpty(NZStr(drRegRow.Item("Mobile"), "")) Then
                                maincontactno1.Text = Server.HtmlEncode(NZStr(drRegRow.Item("Mobile"), ""))
                            Else
                                maincontactno1.Text = Server.HtmlEncode(NZStr(drRegRow.Item("Tel1"), ""))
                            End If
                            eventname1.Text = NZStr(drRegRow.Item("GroupName"), "")
                            eventname2.Text = NZStr(drRegRow.Item("GroupName"), "")
                            eventname3.Text = NZStr(drRegRow.Item("GroupName"), "")

                        End If

                        ' Every detail row counts as one pax and adds its SumRegAmt, whether or
                        ' not it passes the Course test below; rows with SumRegAmt 50, 50 and null
                        ' give 3 pax and a total of 100.
                        iTotalPax = iTotalPax + 1
                        dSumGroupTotal = dSumGroupTotal + NZDbl(drRegRow.Item("SumRegAmt"), 0)
                        ' Only rows whose FieldName is "Course" and whose FieldVal is non-empty
                        ' add a table, and each such row gets its own table with one registrant
                        ' line.
                        If NZStr(drRegRow.Item("FieldName"), "") = "Course" And NZStr(drRegRow.Item("FieldVal"), "") <> "" Then
                            ' A non-empty builder means an earlier table is still open, so it is
                            ' closed before the next one starts.
                            If sbGroupingList.Length > 0 Then sbGroupingList.Append("</tbody></table>")
                            sbGroupingList.Append("<table style=""width:100%;margin-bottom:20px;""><thead>")
                            sbGroupingList.Append("<tr><th style=""text-align:center; width:150px;"">Full Name</th><th style=""text-align:center;"">Mobile</th><th style=""text-align:center;"">NRIC/FIN</th><th style=""text-align:center;"">Category</th><th style=""text-align:center;"">Amount</th></tr>")
                            sbGroupingList.Append("</thead><tbody>")
                            sbGroupingList.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drRegRow.Item("LastName"), "")) & " " & Server.HtmlEncode(NZStr(drRegRow.Item("FirstName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drRegRow.Item("Mobile"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drRegRow.Item("EntityKey"), "")) & "</td>")
                            sbGroupingList.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drRegRow.Item("Category"), "")) & "</td><td style=""text-align:center;"">$" & NZDbl(drRegRow.Item("SumRegAmt"), 0) & "</td></tr>")

                        End If
                    Next
                    ' Closes the last open table; when no row matched, the builder stays empty and
                    ' the grouping list is blank.
                    If sbGroupingList.Length > 0 Then sbGroupingList.Append("</tbody></table>")
                End If
            End If

            ' RegID, grouping list and totals are set even when both queries returned nothing, so
            ' a failed lookup still shows the ID with zero amounts.
            regid1.Text = iRegID
            regid2.Text = iRegID
            groupinglist.Text = sbGroupingList.ToString
            ' The payable amount is the sum over registrant rows, separate from the paid-up figure
            ' taken from the payment rows.
            amtpayable1.Text = String.Format("{0:n}", dSumGroupTotal)
            amtpayable2.Text = String.Format("{0:n}", dSumGroupTotal)
            totalpax.Text = iTotalPax
            ' The invariant culture with two decimals writes the paid-up amount with a dot, e.g.
            ' 1234.5 becomes 1234.50, so it stays a valid JavaScript number whatever the server
            ' culture.
            headjs.Text = "<script type='text/javascript'>window.RID={ " & Chr(34) & "RegID" & Chr(34) & ": " & iRegID & " };window.PaidUp={ " & Chr(34) & "PaidUpAmount" & Chr(34) & ": " & NZStr(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:0.00}", dPaidUpAmt), "") & "};</script>"
        End If

    End Sub

End Class
