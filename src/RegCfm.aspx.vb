' Builds a registration confirmation page on the first request. It turns the encrypted "RID" query
' value into an integer registration id, then runs two stored procedures keyed by that id: one for
' payment history and one for registrant details. Payment rows become an HTML table, with the
' paid-up and remainder totals shown beside it. Registrant rows fill the main contact and event
' labels, count adults and children, add up the amount payable, and emit one grouping table for
' each room-type row. The id is then written to the page labels and into a script block for client
' code.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports iKnowledgeBase
Imports IGWebAppSecure
Imports System.Data
Imports System.Data.SqlClient
Imports iControls
Imports System.Text

Public Class RegCfm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' All work sits inside the IsPostBack check, so it runs only on the first GET; postbacks keep
    ''' whatever the controls hold in view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Dim dt As DataTable = Nothing
            Dim regdt As DataTable = Nothing
            Dim adult As Integer = 0
            Dim compid As Integer = 0
            Dim totalNumOfBB As Integer = 0
            Dim kid As Integer = 0
            Dim memberinfo As String = String.Empty
            Dim eventGID As String = String.Empty
            Dim eventGIDint As Integer = 0
            Dim injson As String
            Dim session_id As Integer = 0
            Dim mynumofpax As Double = 0

            Dim GID As String


            Dim RID As Integer

            Dim resultText As System.Text.StringBuilder = New System.Text.StringBuilder()
            Dim paydetailinfotext As System.Text.StringBuilder = New System.Text.StringBuilder()
            Dim paidupAmt As Double = 0
            Dim remainder As Double = 0


            ' The decryption key is "EVT" joined to the application path, so the same query value
            ' can yield different results under another path; nzInt is given 0 as its fallback
            ' when the decrypted text is not an integer.
            GID = "EVT" & GetReqAppPath()
            RID = nzInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), GID), 0)

            injson = Request.QueryString("RID")
            Dim mainid As String = ""
            Dim myID As String = ""

            ' RID is an Integer, so only its digits enter the command text; the table is built
            ' only when the procedure returns at least one row, otherwise the payment labels keep
            ' their markup defaults.
            If ExecSQLDR("EXEC [dbo].[spEvt_GetRegPayDetails] " & RID, dt, 240, False, "") > 0 Then
                paydetailinfotext.Append("<table style=""width:100%;border-collapse:collapse;""><tbody>")
                paydetailinfotext.Append("<tr><th style=""text-align:center; width:150px;"">Pay Type</th><th style=""text-align:center;"">Payment Details</th><th style=""text-align:center;"">Amount Collected</th><th style=""text-align:center;"">Date of Collection</th><th style=""text-align:center;"">Collected By</th></tr>")

                ' The paid-up and remainder totals come from the first row only; the same columns
                ' on later rows are ignored.
                paidupAmt = dt.Rows(0)("PaidUpAmount")
                remainder = dt.Rows(0)("Remainder")

                For Each dr As DataRow In dt.Rows

                    paydetailinfotext.Append("<tr>")
                    paydetailinfotext.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("PayType"), "")) & "</td>")
                    paydetailinfotext.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("PayDetails2"), "")) & "</td>")
                    ' The "n" format follows the current culture, e.g. 1234.5 renders as
                    ' "1,234.50" under en-US.
                    paydetailinfotext.Append("<td style=""text-align:center;"">" & " SGD $ " & String.Format("{0:n}", dr("PaidAmt")) & "</td>")
                    ' A null RecDate falls back to Now, so a missing collection date shows the
                    ' time the page was rendered.
                    paydetailinfotext.Append("<td style=""text-align:center;"">" & Format(nzDate(dr("RecDate"), Now), "dd-MMM-yyyy HH:mm") & "</td>")
                    paydetailinfotext.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("DisplayName"), "")) & "</td>")
                    paydetailinfotext.Append("</tr>")

                Next
                paydetailinfotext.Append("</table>")
                paydetailinfo.Text = paydetailinfotext.ToString
                lblpaidup.Text = String.Format("{0:n}", paidupAmt)
                lblremainder.Text = String.Format("{0:n}", remainder)
            End If

            ' dt is cleared so the registrant query fills a fresh table instead of reusing the
            ' payment rows.
            dt = Nothing
            ' If the registration has no index rows, the registrant section stays empty and the
            ' counts and amount payable stay at 0.
            If ExecSQLScalar("SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & RID, 240, False, "") >= 1 Then
                If ExecSQLDR("EXEC [dbo].[spEvt_GetIndividualRegDetailsWithCampID] " & RID, dt, 240, False, "") > 0 Then
                    registrantLbl.InnerText = "The registrant(s) and grouping(s) under this registration are as follows:"
                    For Each dr As DataRow In dt.Rows

                        ' Only the RegIndex 1 row sets the main registrant fields; if several rows
                        ' have index 1, the last one wins. Mobile is shown when present, otherwise
                        ' Tel1.
                        If dr("RegIndex") = 1 Then
                            eventGIDint = nzInt(dr("EventGID"), 0)
                            mainid = nzStr(dr("Email1"), "")
                            mainfirstname1.Text = "<strong>" & Server.HtmlEncode(nzStr(dr("FirstName"), "")) & " " & Server.HtmlEncode(nzStr(dr("LastName"), "")) & "</strong>,"
                            mainfirstname2.Text = "<strong>" & Server.HtmlEncode(nzStr(dr("FirstName"), "")) & " " & Server.HtmlEncode(nzStr(dr("LastName"), "")) & "</strong>"
                            If Not String.IsNullOrEmpty(nzStr(dr("Mobile"), "")) Then
                                maincontactno1.Text = Server.HtmlEncode(nzStr(dr("Mobile"), ""))
                            Else
                                maincontactno1.Text = Server.HtmlEncode(nzStr(dr("Tel1"), ""))
                            End If
                            eventname1.Text = Server.HtmlEncode(nzStr(dr("LongDesc"), ""))
                            eventname2.Text = Server.HtmlEncode(nzStr(dr("LongDesc"), ""))
                            eventname3.Text = Server.HtmlEncode(nzStr(dr("LongDesc"), ""))
                        End If
                        ' Every row is counted exactly once: the child categories add to compid
                        ' and every other value, including an empty FieldVal, adds to adult
                        ' through Case Else. For example, rows with "single", "Childless5" and ""
                        ' give adult 2 and compid 1, because the value is lower-cased first.
                        Select Case nzStr(dr("FieldVal"), "").ToLower
                            Case "adultsingle" : adult += 1
                            Case "single" : adult += 1
                            Case "singlespouse" : adult += 1
                            Case "swin" : adult += 1
                            Case "twinspouse" : adult += 1
                            Case "triple" : adult += 1
                            Case "triplespouse" : adult += 1
                            Case "twinpastor" : adult += 1
                            Case "adulttriple" : adult += 1
                            Case "adulttwin" : adult += 1

                            Case "childless12" : compid += 1
                            Case "childless12b" : compid += 1
                            Case "childless5" : compid += 1
                            Case "childless5b" : compid += 1
                            Case "babycot" : compid += 1
                            Case Else
                                adult += 1
                        End Select

                        ' The amount payable adds up SumRegAmt over all rows, whatever their
                        ' FieldName; rows of 150 and 75.5 total 225.5, shown later as "225.50".
                        mynumofpax = mynumofpax + nzDbl(dr("SumRegAmt"), 0)
                        ' A grouping table is emitted only for rows whose FieldName is RoomType
                        ' and whose FieldVal is non-empty. Each such row gets its own table with a
                        ' two-level header, where Passport and Transportation each span two
                        ' sub-columns.
                        If nzStr(dr("FieldName"), "") = "RoomType" And nzStr(dr("FieldVal"), "") <> "" Then

                            resultText.Append("<table style=""width:100%;margin-bottom:20px;""><thead>")
                            resultText.Append("<tr><th rowspan=""2"" style=""text-align:center; width:50px;"">Event ID</th><th rowspan=""2"" style=""text-align:center; width:150px;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">Mobile</th><th colspan=""2"" style=""text-align:center;"">Passport</th><th colspan=""2"" style=""text-align:center;"">Transportation</th><th rowspan=""2"" style=""text-align:center;"">Category</th><th rowspan=""2"" style=""text-align:center;"">Amount</th></tr>")
                            resultText.Append("<tr><th style=""text-align:center;"">Number</th><th style=""text-align:center;"">Expiry</th><th style=""text-align:center;"">To Venue</th><th style=""text-align:center;"">From Venue</th></tr>")
                            resultText.Append("</thead><tbody>")

                            resultText.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("PartID"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("LastName"), "")) & " " & Server.HtmlEncode(nzStr(dr("FirstName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("Mobile"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("Custom07"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("PassportExpiry"), "")) & "</td><td style=""text-align:center;"">")

                            ' The "To Venue" cell shows a tick for TransportTo, TransportToFree,
                            ' TransportBoth or TransportBothFree, and a cross for anything else,
                            ' including an empty Custom05.
                            If nzStr(dr("Custom05"), "") = "TransportTo" Or nzStr(dr("Custom05"), "") = "TransportToFree" Then
                                resultText.Append("<img src='http://events.example/site/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            ElseIf nzStr(dr("Custom05"), "") = "TransportBoth" Or nzStr(dr("Custom05"), "") = "TransportBothFree" Then
                                resultText.Append("<img src='http://events.example/site/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                resultText.Append("<img src='http://events.example/site/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If

                            resultText.Append("</td><td style=""text-align:center;"">")

                            ' Same as above for the "From Venue" cell, using TransportFrom and
                            ' TransportFromFree plus the two "Both" values.
                            If nzStr(dr("Custom05"), "") = "TransportFrom" Or nzStr(dr("Custom05"), "") = "TransportFromFree" Then
                                resultText.Append("<img src='http://events.example/site/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            ElseIf nzStr(dr("Custom05"), "") = "TransportBoth" Or nzStr(dr("Custom05"), "") = "TransportBothFree" Then
                                resultText.Append("<img src='http://events.example/site/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                resultText.Append("<img src='http://events.example/site/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If

                            ' The amount uses the default Double-to-string conversion rather than
                            ' the "n" format, so 1500 appears as "$1500" here but as "1,500.00" in
                            ' the payable labels.
                            resultText.Append("</td><td style=""text-align:center;"">" & Server.HtmlEncode(nzStr(dr("Category"), "")) & "</td><td style=""text-align:center;"">$" & nzDbl(dr("SumRegAmt"), 0) & "</td></tr>")
                            resultText.Append("</tbody></table>")

                        End If
                    Next

                End If
            End If


            ' Both labels show the decrypted id, which is 0 when the query value did not yield an
            ' integer.
            regid1.Text = RID
            regid2.Text = RID
            groupinglist.Text = resultText.ToString

            amtpayable1.Text = String.Format("{0:n}", mynumofpax)
            amtpayable2.Text = String.Format("{0:n}", mynumofpax)

            ' The integer counts are converted implicitly to strings for the labels.
            adultpax.Text = adult
            childpax.Text = compid
            ' RID is exposed to client script as window.RID.RegID; because RID is an Integer, the
            ' value is written as a bare numeric literal.
            headjs.Text = "<script type='text/javascript'>window.RID={ ""RegID"": " & RID & " };</script>"

        End If
    End Sub


End Class
