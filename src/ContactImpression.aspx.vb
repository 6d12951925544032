Option Compare Text

Imports System.Data.SqlClient
Imports iContact

Partial Public Class ContactImpression
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set on every request, postbacks included, from the PID query value. Every query on the page
    ''' uses it to scope events and impressions to that person's role.
    ''' </summary>
    Dim RoleID As Integer
    Dim PersonID As Integer
    ''' <summary>
    ''' The person and role are looked up again on each request because these fields are not kept
    ''' between postbacks. The lookup list and the form are only filled on the first load. After
    ''' that, the list and the controls keep their own state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        PersonID = NZInt(Request.QueryString("PID"), 0)
        RoleID = GetPersonalRoleID(PersonID)

        If Not Page.IsPostBack Then
            InitLookupValues()
            ' This is reached when the lookup returned no rows, or when the selected value is not
            ' a positive ContactID. Response.End stops the rest of the page, so only the message
            ' is sent back.
            If NZInt(Subject.SelectedValue, 0) <= 0 Then
                Response.Clear()
                Response.Write("No Impression records found - input Visitor's Event Impression via Attendance Taking.")
                Response.End()
            Else
                Call LoadEventDetails()
            End If
        End If
    End Sub

    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' All validation and the database write happen in SaveData.
        Call SaveData()
    End Sub

    Protected Sub Subject_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Subject.SelectedIndexChanged
        ' Changing the event reloads the whole form for that contact. It also replaces the stored
        ' ImpID, so a later save targets the newly chosen event's row.
        Call LoadEventDetails()
    End Sub

    ''' <summary>
    ''' Fills the event list with one entry per impression held by this role. The text is the
    ''' subject followed by the event date in CONVERT style 106 (day, short month name, year), and
    ''' the value is the ContactID. Entries are listed newest ContactID first.
    ''' </summary>
    Private Sub InitLookupValues()
        Dim rsLookup As DataTable = Nothing
        Dim SQLLookup As String = "SELECT Subject+' ('+CONVERT(nvarchar(16),TargetDate,106)+')' AS Subject,C.ContactID " & _
                                  "FROM tblCtcContact C INNER JOIN tblCtcEventImpression E ON C.ContactID=E.ContactID " & _
                                  "WHERE E.RoleID=" & RoleID & " ORDER BY C.ContactID DESC"
        If ExecSQLDR(SQLLookup, rsLookup) > 0 Then
            Subject.DataSource = rsLookup
            Subject.DataBind()
            If Subject.Items.Count > 1 Then
                ' Example: if the rows are for contacts 30, 25 and 12, contact 25 is shown.
                ' FormValidate treats index 0 as no event chosen, so index 0 cannot be saved from
                ' this page.
                Subject.SelectedIndex = 1 'set to 1 so that the previous Event/Impression from latest is the default displayed.
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the first impression row for the selected contact and this role, and copies each
    ''' column into its control. If no row is found, the form is cleared instead. The outcome is
    ''' recorded in ViewState("ImpID"), which is the only row SaveData will update.
    ''' </summary>
    Private Sub LoadEventDetails()
        Dim rsFill As DataTable = Nothing
        Dim ContactID As Integer = NZInt(Subject.SelectedValue, 0)
        Dim SQLFill As String = "SELECT TOP 1 ImpressionID,InvitedbyRoleID,FirstVisit,Openness,BeforeChurch,OverallImpression,WhatILikeAbtMtg,WhatILikeAbtMtgOthers,PeopleImpression,LikeTo,LikeToOthers," & _
                                "IamChristian,IamChristianChurch,GodWantsMe,PrayFor,ReasonsForVisit,VisitRemarks FROM tblCtcEventImpression WHERE ContactID=" & ContactID & " AND RoleID=" & RoleID
        If ExecSQLDR(SQLFill, rsFill) > 0 Then
            ' ViewState carries the row key across postbacks, so the save updates the same row
            ' that was loaded.
            ViewState("ImpID") = NZInt(rsFill.Rows(0).Item("ImpressionID"), 0)
            InvitedBy.RoleID = NZInt(rsFill.Rows(0).Item("InvitedbyRoleID"), 0)
            AssignDDL(NZInt(rsFill.Rows(0).Item("FirstVisit"), 0), FirstVisit)
            AssignDDL(NZInt(rsFill.Rows(0).Item("Openness"), 0), Openness)
            AssignDDL(NZStr(rsFill.Rows(0).Item("BeforeChurch"), ""), BeforeChurch)
            AssignDDL(NZInt(rsFill.Rows(0).Item("OverallImpression"), 0), OverallImpression)
            Dim whatILikeAbt As String = NZStr(rsFill.Rows(0).Item("WhatILikeAbtMtg"), "")
            ' The column holds the checked option texts joined by ";" (see SaveData), so each box
            ' is ticked if its text appears anywhere in the string. Because of Option Compare
            ' Text, InStr here ignores case. Example: "Worship;Message" ticks the two boxes whose
            ' texts are Worship and Message.
            ILike_Interaction.Checked = InStr(whatILikeAbt, ILike_Interaction.Text) > 0
            ILike_Worship.Checked = InStr(whatILikeAbt, ILike_Worship.Text) > 0
            ILike_Atmosphere.Checked = InStr(whatILikeAbt, ILike_Atmosphere.Text) > 0
            ILike_Message.Checked = InStr(whatILikeAbt, ILike_Message.Text) > 0
            ILike_Ministry.Checked = InStr(whatILikeAbt, ILike_Ministry.Text) > 0
            ILike_Others.Checked = InStr(whatILikeAbt, ILike_Others.Text) > 0
            ILike_OthersTxt.Text = NZStr(rsFill.Rows(0).Item("WhatILikeAbtMtgOthers"), "")
            AssignDDL(NZStr(rsFill.Rows(0).Item("PeopleImpression"), ""), PeopleImpression)
            Dim LikeTo As String = NZStr(rsFill.Rows(0).Item("LikeTo"), "")
            ' LikeTo holds a single option text, so each box needs a whole-string match. StrComp
            ' returns 0 on equality, and case is ignored under Option Compare Text.
            LikeTo_ComeAgain.Checked = StrComp(LikeTo_ComeAgain.Text, LikeTo) = 0
            LikeTo_KnowMore.Checked = StrComp(LikeTo_KnowMore.Text, LikeTo) = 0
            LikeTo_KnowBecomeC.Checked = StrComp(LikeTo_KnowBecomeC.Text, LikeTo) = 0
            LikeTo_KnowBecomeCBut.Checked = StrComp(LikeTo_KnowBecomeCBut.Text, LikeTo) = 0
            LikeTo_NotNow.Checked = StrComp(LikeTo_NotNow.Text, LikeTo) = 0
            LikeTo_KnowBecomeCButTxt.Text = NZStr(rsFill.Rows(0).Item("LikeToOthers"), "")
            Dim IamC As String = NZStr(rsFill.Rows(0).Item("IamChristian"), "")
            IamC_New.Checked = StrComp(IamC_New.Text, IamC) = 0
            IamC_Occasional.Checked = StrComp(IamC_Occasional.Text, IamC) = 0
            IamC_Renew.Checked = StrComp(IamC_Renew.Text, IamC) = 0
            IamC_LookingForChurch.Checked = StrComp(IamC_LookingForChurch.Text, IamC) = 0
            IamC_AttAnotherChurch.Checked = StrComp(IamC_AttAnotherChurch.Text, IamC) = 0
            IamC_AttAnotherChurchTxt.Text = NZStr(rsFill.Rows(0).Item("IamChristianChurch"), "")
            GodWantsMeTo.Text = NZStr(rsFill.Rows(0).Item("GodWantsMe"), "")
            PlsPrayFor.Text = NZStr(rsFill.Rows(0).Item("PrayFor"), "")
            ReasonsForVisit.Text = NZStr(rsFill.Rows(0).Item("ReasonsForVisit"), "")
            VisitRemarks.Text = NZStr(rsFill.Rows(0).Item("VisitRemarks"), "")
        Else 'no impression data for the event above.
            ' A key of -1 makes SaveData refuse to save. Only impressions that already exist can
            ' be edited here. Invited-by defaults to the current user's role.
            ViewState("ImpID") = -1
            InvitedBy.RoleID = GetCurrentRoleID()
            FirstVisit.ClearSelection()
            Openness.ClearSelection()
            BeforeChurch.ClearSelection()
            OverallImpression.ClearSelection()
            ILike_Interaction.Checked = False
            ILike_Worship.Checked = False
            ILike_Atmosphere.Checked = False
            ILike_Message.Checked = False
            ILike_Ministry.Checked = False
            ILike_Others.Checked = False
            ILike_OthersTxt.Text = ""
            PeopleImpression.ClearSelection()
            LikeTo_ComeAgain.Checked = False
            LikeTo_KnowMore.Checked = False
            LikeTo_KnowBecomeC.Checked = False
            LikeTo_KnowBecomeCBut.Checked = False
            LikeTo_NotNow.Checked = False
            LikeTo_KnowBecomeCButTxt.Text = ""
            IamC_New.Checked = False
            IamC_Occasional.Checked = False
            IamC_Renew.Checked = False
            IamC_LookingForChurch.Checked = False
            IamC_AttAnotherChurch.Checked = False
            IamC_AttAnotherChurchTxt.Text = ""
            GodWantsMeTo.Text = ""
            PlsPrayFor.Text = ""
            ReasonsForVisit.Text = ""
            VisitRemarks.Text = ""
        End If
        Call MakeUIConsistent()
    End Sub

    Private Sub MakeUIConsistent()

    End Sub

    ''' <summary>
    ''' The caller passes lblError.Text ByRef. VB copies the property back after the call, so the
    ''' message appears in the label.
    ''' </summary>
    Private Function FormValidate(ByRef ErrorMsg As String) As Boolean
        If Subject.SelectedIndex <= 0 Then
            ErrorMsg = "Please select an Event <br />"
            Return False
        End If

        Return True
    End Function

    Private Sub SaveData()
        ' With And (not AndAlso), FormValidate runs even when the page validators fail, so its
        ' message is still set.
        If Not (Page.IsValid And FormValidate(lblError.Text)) Then Exit Sub

        Dim ContactID As Integer = NZInt(Subject.SelectedValue, 0)
        Dim LoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID()

        ' The guards run in order: logged-in user, chosen contact, then loaded impression row.
        ' Each failure shows a browser alert and leaves the database untouched.
        If LoginID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression - you have to be logged in to save Impression.');</script>")
            Exit Sub
        ElseIf ContactID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression - please try again and check with support if this happens again.');</script>")
            Exit Sub
        End If

        Dim impressionID As Integer = NZInt(ViewState("ImpID"), 0)

        If impressionID <= 0 Then
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression BUT Person details have been updated - please try again and check with support if this happens again.');</script>")
            Exit Sub
        End If

        ' The SET list is built piece by piece. Numeric dropdowns go through NZInt, so an empty
        ' selection stores 0. Text fields go through SQLQuotes.
        Dim strSQL As String = "ContactID=" & ContactID & ",InvitedbyRoleID=" & InvitedBy.RoleID & ",FirstVisit=" & NZInt(FirstVisit.SelectedValue, 0) & ",Openness=" & NZInt(Openness.SelectedValue, 0) & _
                               ",BeforeChurch=" & SQLQuotes(BeforeChurch.SelectedValue, DBType.DBStringN) & ",OverallImpression=" & NZInt(OverallImpression.SelectedValue, 0)
        Dim whatILikeAbtMtg As String = ""
        ' A ";" is added only when something is already in the string. Example: with Worship and
        ' Message ticked, the result is "Worship;Message". With nothing ticked, an empty string is
        ' saved. This is the format LoadEventDetails searches with InStr.
        If ILike_Interaction.Checked Then whatILikeAbtMtg &= IIf(Len(whatILikeAbtMtg) > 0, ";", "") & ILike_Interaction.Text
        If ILike_Worship.Checked Then whatILikeAbtMtg &= IIf(Len(whatILikeAbtMtg) > 0, ";", "") & ILike_Worship.Text
        If ILike_Atmosphere.Checked Then whatILikeAbtMtg &= IIf(Len(whatILikeAbtMtg) > 0, ";", "") & ILike_Atmosphere.Text
        If ILike_Message.Checked Then whatILikeAbtMtg &= IIf(Len(whatILikeAbtMtg) > 0, ";", "") & ILike_Message.Text
        If ILike_Ministry.Checked Then whatILikeAbtMtg &= IIf(Len(whatILikeAbtMtg) > 0, ";", "") & ILike_Ministry.Text
        If ILike_Others.Checked Then whatILikeAbtMtg &= IIf(Len(whatILikeAbtMtg) > 0, ";", "") & ILike_Others.Text
        strSQL &= ",WhatILikeAbtMtg=" & SQLQuotes(whatILikeAbtMtg, DBType.DBStringN) & ",WhatILikeAbtMtgOthers=" & SQLQuotes(ILike_OthersTxt.Text, DBType.DBStringN) & ",PeopleImpression=" & SQLQuotes(PeopleImpression.SelectedValue, DBType.DBStringN)
        Dim LikeTo As String = ""
        ' Only one value is stored. If several boxes are ticked, the first in this order wins and
        ' the rest are dropped on save.
        If LikeTo_ComeAgain.Checked Then
            LikeTo = LikeTo_ComeAgain.Text
        ElseIf LikeTo_KnowMore.Checked Then
            LikeTo = LikeTo_KnowMore.Text
        ElseIf LikeTo_KnowBecomeC.Checked Then
            LikeTo = LikeTo_KnowBecomeC.Text
        ElseIf LikeTo_KnowBecomeCBut.Checked Then
            LikeTo = LikeTo_KnowBecomeCBut.Text
        ElseIf LikeTo_NotNow.Checked Then
            LikeTo = LikeTo_NotNow.Text
        End If
        strSQL &= ",LikeTo=" & SQLQuotes(LikeTo, DBType.DBStringN) & ",LikeToOthers=" & SQLQuotes(LikeTo_KnowBecomeCButTxt.Text, DBType.DBStringN)
        Dim IamC As String = ""
        ' The same first-wins rule applies here, matching the exact-match reload in
        ' LoadEventDetails.
        If IamC_New.Checked Then
            IamC = IamC_New.Text
        ElseIf IamC_Occasional.Checked Then
            IamC = IamC_Occasional.Text
        ElseIf IamC_Renew.Checked Then
            IamC = IamC_Renew.Text
        ElseIf IamC_LookingForChurch.Checked Then
            IamC = IamC_LookingForChurch.Text
        ElseIf IamC_AttAnotherChurch.Checked Then
            IamC = IamC_AttAnotherChurch.Text
        End If
        strSQL &= ",IamChristian=" & SQLQuotes(IamC, DBType.DBStringN) & ",IamChristianChurch=" & SQLQuotes(IamC_AttAnotherChurchTxt.Text, DBType.DBStringN)
        strSQL &= ",GodWantsMe=" & SQLQuotes(GodWantsMeTo.Text, DBType.DBStringN) & ",PrayFor=" & SQLQuotes(PlsPrayFor.Text, DBType.DBStringN) & _
                  ",ReasonsForVisit=" & SQLQuotes(ReasonsForVisit.Text, DBType.DBStringN) & ",VisitRemarks=" & SQLQuotes(VisitRemarks.Text, DBType.DBStringN)
        ' The SET list is wrapped into a single UPDATE of the row loaded earlier. It stamps the
        ' login that saved it and the database server's current time.
        strSQL = "UPDATE tblCtcEventImpression SET " & strSQL & ",ModifiedBy=" & LoginID & ",ModifiedDate=GETDATE() " & _
                 "WHERE ImpressionID=" & impressionID
        ' A positive count means the row was found and updated.
        If ExecSQLNonQuery(strSQL) > 0 Then
            ' Finds the earliest event date across all of this role's impressions. When that is
            ' NULL, NZDate falls back to 1 Jan 1950, and the comparison below skips writing
            ' anything.
            Dim FirstVisitDt As DateTime = NZDate(ExecSQLScalar("SELECT MIN(C.TargetDate) AS FirstVisit FROM tblCtcEventImpression I INNER JOIN tblCtcContact C ON I.ContactID=C.ContactID WHERE I.RoleID=" & RoleID), CDate("1 Jan 1950"))
            If FirstVisitDt > CDate("1 Jan 1950") Then
                ' The date is written as text in "d MMM yyyy" form under the named contact field
                ' for this role.
                Impression.UpsertCtcFieldData(RoleID, "Pastoral/Date of First Visit", Format(FirstVisitDt, "d MMM yyyy")) 'only update if the date is entered (from EventImpression)
            End If
            ' Registering under a different key from "Err" keeps the success alert separate from
            ' the error alerts.
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "OnClick", "<script language='javascript'>alert('Impression successfully saved');</script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Err", "<script language='javascript'>alert('Failed to save Impression BUT Person details have been updated - please try again and check with support if this happens again.');</script>")
        End If

    End Sub
End Class
