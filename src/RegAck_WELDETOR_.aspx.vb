Imports System.Text

''' <summary>
''' Acknowledgement page for one registration: on first load it reads the registration ID from the
''' query string, fills the payment, registrant, head-count and amount labels, and writes an inline
''' script that exposes the ID and paid-up amount to client-side code.
''' </summary>
Public Class RegAck_WELDETOR_
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' All work runs only on the first request; on postback nothing is queried again and the
    ''' controls show whatever view state restores.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not IsPostBack Then
            ' dt is reused: first for the payment rows, then cleared and refilled with the
            ' registrant rows.
            Dim dt As DataTable = Nothing, dt2 As DataTable = Nothing
            Dim AdultPaxCount As Integer = 0
            Dim ChildPaxCount As Integer = 0
            ' PaxCount, AdultPaxCount and ChildPaxCount2 are the counters this method writes to
            ' labels (regpax, adultpax, childpax).
            Dim PaxCount As Integer = 0
            Dim ChildPaxCount2 As Integer = 0
            Dim arrPaxCount As String = String.Empty
            Dim eventemail As String = String.Empty
            Dim eventGID As Integer = 0
            Dim ArrPaxCountGrp As Integer = 0
            Dim notAdultPax As Integer = 0
            Dim notChildPax As Integer = 0
            ' AmtPayable adds SumRegAmt from every registrant row, not just the rows that produce
            ' a room table.
            Dim AmtPayable As Double = 0.0

            Dim sbRoom As New StringBuilder

            Dim sbpd As New StringBuilder

            ' Both stay 0.0 when no payment rows come back, so the inline script then reports
            ' 0.00.
            Dim CurPaidUpAmt As Double = 0.0
            Dim CurbalAmt As Double = 0.0

            ' The decryption key is the literal EVT followed by the application path, so whatever
            ' builds the RID link must derive the same key for this symmetric cipher.
            Dim strURLSQ As String = "EVT" & IGWebAppSecure.Main.GetReqAppPath()
            ' Every query below, the two regid labels and window.RID all use this integer.
            Dim RegistrationID As Integer = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), strURLSQ), 0)

            '************************************************************************************
            '                   PAYMENT DETAILS
            '************************************************************************************

            Dim strSQLPD As String = "EXEC [dbo].[spEvt_GetRegPayDetails] " & RegistrationID
            ' The payment table and the paid-up and remainder labels are written only when the
            ' procedure returns rows; otherwise those controls keep their markup defaults.
            If ExecSQLDR(strSQLPD, dt, 240, False, "") > 0 Then
                sbpd.Append("<table style=""width:100%;border-collapse:collapse;""><tbody>")
                sbpd.Append("<tr><th style=""text-align:center; width:150px;"">Pay Type</th><th style=""text-align:center;"">Payment Details</th><th style=""text-align:center;"">Amount Collected</th><th style=""text-align:center;"">Collected Date</th><th style=""text-align:center;"">Collected By</th></tr>")
                ' The totals come from the first row only, while each row adds its own line to the
                ' table.
                CurPaidUpAmt = CDbl(dt.Rows(0)("PaidUpAmount"))
                CurbalAmt = CDbl(dt.Rows(0)("Remainder"))
                For Each drpd As DataRow In dt.Rows
                    sbpd.Append("<tr>")
                    sbpd.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drpd("PayType"), "")) & "</td>")
                    sbpd.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drpd("PayDetails2"), "")) & "</td>")
                    ' The "{0:n}" format follows the current culture; under en-US, 1234.5 shows as
                    ' 1,234.50.
                    sbpd.Append("<td style=""text-align:center;"">" & " SGD $ " & String.Format("{0:n}", drpd("PaidAmt")) & "</td>")
                    ' Now is passed as NZDate's second argument, and the result is shown as day,
                    ' short month name, four-digit year and 24-hour time.
                    sbpd.Append("<td style=""text-align:center;"">" & Format(NZDate(drpd("RecDate"), Now), "dd-MMM-yyyy HH:mm") & "</td>")
                    sbpd.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(drpd("DisplayName"), "")) & "</td>")
                    sbpd.Append("</tr>")
                Next
                sbpd.Append("</table>")
                paydetailinfo.Text = sbpd.ToString()
                lblpaidup.Text = String.Format("{0:n}", CurPaidUpAmt)
                lblremainder.Text = String.Format("{0:n}", CurbalAmt)
            End If
            ' dt is reset before it is reused for the registrant query.
            dt = Nothing

            '************************************************************************************
            '                  END OF PAYMENT DETAILS
            '************************************************************************************

            Dim strGRPSQL As String = "SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & RegistrationID
            ' Registrant details are read only when tblEvtRegIndexMain has at least one row for
            ' this RegID; otherwise every count and the amount stay 0 and the grouping list is
            ' empty.
            If ExecSQLScalar(strGRPSQL, 240, False, "") >= 1 Then
                Dim strSQL As String = "EXEC [dbo].[spEvt_GetIndividualRegDetails] " & RegistrationID
                If ExecSQLDR(strSQL, dt, 240, False, "") > 0 Then

                    ' Each row is one registrant field record; the loop below both classifies rows
                    ' and builds the room tables in a single pass.
                    registrantLbl.InnerText = "The registrant(s) under this registration are as follows:"

                    For Each dr0 As DataRow In dt.Rows

                        ' The row with RegIndex 1 supplies the main registrant's name, contact and
                        ' event labels; with several such rows the last one wins, and with none
                        ' these labels are never set.
                        If dr0("RegIndex") = 1 Then
                            eventGID = NZInt(dr0("EventGID"), 0)
                            eventemail = NZStr(dr0("Email1"), "")
                            mainfirstname1.Text = "<strong>" & Server.HtmlEncode(NZStr(dr0("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(dr0("LastName"), "")) & "</strong>,"
                            mainfirstname2.Text = "<strong>" & Server.HtmlEncode(NZStr(dr0("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(dr0("LastName"), "")) & "</strong>"
                            ' Mobile is preferred; Tel1 is shown only when Mobile is empty.
                            If Not String.IsNullOrEmpty(NZStr(dr0("Mobile"), "")) Then
                                maincontactno1.Text = Server.HtmlEncode(NZStr(dr0("Mobile"), ""))
                            Else
                                maincontactno1.Text = Server.HtmlEncode(NZStr(dr0("Tel1"), ""))
                            End If
                            ' These event-name labels are the only name fields here written
                            ' without HtmlEncode.
                            eventname1.Text = NZStr(dr0("GroupName"), "")
                            eventname2.Text = NZStr(dr0("LongDesc"), "")
                            eventname3.Text = NZStr(dr0("LongDesc"), "")
                        End If

                        ' Each row adds exactly 1 to one counter, chosen by its lower-cased
                        ' FieldVal; for example, rows with "Twin", "childbed" and "" add 1 each to
                        ' AdultPaxCount, ChildPaxCount2 and PaxCount, because any value not
                        ' listed, including empty, falls to Case Else.
                        Select Case NZStr(dr0("FieldVal"), "").ToLower
                            Case "deluxe1a"
                                PaxCount += 1
                            Case "deluxe2a"
                                PaxCount += 1
                            Case "deluxe2a1c"
                                PaxCount += 1
                            Case "deluxe2a2c"
                                PaxCount += 1
                            Case "premium2a2c"
                                PaxCount += 1
                            Case "premium2a3c"
                                PaxCount += 1
                            Case "premium3a"
                                PaxCount += 1
                            Case "premium4a"
                                PaxCount += 1
                            Case "adultsingle"
                                AdultPaxCount += 1
                            Case "single"
                                AdultPaxCount += 1
                            Case "singlespouse"
                                AdultPaxCount += 1
                            Case "twin"
                                AdultPaxCount += 1
                            Case "twinspouse"
                                AdultPaxCount += 1
                            Case "triple"
                                AdultPaxCount += 1
                            Case "triplespouse"
                                AdultPaxCount += 1
                            Case "adulttriple"
                                AdultPaxCount += 1
                            Case "adulttwin"
                                AdultPaxCount += 1
                            Case "childless12"
                                ChildPaxCount2 += 1
                            Case "childless12b"
                                ChildPaxCount2 += 1
                            Case "childless5"
                                ChildPaxCount2 += 1
                            Case "childless5b"
                                ChildPaxCount2 += 1
                            Case "babycot"
                                ChildPaxCount2 += 1
                            Case "singleroom"
                                AdultPaxCount += 1
                            Case "twinsharing"
                                AdultPaxCount += 1
                            Case "twinsharingshared"
                                AdultPaxCount += 1
                            Case "twinsharingtwin"
                                AdultPaxCount += 1
                            Case "triplesharing"
                                AdultPaxCount += 1
                            Case "child"
                                ChildPaxCount2 += 1
                            Case "childbed"
                                ChildPaxCount2 += 1
                            Case Else
                                PaxCount += 1
                        End Select

                        ' Each row's amount is added whatever its category.
                        AmtPayable += NZDbl(dr0("SumRegAmt"), 0.0)

                        'Comma Room Type
                        If NZStr(dr0("FieldName"), "") = "RoomType" And NZStr(dr0("FieldVal"), "") <> "" Then

                            sbRoom.Append("<table style=""width:100%;margin-bottom:20px;""><thead>")
                            sbRoom.Append("<tr><th rowspan=""2"" style=""text-align:center; width:150px;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">Mobile</th><th colspan=""2"" style=""text-align:center;"">Passport</th><th colspan=""2"" style=""text-align:center;"">Transportation</th><th rowspan=""2"" style=""text-align:center;"">Category</th><th rowspan=""2"" style=""text-align:center;"">Amount</th></tr>")
                            sbRoom.Append("<tr><th style=""text-align:center;"">Number</th><th style=""text-align:center;"">Expiry</th><th style=""text-align:center;"">To Venue</th><th style=""text-align:center;"">From Venue</th></tr>")
                            sbRoom.Append("</thead><tbody>")

                            ' The name is written last name first here, unlike the
                            ' first-name-first greeting labels.
                            sbRoom.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr0("LastName"), "")) & " " & Server.HtmlEncode(NZStr(dr0("FirstName"), "")) &
                                          "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr0("Mobile"), "")) &
                                          "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr0("Custom07"), "")) &
                                          "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr0("PassportExpiry"), "")) &
                                          "</td><td style=""text-align:center;"">")

                            ' Custom05 sets both transport cells: TransportTo ticks only To Venue,
                            ' TransportFrom ticks only From Venue, TransportBoth ticks both, and
                            ' any other value shows a cross in both.
                            If NZStr(dr0("Custom05"), "") = "TransportTo" Then
                                sbRoom.Append("<img src='../styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            ElseIf NZStr(dr0("Custom05"), "") = "TransportBoth" Then
                                sbRoom.Append("<img src='../styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                sbRoom.Append("<img src='../styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If

                            sbRoom.Append("</td><td style=""text-align:center;"">")

                            If NZStr(dr0("Custom05"), "") = "TransportFrom" Then
                                sbRoom.Append("<img src='../styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            ElseIf NZStr(dr0("Custom05"), "") = "TransportBoth" Then
                                sbRoom.Append("<img src='../styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                sbRoom.Append("<img src='../styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If

                            ' The amount uses the default Double-to-string conversion rather than
                            ' "{0:n}", so 150.5 appears as $150.5 without grouping or padding.
                            sbRoom.Append("</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr0("Category"), "")) &
                                          "</td><td style=""text-align:center;"">" & "$" & NZDbl(dr0("SumRegAmt"), 0.0) & "</td></tr>")
                            sbRoom.Append("</tbody></table>")

                        End If

                    Next

                    'Comma Room Type
                End If
            End If

            ' Assigning the Integer to Text relies on VB's implicit conversion to String.
            regid1.Text = RegistrationID
            regid2.Text = RegistrationID
            ' groupinglist receives every room table joined in row order, or an empty string when
            ' none matched.
            groupinglist.Text = sbRoom.ToString

            ' The same total is shown in two places on the page.
            amtpayable1.Text = String.Format("{0:n}", AmtPayable)
            amtpayable2.Text = String.Format("{0:n}", AmtPayable)
            ' The counters are converted implicitly to text and show 0 when the registrant query
            ' returned nothing.
            adultpax.Text = AdultPaxCount
            childpax.Text = ChildPaxCount2
            regpax.Text = PaxCount

            ' The paid-up amount is formatted with the invariant culture and two decimals, so the
            ' script always gets a valid JavaScript number such as 1234.50 whatever the server
            ' culture.
            headjs.Text = "<script type='text/javascript'>window.RID={ ""RegID"": " & RegistrationID & " };window.PaidUp={ ""PaidUpAmount"": " & NZStr(CurPaidUpAmt.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture), "") & "};</script>"

        End If
    End Sub
End Class
