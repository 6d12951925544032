' Lists and edits the followup entries of the contact linked to one assimilation record, chosen by
' the AsmID query string. Page_Load looks up that record's followup contact, the person's name and
' the counsellor and followup roles once, then keeps them in ViewState for later postbacks.
' RadGrid1 shows the contact's followups newest first. Its insert, update and delete handlers
' change one entry and, when that succeeds, run spAsm_RecalcFollowups for the assimilation before
' rebinding. ItemDataBound builds the insert form's role choices from the ViewState values and
' locks rows whose type is not "followup".
Imports System.Data.SqlClient
Imports iControls.DataHelper
Imports iContact.iContact
Imports iContact.iContactDataHelper
Imports IGWebAppSecure.Main

Public Class AssimilationFollowupDetails
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lives only for one request: it is refilled from ViewState at each load, while AsmID is read
    ''' again from the query string.
    ''' </summary>
    Private ContactID As Integer
    Private AsmID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        AsmID = NZInt(Request.QueryString("AsmID"), 0)
        ' The database lookup below runs only while no positive ContactID is stored in ViewState,
        ' which normally means the first request only.
        ContactID = NZInt(ViewState("ContactID"), 0)

        If ContactID <= 0 Then
            Dim dtFollowup As DataTable = Nothing

            If ExecSQLDR("SELECT A.FollowupContactID, P.DisplayName AS PersonName, C.DisplayName AS CounsellorName, " & _
                         "A.CounsellorRoleID, F.DisplayName AS FollowupName, A.FollowupRoleID " & _
                         "FROM tblAsmAssimilation A INNER JOIN tblCtcPersons P ON A.PersonID=P.PersonID " & _
                         "LEFT OUTER JOIN vwCtcPRoles C ON A.CounsellorRoleID=C.RoleID " & _
                         "LEFT OUTER JOIN vwCtcPRoles F ON A.FollowupRoleID=F.RoleID " & _
                         "WHERE AssimilationID=" & AsmID, dtFollowup, 240, False, "") > 0 Then

                ' Only the first row is read. It is saved to ViewState so that postbacks keep the
                ' same contact without querying again.
                ContactID = NZInt(dtFollowup.Rows(0)("FollowupContactID"), 0)
                ViewState("ContactID") = ContactID

                lblName.Text = NZStr(dtFollowup.Rows(0)("PersonName"), "")
                ' ItemDataBound uses these names and role IDs to label and show the radio buttons,
                ' and InsertCommand uses them to turn the checked button into a role ID.
                ViewState("CName") = NZStr(dtFollowup.Rows(0)("CounsellorName"), "")
                ViewState("CRoleID") = NZInt(dtFollowup.Rows(0)("CounsellorRoleID"), 0)
                ViewState("FName") = NZStr(dtFollowup.Rows(0)("FollowupName"), "")
                ViewState("FRoleID") = NZInt(dtFollowup.Rows(0)("FollowupRoleID"), 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters on the ContactID resolved in Page_Load, so every grid bind depends on that value
    ''' being in place first.
    ''' </summary>
    Private Sub RadGrid1_NeedDataSource(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        Dim strSQL As String = "SELECT CF.ContactFollowupID, CF.ContactDate, CF.FollowupType, CF.Message, CF.RoleID, PR.DisplayName " & _
                "FROM tblCtcContactFollowup CF INNER JOIN vwCtcPRoles PR ON CF.RoleID=PR.RoleID " & _
                "WHERE CF.ContactID=" & ContactID & " " & _
                "ORDER BY CF.ContactDate DESC"

        Dim dt As DataTable = Nothing

        RadGrid1.DataSource = Nothing

        ' The return value is not checked; the grid gets whatever table the call leaves in dt.
        ExecSQLDR(strSQL, dt, 240, False, "")

        RadGrid1.DataSource = dt
    End Sub

    Private Sub DisplayMessage(ByVal isError As Boolean, ByVal text As String)
        ' IIf evaluates both labels and returns Object: Label1 takes error text and Label2 takes
        ' any other text.
        Dim label As Label = IIf(isError = True, Label1, Label2)
        label.Text = text
    End Sub

    Private Sub RadGrid1_DeleteCommand(sender As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.DeleteCommand
        ' The key comes from the grid's DataKeyValues for the clicked row, so ContactFollowupID
        ' must be among the table view's data key names.
        Dim ContactFollowupID As Integer = CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ContactFollowupID").ToString(), Integer)

        If DeleteContactFollowup(ContactFollowupID) = True Then
            ' The totals are recalculated only after a successful delete, but the grid rebinds in
            ' every case.
            ExecSQLNonQuery("EXEC dbo.spAsm_RecalcFollowups " & AsmID, 240, False, "")
        End If
        RadGrid1.Rebind()
    End Sub

    Private Sub RadGrid1_InsertCommand(sender As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.InsertCommand
        Dim insertedItem As Telerik.Web.UI.GridEditFormInsertItem = CType(e.Item, Telerik.Web.UI.GridEditFormInsertItem)
        Dim dt As Telerik.Web.UI.RadDatePicker = CType(insertedItem.FindControl("dtContactDate"), Telerik.Web.UI.RadDatePicker)
        Dim txt As TextBox = CType(insertedItem.FindControl("txtDetails"), TextBox)
        Dim actb As iContactPickerACTB = CType(insertedItem.FindControl("actbFollowupBy"), iContactPickerACTB)
        Dim pCapturedBy As Integer = GetCurrentLoginID()
        Dim rbCounsellor As RadioButton = CType(insertedItem.FindControl("rbCounsellor"), RadioButton)
        Dim rbFollowup As RadioButton = CType(insertedItem.FindControl("rbFollowup"), RadioButton)
        Dim rbOther As RadioButton = CType(insertedItem.FindControl("rbOther"), RadioButton)
        Dim roleID As Integer
        Dim ContactFollowupID As Integer

        ' Or does not short-circuit, so both the empty state and the missing date are tested.
        If dt.IsEmpty = True Or dt.SelectedDate.HasValue = False Then
            DisplayMessage(True, "Please select the followup date.")
            Exit Sub
        End If

        ' The checks run in order, so a later true one replaces an earlier value. If the picker is
        ' used, or rbOther is hidden, actb.RoleID wins. Example: if CRoleID and FRoleID are both
        ' 0, both radios and rbOther are hidden, so the picker's role is taken.
        roleID = 0
        If rbCounsellor.Checked = True Then roleID = NZInt(ViewState("CRoleID"), 0)
        If rbFollowup.Checked = True Then roleID = NZInt(ViewState("FRoleID"), 0)
        If rbOther.Checked = True Or rbOther.Visible = False Then roleID = actb.RoleID

        If roleID <= 0 Then
            DisplayMessage(True, "Please select the person that has done the followup.")
            Exit Sub
        End If

        ' Passing "Followup" as the type keeps the new row editable under the type check in
        ' ItemDataBound.
        ContactFollowupID = CreateContactFollowup(roleID, ContactID, dt.SelectedDate, "Followup", txt.Text, "", "")

        If ContactFollowupID > 0 Then
            ExecSQLNonQuery("EXEC dbo.spAsm_RecalcFollowups " & AsmID, 240, False, "")
        Else
            DisplayMessage(True, "Error on inserting followup - please try again and contact support if this persists.")
        End If
        RadGrid1.Rebind()
    End Sub

    Private Sub RadGrid1_UpdateCommand(sender As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.UpdateCommand
        ' Edit mode hides all three radio buttons, so an update takes the role only from the
        ' picker.
        Dim ContactFollowupID As Integer = CType(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("ContactFollowupID").ToString(), Integer)
        Dim updatedItem As Telerik.Web.UI.GridEditFormItem = CType(e.Item, Telerik.Web.UI.GridEditFormItem)
        Dim dt As Telerik.Web.UI.RadDatePicker = CType(updatedItem.FindControl("dtContactDate"), Telerik.Web.UI.RadDatePicker)
        Dim txt As TextBox = CType(updatedItem.FindControl("txtDetails"), TextBox)
        Dim actb As iContactPickerACTB = CType(updatedItem.FindControl("actbFollowupBy"), iContactPickerACTB)
        Dim pCapturedBy As Integer = GetCurrentLoginID()
        If dt.IsEmpty = True Or dt.SelectedDate.HasValue = False Then
            DisplayMessage(True, "Please select the followup date.")
            Exit Sub
        End If

        If actb.RoleID <= 0 Then
            DisplayMessage(True, "Please select the person that has done the followup.")
            Exit Sub
        End If

        ' As with insert and delete, the recalculation runs only on success, and the grid rebinds
        ' whatever the outcome.
        If UpdateContactFollowup(ContactFollowupID, actb.RoleID, dt.SelectedDate, txt.Text, "", "") = True Then
            ExecSQLNonQuery("EXEC dbo.spAsm_RecalcFollowups " & AsmID, 240, False, "")
        Else
            DisplayMessage(True, "Error on updating followup - please try again and contact support if this persists.")
        End If
        RadGrid1.Rebind()
    End Sub

    Private Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridEditFormItem And e.Item.IsInEditMode = True Then
            Dim edititem As Telerik.Web.UI.GridEditFormItem = TryCast(e.Item, Telerik.Web.UI.GridEditFormItem)
            Dim rbCounsellor As RadioButton = CType(edititem.FindControl("rbCounsellor"), RadioButton)
            Dim rbFollowup As RadioButton = CType(edititem.FindControl("rbFollowup"), RadioButton)
            Dim rbOther As RadioButton = CType(edititem.FindControl("rbOther"), RadioButton)

            If e.Item.OwnerTableView.IsItemInserted = True Then 'Insert Mode
                Dim dt As Telerik.Web.UI.RadDatePicker = CType(edititem.FindControl("dtContactDate"), Telerik.Web.UI.RadDatePicker)
                ' A new entry defaults to today's date.
                dt.SelectedDate = Today().Date

                ' A role ID of 0 means the assimilation has no such role, so its radio button is
                ' hidden rather than offered with an empty name.
                If NZInt(ViewState("CRoleID"), 0) > 0 Then
                    rbCounsellor.Text = ViewState("CName") & " (Counsellor)<br />"
                    rbCounsellor.Checked = True
                Else
                    rbCounsellor.Visible = False
                End If
                If NZInt(ViewState("FRoleID"), 0) > 0 Then
                    rbFollowup.Text = ViewState("FName") & " (Followup)<br />"
                    ' When both roles exist the counsellor is checked by default, and the followup
                    ' button is checked only if the counsellor button is not.
                    If rbCounsellor.Checked = False Then rbFollowup.Checked = True
                Else
                    rbFollowup.Visible = False
                End If
                ' rbOther appears only next to at least one named role. When it is hidden,
                ' InsertCommand falls back to the picker, so a role can always be chosen.
                rbOther.Visible = (rbCounsellor.Visible Or rbFollowup.Visible)
            Else
                rbCounsellor.Visible = False
                rbFollowup.Visible = False
                rbOther.Visible = False
            End If
        ElseIf TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim item As Telerik.Web.UI.GridDataItem = CType(e.Item, Telerik.Web.UI.GridDataItem)

            ' LCase makes the match case-insensitive. Rows of any other type keep their data but
            ' get greyed, disabled Edit and Delete cells.
            Select Case LCase(item("Type").Text)
                Case "followup" 'Nothing, let Telerik take its course
                Case Else
                    item("Edit").Enabled = False
                    item("Edit").ForeColor = Drawing.Color.Gray
                    item("Delete").Enabled = False
                    item("Delete").ForeColor = Drawing.Color.Gray
            End Select

        End If
    End Sub

End Class
