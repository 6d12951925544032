Imports System.Data.SqlClient
Imports System.Web.UI
Imports IGWebAppSecure

Public Class RegAck
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        If Not IsPostBack Then

            ' The same table variable is passed to both queries in turn; m_DT2 is declared but
            ' never filled here.
            Dim m_DT As DataTable = Nothing
            Dim m_DT2 As DataTable = Nothing
            Dim ErrMsg As String = String.Empty

            Dim AdultPax As Integer = 0
            Dim ChildPax As Integer = 0
            Dim SoleRegPax As Integer = 0
            Dim m_EventGID As Integer = 0
            Dim m_regid As Integer
            Dim m_email As String = String.Empty
            Dim reglvl1 As Integer = 0
            Dim grpregid As Integer = 0
            Dim ldReg As Integer = 0
            Dim GrpReg As Integer = 0
            ' Total payable, built as the sum of SumRegAmt over every row of the
            ' individual-details result, not only the rows that produce a grouping table.
            Dim ticket_amtpayable As Double = 0.0
            Dim sbgroupinglist As New System.Text.StringBuilder()
            Dim sbpaymentlist As New System.Text.StringBuilder()

            Dim paidup As Double = 0.0
            Dim remainder As Double = 0.0

            Dim msKey As String = "EVT" & GetReqAppPath()
            ' The RID query value is decrypted with a key built from the "EVT" prefix plus the
            ' application path, so it must have been encrypted elsewhere with that same key; 0 is
            ' passed to NZInt as the default.
            m_regid = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), msKey), 0)

            Dim ssqlpayments As String = "EXEC [dbo].[spEvt_GetRegPayDetails] " & m_regid

            ' When the payments query returns no rows, the payment table and both balance labels
            ' stay unset, and paidup stays 0, which is also the value later written into the page
            ' script.
            If ExecSQLDR(ssqlpayments, m_DT) > 0 Then
                sbpaymentlist.Append("<table style=""width:100%;border-collapse:collapse;""><tbody>")
                sbpaymentlist.Append("<tr><th style=""text-align:center; width:150px;"">Pay Type</th><th style=""text-align:center;"">Payment Details</th><th style=""text-align:center;"">Amount Collected</th><th style=""text-align:center;"">Collected Date</th><th style=""text-align:center;"">Collected By</th></tr>")
                ' Paid-up and remainder are read from the first row only; those columns on later
                ' rows are ignored.
                paidup = m_DT.Rows(0)("PaidUpAmount")
                remainder = m_DT.Rows(0)("Remainder")
                For Each m_DR As DataRow In m_DT.Rows
                    sbpaymentlist.Append("<tr>")
                    sbpaymentlist.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(m_DR("PayType"), "")) & "</td>")
                    sbpaymentlist.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(m_DR("PayDetails2"), "")) & "</td>")
                    ' The {0:n} format gives grouped thousands and two decimals in the current
                    ' culture, for example 1234.5 becomes "1,234.50" under an English culture.
                    sbpaymentlist.Append("<td style=""text-align:center;""> SGD $ " & String.Format("{0:n}", m_DR("PaidAmt")) & "</td>")
                    sbpaymentlist.Append("<td style=""text-align:center;"">" & Format(NZDate(m_DR("RecDate"), Now), "dd-MMM-yyyy HH:mm") & "</td>")
                    sbpaymentlist.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(m_DR("DisplayName"), "")) & "</td>")
                    sbpaymentlist.Append("</tr>")
                Next
                sbpaymentlist.Append("</table>")
                paydetailinfo.Text = sbpaymentlist.ToString()

                lblpaidup.Text = String.Format("{0:n}", paidup)
                lblremainder.Text = String.Format("{0:n}", remainder)
            End If


            ' Cleared so the earlier payment rows are not carried into the next query call.
            m_DT = Nothing
            Dim ssqlquery = "SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & m_regid

            ' The details procedure runs only when tblEvtRegIndexMain holds at least one row for
            ' this RegID.
            If ExecSQLScalar(ssqlquery) >= 1 Then
                Dim sindiquery As String = "EXEC [dbo].[spEvt_GetIndividualRegDetails] " & m_regid

                If ExecSQLDR(sindiquery, m_DT) > 0 Then
                    registrantLbl.InnerText = "The registrant(s) and grouping(s) under this registration are as follows:"
                    For Each m_DR As DataRow In m_DT.Rows
                        ' The row with RegIndex 1 supplies the main registrant's name, contact and
                        ' event text; if no row has index 1 those labels keep their markup values.
                        If m_DR("RegIndex") = 1 Then
                            m_EventGID = NZInt(m_DR("EventGID"), 0)
                            m_email = NZStr(m_DR("Email1"), "")

                            ' Two labels get the same bold name, the first with a trailing comma,
                            ' so it can sit in two places on the page.
                            mainfirstname1.Text = "<strong>" & Server.HtmlEncode(NZStr(m_DR("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(m_DR("LastName"), "")) & "</strong>,"
                            mainfirstname2.Text = "<strong>" & Server.HtmlEncode(NZStr(m_DR("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(m_DR("LastName"), "")) & "</strong>"
                            ' Mobile is preferred, and Tel1 is shown only when Mobile is empty.
                            If Not String.IsNullOrEmpty(NZStr(m_DR("Mobile"), "")) Then
                                maincontactno1.Text = Server.HtmlEncode(NZStr(m_DR("Mobile"), ""))
                            Else
                                maincontactno1.Text = Server.HtmlEncode(NZStr(m_DR("Tel1"), ""))
                            End If

                            eventname1.Text = NZStr(m_DR("GroupName"), "")
                            eventname2.Text = NZStr(m_DR("LongDesc"), "")
                            eventname3.Text = NZStr(m_DR("LongDesc"), "")

                        End If

                        ' Lower-casing makes the match case-insensitive. Each row adds one to at
                        ' most one counter, and values not listed add to none. For example, rows
                        ' with FieldVal "Twin", "ChildLess12" and "Deluxe2A" give AdultPax 1,
                        ' ChildPax 1 and SoleRegPax 1.
                        Select Case NZStr(m_DR("FieldVal"), "").ToLower()
                            Case "ldradultsingle"
                                AdultPax += 1
                            Case "memadultsingle"
                                AdultPax += 1

                            Case "ldradultdoubletriple"
                                AdultPax += 1
                            Case "memadultdoubletriple"
                                AdultPax += 1

                            Case "ldrchildwobed"
                                ChildPax += 1
                            Case "ldrchildwbed"
                                ChildPax += 1

                            Case "memchildwobed"
                                ChildPax += 1
                            Case "memchildwbed"
                                ChildPax += 1


                            Case "deluxe1a"
                                SoleRegPax += 1
                            Case "deluxe2a"
                                SoleRegPax += 1

                            Case "deluxe2a1c"
                                SoleRegPax += 1
                            Case "deluxe2a2c"
                                SoleRegPax += 1

                            Case "premium2a2c"
                                SoleRegPax += 1
                            Case "premium2a3c"
                                SoleRegPax += 1

                            Case "premium3a"
                                SoleRegPax += 1
                            Case "premium4a"
                                SoleRegPax += 1


                            Case "adultsingle"
                                AdultPax += 1

                            Case "single"
                                AdultPax += 1
                            Case "singlespouse"
                                AdultPax += 1

                            Case "twin"
                                AdultPax += 1
                            Case "twinspouse"
                                AdultPax += 1
                            Case "triple"
                                AdultPax += 1
                            Case "triplespouse"
                                AdultPax += 1


                            Case "adulttriple"
                                AdultPax += 1
                            Case "adulttwin"
                                AdultPax += 1

                            Case "childless12"
                                ChildPax += 1
                            Case "childless12b"
                                ChildPax += 1
                            Case "childless5"
                                ChildPax += 1
                            Case "childless5b"
                                ChildPax += 1
                            Case "babycot"
                                ChildPax += 1



                            Case "singleroom"
                                AdultPax += 1
                            Case "twinsharing"
                                AdultPax += 1
                            Case "twinsharingshared"
                                AdultPax += 1
                            Case "twinsharingtwin"
                                AdultPax += 1

                            Case "triplesharing"
                                AdultPax += 1


                            Case "child"
                                ChildPax += 1
                            Case "childbed"
                                ChildPax += 1

                        End Select

                        ' Every row adds its amount whatever its FieldName, so rows of 150 and 80
                        ' give a total of 230, shown later as "230.00".
                        ticket_amtpayable += NZDbl(m_DR("SumRegAmt"), 0)

                        ' Each non-empty RoomType row starts its own table. Any table still open
                        ' in the builder is closed first, so the builder holds one table per
                        ' grouping and never has two open at once.
                        If NZStr(m_DR("FieldName"), "") = "RoomType" And NZStr(m_DR("FieldVal"), "") <> "" Then

                            If sbgroupinglist.Length > 0 Then sbgroupinglist.Append("</tbody></table>")
                            sbgroupinglist.Append("<table style=""width:100%;margin-bottom:20px;""><thead>")
                            sbgroupinglist.Append("<tr><th rowspan=""2"" style=""text-align:center; width:150px;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">Mobile</th><th colspan=""2"" style=""text-align:center;"">Passport</th><th colspan=""2"" style=""text-align:center;"">Transportation</th><th rowspan=""2"" style=""text-align:center;"">Category</th><th rowspan=""2"" style=""text-align:center;"">Amount</th></tr>")
                            sbgroupinglist.Append("<tr><th style=""text-align:center;"">Number</th><th style=""text-align:center;"">Expiry</th><th style=""text-align:center;"">To Venue</th><th style=""text-align:center;"">From Venue</th></tr>")
                            sbgroupinglist.Append("</thead><tbody>")

                            ' Here the name is written last name first, while the header labels
                            ' above show first name first.
                            sbgroupinglist.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(m_DR("LastName"), "")) & " " & Server.HtmlEncode(NZStr(m_DR("FirstName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(m_DR("Mobile"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(m_DR("Custom07"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(m_DR("PassportExpiry"), "")) & "</td><td style=""text-align:center;"">")

                            ' The To Venue cell shows a tick for "TransportTo" or "TransportBoth"
                            ' and a cross for any other value.
                            If NZStr(m_DR("Custom05"), "") = "TransportTo" Then
                                sbgroupinglist.Append("<img src='../styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            ElseIf NZStr(m_DR("Custom05"), "") = "TransportBoth" Then
                                sbgroupinglist.Append("<img src='../styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                sbgroupinglist.Append("<img src='../styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If

                            sbgroupinglist.Append("</td><td style=""text-align:center;"">")

                            ' The From Venue cell mirrors the check above: "TransportFrom" or
                            ' "TransportBoth" ticks it, so "TransportBoth" ticks both columns.
                            If NZStr(m_DR("Custom05"), "") = "TransportFrom" Then
                                sbgroupinglist.Append("<img src='../styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            ElseIf NZStr(m_DR("Custom05"), "") = "TransportBoth" Then
                                sbgroupinglist.Append("<img src='../styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                sbgroupinglist.Append("<img src='../styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If


                            ' The amount is joined with the default Double-to-string conversion,
                            ' not {0:n}, so 150 shows as "$150" while the totals show "150.00".
                            sbgroupinglist.Append("</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(m_DR("Category"), "")) & "</td><td style=""text-align:center;"">$" & NZDbl(m_DR("SumRegAmt"), 0) & "</td></tr>")

                        End If


                    Next
                    ' Closes the table left open by the last grouping row, since the loop closes a
                    ' table only when starting the next one.
                    sbgroupinglist.Append("</tbody></table>")
                End If

            End If

            ''''GROUPING SECTION END''''


            regid1.Text = m_regid
            regid2.Text = m_regid

            groupinglist.Text = sbgroupinglist.ToString()

            amtpayable1.Text = String.Format("{0:n}", ticket_amtpayable)
            amtpayable2.Text = String.Format("{0:n}", ticket_amtpayable)

            ' Me. is needed because VB names are case-insensitive, so the local counters AdultPax
            ' and ChildPax hide the controls of the same name.
            Me.adultpax.Text = AdultPax
            Me.childpax.Text = ChildPax
            regpax.Text = SoleRegPax

            'write to js as global variable
            headjs.Text = "<script type='text/javascript'>window.RID={ ""RegID"": " & m_regid & " };" & "window.PaidUp={ ""PaidUpAmount"": " & NZStr(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:F2}", paidup), "") & "};</script>"

        End If

    End Sub



End Class
