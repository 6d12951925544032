Imports System.Web.UI
Imports System.Web.UI.WebControls
''' <summary>
''' On the first load, the page reads the encrypted RID query value as a registration number and
''' checks that the main index table has rows for it. It then runs one joined query that returns one
''' row per registrant, carrying room type, summed charges, group, passport fields and category. A
''' single pass over those rows does three things: it fills the contact and event labels from
''' registrant 1, counts adults and children by room type, and builds one HTML table per registrant.
''' After the pass, the labels receive the registration number, the table markup, the total and the
''' head counts.
''' </summary>
Public Class Confirmation_SYTEVIO_
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            Dim dtReg As DataTable = Nothing

            Dim EventGID As Integer = 0
            Dim strEmail As String = String.Empty

            Dim PackageKid As Integer = 0


            Dim PackageAdult As Integer = 0
            Dim dblTotalAmt As Double = 0


            Dim sMsgBody As New Text.StringBuilder
            ' The decryption passphrase is "EVT" plus the request's application path, so an RID
            ' only decodes under the same path; the 0 passed to NZInt is the fallback registration
            ' number.
            Dim EvtAppPath As String = "EVT" & IGWebAppSecure.Main.GetReqAppPath()
            Dim RegID As Integer = NZInt(cTripleDES_Simple.SimpleDecrypt_URLSafe(Request.QueryString("RID"), EvtAppPath), 0)

            ' When the count is zero, such as for a RegID of 0, both queries are skipped and the
            ' labels further down still show the RegID with zero totals and counts.
            If ExecSQLScalar("SELECT COUNT(*) FROM tblEvtRegIndexMain WHERE RegID = " & RegID, 240, False, "") >= 1 Then
                ' A1 gives one RoomType row per RegIndex, and S1 sums RegAmt over AdjustAmount,
                ' RoomType and Transportation for that index. A2 matches on RegID alone, so each
                ' Group row pairs with every registrant. A3 pivots PassportNo and PassportExpiry
                ' using MIN, and its INNER JOIN drops a registrant with no field rows other than
                ' the four excluded names. Ordering by RegIndex puts registrant 1 first.
                If ExecSQLDR("SELECT M.EventGID,S.LongDesc,A1.RegID,A2.GroupID,A1.FieldName,A1.FieldVal,A1.RegAmt,S1.SumRegAmt,M.*,A3.PassportNo,A3.PassportExpiry,ISNULL(O.Description,'') AS [Category] " &
                "FROM (SELECT RegID,RegIndex,FieldName,FieldVal,RegAmt FROM tblEvtRegIndexAll WHERE FieldName IN ('RoomType') AND RegID = " & RegID & ") A1 " &
                "LEFT JOIN (SELECT RegID,RegIndex,SUM(RegAmt) AS SumRegAmt FROM tblEvtRegIndexAll " &
                " WHERE FieldName IN ('AdjustAmount','RoomType','Transportation') AND RegID = " & RegID &
                " GROUP BY RegIndex,RegID) S1 ON A1.RegID=S1.RegID AND A1.RegIndex=S1.RegIndex " &
                "LEFT JOIN (SELECT RegID,FieldName,FieldVal AS [GroupID] FROM tblEvtRegIndexAll WHERE FieldName IN('Group') AND RegID = " & RegID & " ) A2 " &
                "ON A1.RegID=A2.RegID INNER JOIN tblEvtRegIndexMain M ON M.RegID=A1.RegID AND A1.RegIndex=M.RegIndex " &
                "INNER JOIN tblEvtSetup S ON S.EventGID = M.EventGID " &
                "LEFT JOIN tblEvtSetupOptions O ON S.EventGID=O.EventGID AND M.IndexCategory=O.FieldVal " &
                "INNER JOIN (SELECT [RegIndex],[PassportNo], [PassportExpiry] " &
                            "FROM (SELECT RegIndex, RegID, FieldName, FieldVal, RegAmt " &
                                    "FROM tblEvtRegIndexAll WHERE RegID = " & RegID & " AND FieldName NOT IN ('RoomType', 'Transportation', 'Group','AdjustAmount')) AS SourceTable " &
                            "PIVOT ( MIN(FieldVal) FOR FieldName IN ([PassportNo], [PassportExpiry])) AS PivotTable) A3 " &
                "ON A1.RegIndex=A3.RegIndex ORDER BY M.RegIndex ASC;", dtReg, 240, False, "") > 0 Then

                    Me.registrantLbl.InnerText = "The registrant(s) and grouping(s) under this registration are as follows:"

                    For Each dr As DataRow In dtReg.Rows
                        ' The registrant with RegIndex 1 supplies the greeting, the contact number
                        ' and the event name.
                        If dr("RegIndex") = 1 Then
                            EventGID = NZInt(dr("EventGID"), 0)
                            strEmail = NZStr(dr("Email"), "")
                            mainfirstname1.Text = "<strong>" & Server.HtmlEncode(NZStr(dr("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(dr("LastName"), "")) & "</strong>,"
                            mainfirstname2.Text = "<strong>" & Server.HtmlEncode(NZStr(dr("FirstName"), "")) & " " & Server.HtmlEncode(NZStr(dr("LastName"), "")) & "</strong>"
                            ' A null or empty Mobile falls back to Tel.
                            If Not String.IsNullOrEmpty(NZStr(dr("Mobile"), "")) Then
                                maincontactno1.Text = Server.HtmlEncode(NZStr(dr("Mobile"), ""))
                            Else
                                maincontactno1.Text = Server.HtmlEncode(NZStr(dr("Tel"), ""))
                            End If
                            eventname1.Text = NZStr(dr("LongDesc"), "")
                            eventname2.Text = NZStr(dr("LongDesc"), "")
                            eventname3.Text = NZStr(dr("LongDesc"), "")
                        End If
                        ' The lowercase comparison ignores stored casing, and room values outside
                        ' the list add to neither count; for example, AdultTwin, AdultTwin and
                        ' ChildLess5 give 2 adults and 1 child.
                        Select Case NZStr(dr("FieldVal"), "").ToLower
                            Case "adultsingle"
                                PackageAdult += 1
                            Case "adulttriple"
                                PackageAdult += 1
                            Case "adulttwin"
                                PackageAdult += 1
                            Case "childless12"
                                PackageKid += 1
                            Case "childless12b"
                                PackageKid += 1
                            Case "childless5"
                                PackageKid += 1
                            Case "childless5b"
                                PackageKid += 1
                            Case "babycot"
                                PackageKid += 1
                        End Select
                        ' The total adds each registrant's summed charges; rows of 350 and 120.5
                        ' give 470.5.
                        dblTotalAmt += NZDbl(dr("SumRegAmt"), 0)

                        ' FieldName always comes from A1 and is therefore always RoomType, so in
                        ' effect this requires a non-empty room value; each qualifying registrant
                        ' gets its own complete table with headers.
                        If NZStr(dr("FieldName"), "") = "RoomType" And Not NZStr(dr("FieldVal"), "") = "" Then
                            sMsgBody.Append("<table style=""width:100%;margin-bottom:20px;""><thead>")
                            sMsgBody.Append("<tr><th rowspan=""2"" style=""text-align:center; width:150px;"">Full Name</th><th rowspan=""2"" style=""text-align:center;"">Mobile</th><th colspan=""2"" style=""text-align:center;"">Passport</th><th colspan=""2"" style=""text-align:center;"">Transportation</th><th rowspan=""2"" style=""text-align:center;"">Category</th><th rowspan=""2"" style=""text-align:center;"">Amount</th></tr>")
                            sMsgBody.Append("<tr><th style=""text-align:center;"">Number</th><th style=""text-align:center;"">Expiry</th><th style=""text-align:center;"">To Venue</th><th style=""text-align:center;"">From Venue</th></tr>")
                            sMsgBody.Append("</thead><tbody>")

                            ' The name cell shows the last name first, the passport number cell
                            ' reads Custom07, and the expiry comes from the pivoted A3 column.
                            sMsgBody.Append("<tr><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr("LastName"), "")) & " " & Server.HtmlEncode(NZStr(dr("FirstName"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr("Mobile"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr("Custom07"), "")) & "</td><td style=""text-align:center;"">" & Server.HtmlEncode(NZStr(dr("PassportExpiry"), "")) & "</td><td style=""text-align:center;"">")
                            ' In the To Venue column, TransportTo or TransportBoth shows the tick
                            ' image and any other value shows the cross.
                            If NZStr(dr("Custom05"), "") = "TransportTo" Then
                                sMsgBody.Append("<img src='http://portal.example/stg/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            ElseIf NZStr(dr("Custom05"), "") = "TransportBoth" Then
                                sMsgBody.Append("<img src='http://portal.example/stg/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                sMsgBody.Append("<img src='http://portal.example/stg/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If
                            sMsgBody.Append("</td><td style=""text-align:center;"">")
                            ' In the From Venue column, TransportFrom or TransportBoth shows the
                            ' tick image and any other value shows the cross.
                            If NZStr(dr("Custom05"), "") = "TransportFrom" Then
                                sMsgBody.Append("<img src='http://portal.example/stg/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            ElseIf NZStr(dr("Custom05"), "") = "TransportBoth" Then
                                sMsgBody.Append("<img src='http://portal.example/stg/styles/images/ui/ok-26.png' style='height:20px;width:20px;' />")
                            Else
                                sMsgBody.Append("<img src='http://portal.example/stg/styles/images/ui/cross-26.png' style='height:20px;width:20px;' />")
                            End If
                            ' The amount uses the default Double-to-string conversion, so 120.5
                            ' prints as "$120.5", unlike the formatted total below.
                            sMsgBody.Append("</td><td style=""text-align:center;"">" & NZStr(dr("Category"), "") & "</td><td style=""text-align:center;"">$" & NZDbl(dr("SumRegAmt"), 0) & "</td></tr>")
                            sMsgBody.Append("</tbody></table>")
                        End If
                    Next
                End If
            End If
            ' These assignments run whether or not a registration matched, so an undecodable or
            ' unknown RID shows 0 with empty groupings.
            Me.regid1.Text = RegID
            Me.regid2.Text = RegID
            Me.groupinglist.Text = sMsgBody.ToString
            ' The "n" format gives two decimals with the current culture's group separators, so
            ' 1234.5 displays as 1,234.50 under an en-US culture.
            Me.amtpayable1.Text = String.Format("{0:n}", dblTotalAmt)
            Me.amtpayable2.Text = String.Format("{0:n}", dblTotalAmt)
            Me.adultpax.Text = PackageAdult
            Me.childpax.Text = PackageKid
        End If
    End Sub
End Class
