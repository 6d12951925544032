' Builds a registration confirmation page from an encrypted registration ID in the query string,
' reading the registrants, their personal details and their fees from the event tables. Page_Load
' counts the main rows for that ID to choose between a grouped layout and a single-registrant
' layout, then runs the matching query. From the returned rows it fills the contact, event and
' count labels and appends one HTML table per group to a StringBuilder. The EventGID taken from
' the registrant with RegIndex 1 then drives a second query for the payment timing and cheque
' payee text. All accumulators are written to the page labels together at the end, so the totals
' shown depend on the order in which the queries return rows.
Imports IGWebAppSecure

''' <summary>
''' Code-behind for the confirmation page; all work happens once in Page_Load on the first request,
''' and nothing is recomputed on postback.
''' </summary>
Public Class Confirmation_PRIBEVAN
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' rst holds the registrant rows from whichever query branch runs; rst_timing holds the
            ' payment option rows read afterwards.
            Dim rst, rst_timing As DataTable
            rst = Nothing : rst_timing = Nothing

            ' Per-category attendee counters, incremented only in the grouped branch; in the
            ' single-registrant branch they stay 0 and the page shows zeros.
            Dim AttendeeCountWA As Integer = 0
            Dim AttendeeCountNA As Integer = 0
            Dim AttendeeCountW_child As Integer = 0
            Dim AttendeeCountNA_child As Integer = 0
            Dim AttendeeCountYouth As Integer

            Dim sSQL, sSQL_timing As String
            sSQL_timing = String.Empty
            sSQL = String.Empty

            ' GrpIDcurrent receives the EventGID of the registrant with RegIndex 1 and keys the
            ' payment options query. latestRegIndex and latestGrpIndex remember the previous row's
            ' indexes, so consecutive rows for the same person or the same group are recognised.
            Dim GrpIDcurrent As Integer = 0
            Dim latestRegIndex As Integer = 0
            Dim latestGrpIndex As Integer = 0

            ' Running amount payable: one RegAmt per group in the grouped branch, or the single
            ' registrant's RegAmt in the other branch.
            Dim latest_amt As Double = 0
            Dim groupingHTML As New Text.StringBuilder

            ' The key string passed to the decryption is 'EVT' followed by this request's app
            ' path; whatever produced the RID value must have used the same string.
            Dim CurrentAppName As String = "EVT" & GetReqAppPath()
            ' 0 is the fallback passed to NZInt, and whatever RegID results flows into every query
            ' below.
            Dim RegID As Integer = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), CurrentAppName), 0)

            ' More than one main row for this RegID selects the grouped layout; exactly one row,
            ' or none, falls through to the single-registrant layout.
            If ExecSQLScalar("SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & RegID) > 1 Then
                ' A1 takes each 'Group' row: its RegIndex becomes GrpIndex and its FieldVal names
                ' the applicant's RegIndex. A2 adds the group's matrix row at the same index, with
                ' its FieldVal and RegAmt. The main row and the event setup supply names and
                ' LongDesc. The PIVOT turns each applicant's PassportNo, PassportExpiry, TShirt,
                ' TransportFrom, TransportTo and CarPark rows into columns, with MIN picking one
                ' value per field. Sorting by GrpIndex, then RegIndex, keeps each group's members
                ' together, which the loop below relies on.
                sSQL = "SELECT M.EventGID, LongDesc, A1.RegID, A1.GrpIndex, A2.FieldName, A2.FieldVal, dbo.fnMain_GetStrSegment(A2.FieldVal,N'_',2) AS GrpInfo, RegAmt, M.*, [PassportNo], [PassportExpiry], [TShirt], [TransportFrom], [TransportTo], [CarPark] " & _
                "FROM (SELECT A1.RegID, A1.RegIndex AS GrpIndex, A1.FieldName, A1.FieldVal AS 'ApplicantIdx' FROM tblEvtRegIndexAll A1 WHERE A1.FieldName IN ('Group') AND A1.RegID = " & RegID & ") A1 " & _
                "INNER Join (SELECT A1.RegIndex AS GrpIndex, A1.FieldName, A1.FieldVal, RegAmt FROM tblEvtRegIndexAll A1 WHERE A1.FieldName IN ('GRP_GrpMatrix', 'ADMGRP_GrpMatrix') AND A1.RegID = " & RegID & ") A2 ON A1.GrpIndex = A2.GrpIndex " & _
                "INNER JOIN tblEvtRegIndexMain M ON M.RegID = A1.RegID AND ApplicantIdx = M.RegIndex " & _
                "INNER JOIN tblEvtSetup S ON S.EventGID = M.EventGID " & _
                "INNER Join (SELECT [RegIndex],[PassportNo], [PassportExpiry], [TShirt], [TransportFrom], [TransportTo], [CarPark] FROM (SELECT RegIndex, RegID, FieldName, FieldVal, RegAmt " & _
                "FROM tblEvtRegIndexAll WHERE RegID = " & RegID & " AND FieldName NOT IN ('GRP_GrpMatrix', 'ADMGRP_GrpMatrix', 'Group')) AS SourceTable " & _
                "PIVOT ( MIN(FieldVal) FOR FieldName IN ([PassportNo], [PassportExpiry], [TShirt], [TransportFrom], [TransportTo], [CarPark])) AS PivotTable) tmp ON ApplicantIdx = tmp.RegIndex " & _
                "ORDER BY GrpIndex ASC, RegIndex; "

                ' Rows are processed only when ExecSQLDR returns a positive value; otherwise the
                ' labels and the grouping HTML stay empty.
                If ExecSQLDR(sSQL, rst) > 0 Then
                    Me.registrantLbl.InnerText = "The registrant(s) and grouping(s) under this registration are as follows:"
                    For Each dr As DataRow In rst.Rows
                        ' Only a row with RegIndex 1 fills the contact and event labels. If that
                        ' registrant appears in several rows, the labels are written again with
                        ' the same values. If no row has RegIndex 1, GrpIDcurrent stays 0.
                        If dr.Item("RegIndex") = 1 Then
                            GrpIDcurrent = NZInt(dr.Item("EventGID"), 0)
                            Dim validateEmail As String = NZStr(dr.Item("Email"), "")


                            Me.mainfirstname1.Text = "<strong>" & Server.HtmlEncode(NZStr(dr.Item("FirstName"), "") & " " & NZStr(dr.Item("LastName"), "")) & "</strong>,"
                            Me.mainfirstname2.Text = "<strong>" & Server.HtmlEncode(NZStr(dr.Item("FirstName"), "") & " " & NZStr(dr.Item("LastName"), "")) & "</strong>"
                            ' Mobile is shown when it is present, otherwise Tel; either one is
                            ' HTML-encoded before it goes into the label.
                            Dim validate As String = NZStr(dr.Item("Mobile"), "")
                            If (Not String.IsNullOrEmpty(validate)) Then
                                Me.maincontactno1.Text = Server.HtmlEncode(NZStr(dr.Item("Mobile"), ""))
                            Else
                                Me.maincontactno1.Text = Server.HtmlEncode(NZStr(dr.Item("Tel"), ""))
                            End If

                            Me.eventname0.Text = NZStr(dr.Item("LongDesc"), "")
                            Me.eventname1.Text = NZStr(dr.Item("LongDesc"), "")
                            Me.eventname2.Text = NZStr(dr.Item("LongDesc"), "")
                            Me.eventname3.Text = NZStr(dr.Item("LongDesc"), "")
                        End If

                        ' A person is counted only when RegIndex differs from the previous row's,
                        ' so consecutive rows for one registrant count once: the RegIndex sequence
                        ' 1, 1, 2 adds two attendees. Because rows are sorted by group first, a
                        ' RegIndex that reappears after a different one is counted again.
                        If latestRegIndex <> NZInt(dr.Item("RegIndex"), 0) Then
                            latestRegIndex = NZInt(dr.Item("RegIndex"), 0)

                            ' Categories match regardless of case because the value is lowered
                            ' first; any other category, or an empty one, adds to no counter.
                            Select Case NZStr(dr.Item("IndexCategory"), "").ToLower
                                Case "working"
                                    AttendeeCountWA = AttendeeCountWA + 1
                                Case "nonworking"
                                    AttendeeCountNA = AttendeeCountNA + 1
                                Case "child"
                                    AttendeeCountW_child = AttendeeCountW_child + 1
                                Case "infant"
                                    AttendeeCountNA_child = AttendeeCountNA_child + 1
                                Case "youth"
                                    AttendeeCountYouth = AttendeeCountYouth + 1
                                Case Else
                            End Select
                        End If

                        ' A GrpIndex greater than the last one seen starts a new group, and
                        ' because rows are sorted ascending this happens once per group. Example:
                        ' groups 1 and 2 with RegAmt 200 and 350 add 550 to latest_amt, however
                        ' many members each group has.
                        If latestGrpIndex < NZInt(dr.Item("GrpIndex"), 0) Then
                            latestGrpIndex = NZInt(dr.Item("GrpIndex"), 0)

                            latest_amt = latest_amt + NZDbl(dr.Item("RegAmt"), 0)

                            ' Group 1 opens the first table. Any later group first closes the
                            ' previous table's body and table, then opens its own. Only group 1's
                            ' header also carries the encoded GrpInfo text.
                            If latestGrpIndex = 1 Then
                                groupingHTML.Append("<table style=""width:100%;margin-bottom:20px;"">")
                                ' With -1 as the digits argument, FormatNumber uses the regional
                                ' setting for the number of decimals and the number format.
                                groupingHTML.Append("<thead><tr><th colspan=""8"" style=""text-align:left;"">Group " & NZStr(dr.Item("GrpIndex"), "") & " (Total Cost = S$" & FormatNumber(dr.Item("RegAmt"), -1) & ") (" & Server.HtmlEncode(NZStr(dr.Item("GrpInfo"), "")) & ")</th></tr>")
                                ' Two header rows: the first spans Passport and Transportation
                                ' over two columns each, and the second names those sub-columns,
                                ' giving the eight columns that match colspan 8.
                                groupingHTML.Append("<tr><th rowspan=""2"" style=""text-align:center;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">NRIC</th><th colspan=""2"" style=""text-align:center;"">Passport</th><th rowspan=""2"" style=""text-align:center;"">T-Shirt</th><th colspan=""2"" style=""text-align:center;"">Transportation</th><th rowspan=""2"" style=""text-align:center;"">Car Park</th></tr>")
                                groupingHTML.Append("<tr><th style=""text-align:center;"">Number</th><th style=""text-align:center;"">Expiry</th><th style=""text-align:center;"">To Venue</th><th style=""text-align:center;"">From Venue</th></tr>")
                                groupingHTML.Append("</thead><tbody>")
                                ' Each member cell is HTML-encoded, and EntityKey fills the NRIC
                                ' column.
                                groupingHTML.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("FirstName"), "") & " " & NZStr(dr.Item("LastName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("EntityKey"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("PassportNo"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("PassportExpiry"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("TShirt"), "")) & "</td><td style=""text-align:center;"">")
                                ' NZBool with a False fallback means a missing or null flag shows
                                ' the cross icon. TransportTo fills the To Venue column and
                                ' TransportFrom fills the From Venue column.
                                If NZBool(dr.Item("TransportTo"), False) Then
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                                Else
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                                End If
                                groupingHTML.Append("</td><td style=""text-align:center;"">")
                                If NZBool(dr.Item("TransportFrom"), False) Then
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                                Else
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                                End If
                                groupingHTML.Append("</td><td style=""text-align:center;"">")
                                If NZBool(dr.Item("CarPark"), False) Then
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                                Else
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                                End If
                                groupingHTML.Append("</td></tr>")
                            Else
                                ' These closing tags end the previous group's table before the new
                                ' group's table starts.
                                groupingHTML.Append("</tbody></table>")
                                groupingHTML.Append("<table style=""width:100%;margin-bottom:20px;"">")
                                ' Same layout as the first group's table, except that the header
                                ' leaves out GrpInfo.
                                groupingHTML.Append("<thead><tr><th colspan=""8"" style=""text-align:left;"">Group " & NZStr(dr.Item("GrpIndex"), "") & " (Total Cost = S$" & FormatNumber(dr.Item("RegAmt"), -1) & ")</th></tr>")
                                groupingHTML.Append("<tr><th rowspan=""2"" style=""text-align:center;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">NRIC</th><th colspan=""2"" style=""text-align:center;"">Passport</th><th rowspan=""2"" style=""text-align:center;"">T-Shirt</th><th colspan=""2"" style=""text-align:center;"">Transportation</th><th rowspan=""2"" style=""text-align:center;"">Car Park</th></tr>")
                                groupingHTML.Append("<tr><th style=""text-align:center;"">Number</th><th style=""text-align:center;"">Expiry</th><th style=""text-align:center;"">To Venue</th><th style=""text-align:center;"">From Venue</th></tr>")
                                groupingHTML.Append("</thead><tbody>")
                                groupingHTML.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("FirstName"), "") & " " & NZStr(dr.Item("LastName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("EntityKey"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("PassportNo"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("PassportExpiry"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("TShirt"), "")) & "</td><td style=""text-align:center;"">")
                                If NZBool(dr.Item("TransportTo"), False) Then
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                                Else
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                                End If
                                groupingHTML.Append("</td><td style=""text-align:center;"">")
                                If NZBool(dr.Item("TransportFrom"), False) Then
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                                Else
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                                End If
                                groupingHTML.Append("</td><td style=""text-align:center;"">")
                                If NZBool(dr.Item("CarPark"), False) Then
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                                Else
                                    groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                                End If
                                groupingHTML.Append("</td></tr>")
                            End If

                        Else
                            ' Same GrpIndex as the previous row means another member of the open
                            ' group, added as a single row without changing the total.
                            groupingHTML.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("FirstName"), "") & " " & NZStr(dr.Item("LastName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("EntityKey"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("PassportNo"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("PassportExpiry"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr.Item("TShirt"), "")) & "</td><td style=""text-align:center;"">")
                            If NZBool(dr.Item("TransportTo"), False) Then
                                groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If
                            groupingHTML.Append("</td><td style=""text-align:center;"">")
                            If NZBool(dr.Item("TransportFrom"), False) Then
                                groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If
                            groupingHTML.Append("</td><td style=""text-align:center;"">")
                            If NZBool(dr.Item("CarPark"), False) Then
                                groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If
                            groupingHTML.Append("</td></tr>")
                        End If
                    Next

                    ' The last group's table is closed after the loop. The grouping section and
                    ' its note are made visible only in this branch.
                    groupingHTML.Append("</tbody></table>")
                    Me.groupindDiv.Visible = True
                    Me.grptxtred.Visible = True


                End If
            Else
                ' Single-registrant query: it joins the main row to the same pivoted personal
                ' fields and to the 'SNG_SngMatrix' row that supplies RegAmt, limited to this
                ' RegID. Here the pivot excludes 'SNG_SngMatrix' and 'Group' rows rather than the
                ' group matrix names.
                sSQL = "SELECT RegAmt, LongDesc, M.*, tmp.* FROM tblEvtRegIndexMain M " & _
                    "INNER JOIN (SELECT [RegIndex],[PassportNo], [PassportExpiry], [TShirt], [TransportFrom], [TransportTo], [CarPark] FROM (SELECT RegIndex, RegID, FieldName, FieldVal, RegAmt " & _
                    "FROM tblEvtRegIndexAll WHERE RegID = " & RegID & " AND FieldName NOT IN ('SNG_SngMatrix', 'Group')) AS SourceTable " & _
                    "PIVOT ( MIN(FieldVal) FOR FieldName IN ([PassportNo], [PassportExpiry], [TShirt], [TransportFrom], [TransportTo], [CarPark])) AS PivotTable) tmp ON M.RegIndex = tmp.RegIndex " & _
                    "INNER JOIN tblEvtSetup S ON M.EventGID = S.EventGID " & _
                    "INNER JOIN (SELECT RegAmt, RegID, RegIndex FROM tblEvtRegIndexAll WHERE FieldName = 'SNG_SngMatrix') tmp2 ON tmp2.RegID = m.RegID AND tmp2.RegIndex = tmp.RegIndex " &
                    "WHERE tmp2.RegID = " & RegID

                If ExecSQLDR(sSQL, rst) > 0 Then
                    Me.registrantLbl.InnerText = "The registrant under this registration are as follows:"
                    ' Only the first returned row is used; any further rows are ignored.
                    Dim dr2 As DataRow = rst.Rows(0)

                    ' The contact labels, GrpIDcurrent and the amount are set only when that row
                    ' has RegIndex 1; otherwise latest_amt and GrpIDcurrent stay 0. eventname0 is
                    ' not set in this branch.
                    If dr2.Item("RegIndex") = 1 Then

                        GrpIDcurrent = NZInt(dr2.Item("EventGID"), 0)
                        latest_amt = latest_amt + NZDbl(dr2.Item("RegAmt"), 0)
                        Dim validateEmail As String = NZStr(dr2.Item("Email"), "")

                        Me.mainfirstname1.Text = "<strong>" & Server.HtmlEncode(NZStr(dr2.Item("FirstName"), "") & " " & NZStr(dr2.Item("LastName"), "")) & "</strong>,"
                        Me.mainfirstname2.Text = "<strong>" & Server.HtmlEncode(NZStr(dr2.Item("FirstName"), "") & " " & NZStr(dr2.Item("LastName"), "")) & "</strong>"
                        Dim validate As String = NZStr(dr2.Item("Mobile"), "")
                        If (Not String.IsNullOrEmpty(validate)) Then
                            Me.maincontactno1.Text = Server.HtmlEncode(NZStr(dr2.Item("Mobile"), ""))
                        Else
                            Me.maincontactno1.Text = Server.HtmlEncode(NZStr(dr2.Item("Tel"), ""))
                        End If


                        Me.eventname1.Text = NZStr(dr2.Item("LongDesc"), "")
                        Me.eventname2.Text = NZStr(dr2.Item("LongDesc"), "")
                        Me.eventname3.Text = NZStr(dr2.Item("LongDesc"), "")
                    End If
                    ' One table with a single registrant row, laid out like the grouped tables,
                    ' but with the overall total in its header.
                    groupingHTML.Append("<table style=""width:100%;margin-bottom:20px;"">")
                    ' The 'n' format groups thousands and uses the culture's default number of
                    ' decimals; for example, 1234.5 shows as 1,234.50 under an en-US culture.
                    groupingHTML.Append("<thead><tr><th colspan=""8"" style=""text-align:left;"">Total Cost = S$" & String.Format("{0:n}", latest_amt) & "</th></tr>")
                    groupingHTML.Append("<tr><th rowspan=""2"" style=""text-align:center;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">NRIC</th><th colspan=""2"" style=""text-align:center;"">Passport</th><th rowspan=""2"" style=""text-align:center;"">T-Shirt</th><th colspan=""2"" style=""text-align:center;"">Transportation</th><th rowspan=""2"" style=""text-align:center;"">Car Park</th></tr>")
                    groupingHTML.Append("<tr><th style=""text-align:center;"">Number</th><th style=""text-align:center;"">Expiry</th><th style=""text-align:center;"">To Venue</th><th style=""text-align:center;"">From Venue</th></tr>")
                    groupingHTML.Append("</thead><tbody>")
                    groupingHTML.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr2.Item("FirstName"), "") & " " & NZStr(dr2.Item("LastName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr2.Item("EntityKey"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr2.Item("PassportNo"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr2.Item("PassportExpiry"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr2.Item("TShirt"), "")) & "</td><td style=""text-align:center;"">")
                    If NZBool(dr2.Item("TransportTo"), False) Then
                        groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                    Else
                        groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                    End If
                    groupingHTML.Append("</td><td style=""text-align:center;"">")
                    If NZBool(dr2.Item("TransportFrom"), False) Then
                        groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                    Else
                        groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                    End If
                    groupingHTML.Append("</td><td style=""text-align:center;"">")
                    If NZBool(dr2.Item("CarPark"), False) Then
                        groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                    Else
                        groupingHTML.Append("<img src='http://events.example/app/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                    End If
                    groupingHTML.Append("</td></tr>")

                    groupingHTML.Append("</tbody></table>")
                End If
            End If

            ' GrpIDcurrent holds the registrant's EventGID here; when no row with RegIndex 1 was
            ' seen it is still 0, and the lookup uses EventGID 0.
            sSQL_timing = "SELECT FieldVal, Description FROM tblEvtSetupOptions WHERE EventGID = " & GrpIDcurrent & " AND FieldName = 'Payment' AND FieldVal IN ('Timing', 'ChequeTo')"

            ExecSQLDR(sSQL_timing, rst_timing)

            ' Each matching option sets its label. If several rows share a FieldVal, the last one
            ' read wins, and an option with no row leaves its label unchanged.
            For Each dr As DataRow In rst_timing.Rows
                Select Case NZStr(dr.Item("FieldVal"), "")
                    Case "Timing"
                        Me.timing.Text = NZStr(dr.Item("Description"), "")
                    Case "ChequeTo"
                        Me.chequeTo.Text = NZStr(dr.Item("Description"), "")
                End Select
            Next

            ' Labels are filled only after both queries have run; the registration ID and the
            ' amount each appear in two labels with the same value.
            Me.regid1.Text = RegID
            Me.regid2.Text = RegID
            Me.groupinglist.Text = groupingHTML.ToString
            ' grppax shows the highest GrpIndex seen, which equals the number of groups when
            ' groups are numbered from 1 without gaps; in the single-registrant branch it stays 0.
            Me.grppax.Text = latestGrpIndex
            ' Both amount labels use the same 'n' formatting as the single-registrant table
            ' header.
            Me.amtpayable1.Text = String.Format("{0:n}", latest_amt)
            Me.amtpayable2.Text = String.Format("{0:n}", latest_amt)
            ' The category counts come from the grouped loop only, one per distinct run of
            ' RegIndex.
            Me.adultpax.Text = AttendeeCountWA
            Me.nwapax.Text = AttendeeCountNA
            Me.childpax.Text = AttendeeCountW_child
            Me.infantpax.Text = AttendeeCountNA_child
            Me.youthpax.Text = AttendeeCountYouth


        End If
    End Sub

End Class
