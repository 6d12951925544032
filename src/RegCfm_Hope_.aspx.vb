Imports System.Data.SqlClient
Imports System.Text

Public Class RegCfm_Hope_
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs only on the first request. It decrypts the registration id, builds the payment history
    ''' and per-registrant tables, and fills the totals. Any runtime error jumps to ErrHandler,
    ''' which logs it and leaves the controls with whatever values they had by then.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo ErrHandler
        If Not IsPostBack Then
            Dim rsData As DataTable = Nothing
            Dim rsData1 As DataTable = Nothing
            Dim strQuery As String
            Dim rtnPassphrase As String
            Dim rtnEncRID As String
            Dim intRegID As Integer
            Dim intEventGID As Integer = 0
            Dim strEmail As String = String.Empty
            Dim strDate As String = String.Empty
            Dim strTime As String = String.Empty
            Dim paxCount As Integer = 0
            Dim applicantCount As Integer = 0
            Dim ticketCount As Integer = 0
            Dim amtPayable As Double = 0.0
            Dim sb_rsArray As New StringBuilder()
            Dim sb_Group As New StringBuilder()

            Dim Totalpaidup As Double = 0.0
            Dim Totalremainder As Double = 0.0

            ' The passphrase joins a fixed prefix with the application path; RegStatus builds it
            ' the same way, so both pages decrypt the same RID values.
            rtnPassphrase = "EVT" & IGWebAppSecure.Main.GetReqAppPath()
            rtnEncRID = modData.NZStr(Request.QueryString("RID"), "")
            ' The query-string RID takes priority; the session value is only a fallback, and using
            ' it is logged as a warning.
            If Len(rtnEncRID) = 0 Then
                rtnEncRID = modData.NZStr(Web.HttpContext.Current.Session("EvtEncRID"), "")
                modSupport.ModuleLog("RegCfm_Hope_ : WARNING - no RID from QS, falling back to session variable!", modLogging.SeverityLvl.ErrorNotify)
            End If
            ' An empty or undecryptable RID becomes 0 through NZInt; unlike RegStatus there is no
            ' early exit, so the queries below run with RegID 0.
            intRegID = modData.NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(rtnEncRID, rtnPassphrase), 0)
            modSupport.ModuleLog("RegCfm_Hope_ : This is the RID for RegCfm_Hope_ Page : " & intRegID & " | Decrypt : " & Request.QueryString("RID"), modLogging.SeverityLvl.DebugInfo)

            Dim strGroupInfo As String = ""
            Dim strHour As String = ""

            'ADD THE QUERY FOR PAYMENT INFO
            strQuery = "EXEC [dbo].[spEvt_GetRegPayDetails] " & intRegID
            ' ExecSQLDR fills rsData and returns its row count; with no payment rows both totals
            ' show as 0.00.
            If modData.ExecSQLDR(strQuery, rsData) > 0 Then
                sb_rsArray.Append("<table style=""width:100%;border-collapse:collapse;""><tbody>")
                sb_rsArray.Append("<tr><th style=""text-align:center; width:150px;"">Pay Type</th><th style=""text-align:center;"">Payment Details</th><th style=""text-align:center;"">Amount Collected</th><th style=""text-align:center;"">Date of Collection</th><th style=""text-align:center;"">Collected By</th></tr>")

                ' The paid-up and remainder totals are read only from the first row; these columns
                ' on later rows are ignored.
                Totalpaidup = rsData.Rows(0)("PaidUpAmount")
                Totalremainder = rsData.Rows(0)("Remainder")

                For Each objDR As DataRow In rsData.Rows
                    sb_rsArray.Append("<tr>")

                    sb_rsArray.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(modData.NZStr(objDR("PayType"), "")) & "</td>")
                    sb_rsArray.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(modData.NZStr(objDR("PayDetails2"), "")) & "</td>")
                    ' "{0:n}" gives group separators and two decimals, e.g. 1234.5 becomes
                    ' "1,234.50", following the current culture.
                    sb_rsArray.Append("<td style=""text-align:center;"">" & " SGD $ " & String.Format("{0:n}", objDR("PaidAmt")) & "</td>")

                    ' A null RecDate falls back to the current time rather than a blank cell.
                    sb_rsArray.Append("<td style=""text-align:center;"">" & Format(modData.NZDate(objDR("RecDate"), Now), "dd-MMM-yyyy HH:mm") & "</td>")
                    sb_rsArray.Append("<td style=""text-align:center;"">" & Server.HtmlEncode(modData.NZStr(objDR("DisplayName"), "")) & "</td>")
                    sb_rsArray.Append("</tr>")

                Next
                sb_rsArray.Append("</table>")
                paydetailinfo.Text = sb_rsArray.ToString()
                lblpaidup.Text = String.Format("{0:n}", Totalpaidup)
                lblremainder.Text = String.Format("{0:n}", Totalremainder)
            Else
                lblpaidup.Text = String.Format("{0:n}", 0)
                lblremainder.Text = String.Format("{0:n}", 0)
            End If
            ' rsData is cleared before it is reused for the registrant query.
            rsData = Nothing


            'ADD UP THE QUERY INFO
            'CHECK TOTAL NUMBER OF REGISTRANTS
            strQuery = "SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & intRegID
            ' The count check gates the detail procedure; with no registrants the group list stays
            ' empty, and both the payable amount and the applicant count stay 0.
            If modData.ExecSQLScalar(strQuery) >= 1 Then
                strQuery = "EXEC [dbo].[spEvt_GetIndividualRegDetails] " & intRegID
                If modData.ExecSQLDR(strQuery, rsData) > 0 Then
                    registrantLbl.InnerText = "The registrant(s) and grouping(s) under this registration are as follows:"
                    For Each objDR As DataRow In rsData.Rows
                        ' Only the row with RegIndex 1 fills the main contact's name, phone and
                        ' event name.
                        If objDR("RegIndex") = 1 Then
                            intEventGID = modData.NZInt(objDR("EventGID"), 0)
                            strEmail = modData.NZStr(objDR("Email1"), "")

                            mainfirstname1.Text = "<strong>" & Server.HtmlEncode(modData.NZStr(objDR("DisplayName"), "")) & "</strong>"
                            mainfirstname2.Text = Server.HtmlEncode(modData.NZStr(objDR("DisplayName"), ""))

                            ' The mobile number is preferred; Tel1 is used only when the mobile is
                            ' empty.
                            If Not String.IsNullOrEmpty(modData.NZStr(objDR("Mobile"), "")) Then
                                maincontactno1.Text = Server.HtmlEncode(modData.NZStr(objDR("Mobile"), ""))
                            Else
                                maincontactno1.Text = Server.HtmlEncode(modData.NZStr(objDR("Tel1"), ""))
                            End If

                            eventname1.Text = modData.NZStr(objDR("LongDesc"), "")
                        End If

                        ' Eight FieldVal codes each count as one applicant, compared in lower
                        ' case. Any other value, including empty, is not counted, but its
                        ' SumRegAmt still adds to the payable total below.
                        Select Case modData.NZStr(objDR("FieldVal"), "").ToLower
                            Case "cl"
                                applicantCount = applicantCount + 1
                            Case "cl1"
                                applicantCount = applicantCount + 1
                            Case "cl2"
                                applicantCount = applicantCount + 1
                            Case "dh"
                                applicantCount = applicantCount + 1
                            Case "ftnw"
                                applicantCount = applicantCount + 1
                            Case "ftw"
                                applicantCount = applicantCount + 1
                            Case "ptnw"
                                applicantCount = applicantCount + 1
                            Case "ptw"
                                applicantCount = applicantCount + 1
                        End Select

                        ' Amounts add up over every row, e.g. rows of 50 and 30 give 80, shown as
                        ' "80.00".
                        amtPayable = amtPayable + modData.NZDbl(objDR("SumRegAmt"), 0.0)

                        ' Each row with a non-empty FieldVal gets its own table, so three such
                        ' rows produce three separate tables.
                        If Not modData.NZStr(objDR("FieldVal"), "") = "" Then
                            sb_Group.Append("<table style=""width:100%;margin-bottom:20px;""><thead>")
                            sb_Group.Append("<tr><th rowspan=""2"" style=""text-align:center; width:150px;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">Mobile</th><th colspan=""2"" style=""text-align:center;"">Date Attending</th><th rowspan=""2"" style=""text-align:center;"">Category</th><th rowspan=""2"" style=""text-align:center;"">Amount</th></tr>")
                            sb_Group.Append("<tr><th style=""text-align:center;"">3 June</th><th style=""text-align:center;"">4 June</th></tr>")
                            sb_Group.Append("</thead><tbody>")
                            sb_Group.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(modData.NZStr(objDR("DisplayName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(modData.NZStr(objDR("Mobile"), "")) & "</td><td style=""text-align:center;"">")

                            ' The two attendance columns show a tick or a cross by exact,
                            ' case-sensitive match of Custom01 and Custom02.
                            If modData.NZStr(objDR("Custom01"), "") = "3June" Then
                                sb_Group.Append("<img src='https://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                sb_Group.Append("<img src='https://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If

                            sb_Group.Append("</td><td style=""text-align:center;"">")

                            If modData.NZStr(objDR("Custom02"), "") = "4June" Then
                                sb_Group.Append("<img src='https://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                sb_Group.Append("<img src='https://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If

                            ' The amount here is the raw double, e.g. 50 becomes "$50", not
                            ' formatted like the totals.
                            sb_Group.Append("</td><td style=""text-align:center;"">" & Server.HtmlEncode(modData.NZStr(objDR("Category"), "")) & "</td><td style=""text-align:center;"">$" & modData.NZDbl(objDR("SumRegAmt"), 0.0) & "</td></tr>")
                            sb_Group.Append("</tbody></table>")
                        End If

                    Next
                End If
            End If

            ' These are set after the query blocks, so the RegID and zero totals still appear when
            ' no rows were found.
            regid1.Text = intRegID
            regid2.Text = intRegID
            groupinglist.Text = sb_Group.ToString()
            amtpayable1.Text = String.Format("{0:n}", amtPayable)
            amtpayable2.Text = String.Format("{0:n}", amtPayable)
            applicantpax.Text = applicantCount

            'Popup Window Parent Page Mod - Calculate and pass variables for /rsvp page
            headjs.Text = "<script type='text/javascript'>window.RID={ ""RegID"": " & intRegID & " };</script>"

        End If
        Exit Sub
' Logs the error number and description; the response still renders with the controls as they
' stood when the error occurred.
ErrHandler:
        modSupport.ModuleLog("RegCfm.aspx Err " & Err.Number & ": " & Err.Description, modLogging.SeverityLvl.ErrorNotify)
    End Sub

End Class
