' Builds a read-only summary of one event registration on the first load of the page. It decrypts
' the registration ID from the query string, reads the payments for it and then its registrant
' rows, and writes HTML tables, totals and counts into the page's labels. Counts and the payable
' amount build up inside the registrant loop and are written out only after both queries. Finally,
' a script block passes the ID and the paid-up amount to client-side code.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports iControls.FormWeb
Imports iControls.PopupWebbox
Imports iKnowledgeBase
Imports BizCubeMain
Imports IGWebAppSecure
Imports System.Web.HttpContext

Public Class RegCancel
	Inherits System.Web.UI.Page

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		' Everything runs on the first request only, so postbacks keep the values already on the
		' page.
		If Not IsPostBack Then
			Dim dt As DataTable = Nothing
			Dim dt2 As DataTable = Nothing
			Dim arow As DataRow
			Dim adultPaxCount As Integer = 0
			Dim childPaxCount As Integer = 0
			Dim RegID As Integer
			Dim eventCnt As Integer = 0
			Dim totalChildren As Integer = 0
			Dim totalAdults As Integer = 0
			Dim tblBedtypes As New System.Text.StringBuilder
			Dim tblPayDetail As New System.Text.StringBuilder
			Dim PaidUpAmount As Double = 0
			Dim Remainder As Double = 0
			Dim paymentType As String = ""
			Dim amtPayable As Double = 0
			Dim eventGID As Integer = 0
			Dim Email1 As String = ""

			' The decryption key is "EVT" plus the application path, so the RID link must have
			' been encrypted with the same key string.
			Dim httpRequestPath As String = "EVT" + IGWebAppSecure.Main.GetReqAppPath()
			' RegID is an Integer that is later joined into the SQL text, so only numeric text can
			' reach the queries below.
			RegID = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), httpRequestPath), 0)
			Dim sqlstring As String = "EXEC [dbo].[spEvt_GetRegPayDetails] " & RegID

			' The payment table and the paid-up and remainder labels are filled only when the call
			' returns a positive value; otherwise the totals stay at 0.
			If ExecSQLDR(sqlstring, dt, 240, False, "") > 0 Then
				tblPayDetail.Append("<table style=""width:100%;border-collapse:collapse;""><tbody>")
				tblPayDetail.Append("<tr><th style=""text-align:center; width:150px;"">Pay Type</th><th style=""text-align:center;"">Payment Details</th><th style=""text-align:center;"">Amount Collected</th><th style=""text-align:center;"">Collected Date</th><th style=""text-align:center;"">Collected By</th></tr>")

				' Both totals come from the first row only, while every row adds its own payment
				' line.
				PaidUpAmount = dt.Rows(0)("PaidUpAmount")
				Remainder = dt.Rows(0)("Remainder")

				For Each drow As DataRow In dt.Rows
					tblPayDetail.Append("<tr>")
					tblPayDetail.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drow("PayType"), "")) & "</td>")
					tblPayDetail.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drow("PayDetails2"), "")) & "</td>")
					' The amount is numeric, so it is formatted rather than HTML-encoded; with the
					' n format, 1234.5 shows as "1,234.50" in a culture that groups digits with
					' commas.
					tblPayDetail.Append("<td style=""text-align:center;"">" & " SGD $ " & String.Format("{0:n}", drow("PaidAmt")) & "</td>")
					' A null RecDate shows the current time instead of an empty cell.
					tblPayDetail.Append("<td style=""text-align:center;"">" & Format(NZDate(drow("RecDate"), Now), "dd-MMM-yyyy HH:mm") & "</td>")
					tblPayDetail.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drow("DisplayName"), "")) & "</td>")
					tblPayDetail.Append("</tr>")
				Next
				tblPayDetail.Append("</table>")

				paydetailinfo.Text = tblPayDetail.ToString()
				lblpaidup.Text = String.Format("{0:n}", PaidUpAmount)
				lblremainder.Text = String.Format("{0:n}", Remainder)

			End If

			' dt is cleared so the second query fills a fresh table rather than the payment rows.
			dt = Nothing
			Dim sqlstring2 As String = "SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & RegID
			' The detail procedure runs only when at least one index row exists for this RegID.
			If ExecSQLScalar(sqlstring2, 240, False, "") >= 1 Then
				sqlstring2 = "EXEC [dbo].[spEvt_GetIndividualRegDetails] " & RegID
				If ExecSQLDR(sqlstring2, dt, 240, False, "") > 0 Then
					registrantLbl.InnerText = "The registrant(s) and grouping(s) under this registration are as follows:"

					For Each arow In dt.Rows
						' Rows with RegIndex 1 fill the header labels; if more than one such row
						' comes back, the last one processed sets them.
						If arow("RegIndex") = 1 Then
							eventGID = NZInt(arow("EventGID"), 0)
							Email1 = NZStr(arow("Email1"), "")
							mainfirstname1.Text = "<strong>" & Server.HtmlEncode(NZStr(arow("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(arow("LastName"), "")) & "</strong>,"
							mainfirstname2.Text = "<strong>" & Server.HtmlEncode(NZStr(arow("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(arow("LastName"), "")) & "</strong>"

							' The mobile number is preferred, and Tel1 is used only when the
							' mobile number is null or empty.
							If Not String.IsNullOrEmpty(NZStr(arow("Mobile"), "")) Then
								maincontactno1.Text = Server.HtmlEncode(NZStr(arow("Mobile"), ""))
							Else
								maincontactno1.Text = Server.HtmlEncode(NZStr(arow("Tel1"), ""))
							End If
							eventname1.Text = Server.HtmlEncode(NZStr(arow("LongDesc"), ""))
							eventname2.Text = Server.HtmlEncode(NZStr(arow("LongDesc"), ""))
							eventname3.Text = Server.HtmlEncode(NZStr(arow("LongDesc"), ""))
						End If

						' Three adult values and five child or cot values add to the counts, and
						' any other value, including an empty one, adds nothing. For example, rows
						' adulttwin, adulttwin and babycot give 2 adults and 1 child.
						Select Case NZStr(arow("FieldVal"), "").ToLower
							Case "adultsingle"
								adultPaxCount += 1
							Case "adulttriple"
								adultPaxCount += 1
							Case "adulttwin"
								adultPaxCount += 1
							Case "childless12"
								childPaxCount += 1
							Case "childless12b"
								childPaxCount += 1
							Case "childless5"
								childPaxCount += 1
							Case "childless5b"
								childPaxCount += 1
							Case "babycot"
								childPaxCount += 1
						End Select

						' SumRegAmt is summed over every row, not only RoomType rows; for example,
						' 300 + 300 + 0 gives 600.00.
						amtPayable += NZDbl(arow("SumRegAmt"), 0.0)

						' Each row with a non-empty RoomType gets its own small table with a full
						' header.
						If NZStr(arow("FieldName"), "") = "RoomType" And NZStr(arow("FieldVal"), "") <> "" Then
							tblBedtypes.Append("<table style=""width:100%;margin-bottom:20px;""><thead>")
							tblBedtypes.Append("<tr><th rowspan=""2"" style=""text-align:center; width:150px;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">Mobile</th><th colspan=""2"" style=""text-align:center;"">Passport</th><th colspan=""2"" style=""text-align:center;"">Transportation</th><th rowspan=""2"" style=""text-align:center;"">Category</th><th rowspan=""2"" style=""text-align:center;"">Amount</th></tr>")
							tblBedtypes.Append("<tr><th style=""text-align:center;"">Number</th><th style=""text-align:center;"">Expiry</th><th style=""text-align:center;"">To Venue</th><th style=""text-align:center;"">From Venue</th></tr>")
							tblBedtypes.Append("</thead><tbody>")
							tblBedtypes.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(arow("LastName"), "")) & " " & Server.HtmlEncode(NZStr(arow("FirstName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(arow("Mobile"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(arow("Custom07"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(arow("PassportExpiry"), "")) & "</td><td style=""text-align:center;"">")

							' TransportBoth ticks both columns, TransportTo ticks only this
							' column, TransportFrom ticks only the next one, and any other value
							' shows crosses.
							If NZStr(arow("Custom05"), "") = "TransportTo" Then
								tblBedtypes.Append("<img src='http://portal.example/stg/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
							ElseIf NZStr(arow("Custom05"), "") = "TransportBoth" Then
								tblBedtypes.Append("<img src='http://portal.example/stg/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
							Else
								tblBedtypes.Append("<img src='http://portal.example/stg/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
							End If
							tblBedtypes.Append("</td><td style=""text-align:center;"">")
							If NZStr(arow("Custom05"), "") = "TransportFrom" Then
								tblBedtypes.Append("<img src='http://portal.example/stg/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
							ElseIf NZStr(arow("Custom05"), "") = "TransportBoth" Then
								tblBedtypes.Append("<img src='http://portal.example/stg/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
							Else
								tblBedtypes.Append("<img src='http://portal.example/stg/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
							End If
							' This per-row amount is appended unformatted after "$", unlike the
							' totals, which use the n format.
							tblBedtypes.Append("</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(arow("Category"), "")) & "</td><td style=""text-align:center;"">" & "$" & NZDbl(arow("SumRegAmt"), 0.0) & "</td></tr>")
							tblBedtypes.Append("</tbody></table>")
						End If

					Next
				End If
			End If

			' These labels are set even when no rows were found, showing the decrypted ID or 0 and
			' zero counts.
			regid1.Text = RegID
			regid2.Text = RegID
			groupinglist.Text = tblBedtypes.ToString()
			amtpayable1.Text = String.Format("{0:n}", amtPayable)
			amtpayable2.Text = String.Format("{0:n}", amtPayable)
			adultpax.Text = adultPaxCount
			childpax.Text = childPaxCount

			' The invariant culture with F2 keeps a dot as the decimal mark, so PaidUpAmount 150.5
			' becomes 150.50 and is valid in the JavaScript object.
			headjs.Text = "<script type='text/javascript'>window.RID={ ""RegID"": " & RegID & " };" & "window.PaidUp={ ""PaidUpAmount"": " & NZStr(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:F2}", PaidUpAmount), "") & "};</script>"
		End If

	End Sub

End Class
