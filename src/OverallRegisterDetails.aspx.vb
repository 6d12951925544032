' Reads the group ID from the query string, publishes it to client script as window.GID.EventGID,
' and on first load fills the GroupRoleName list with that group's distinct role names, which the
' WaitList checkbox turns on or off.
Imports iControls
Imports Telerik.Web.UI
Public Class OverallRegisterDetails
    Inherits System.Web.UI.Page

    Dim GroupID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, so the script line below always carries the
        ' current ID.
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        headjs.Text = "<script type='text/javascript'>window.GID={ ""EventGID"": " & GroupID & " };</script>"

        If Not Page.IsPostBack Then
            Dim SQL As String
            Dim dr As DataTable

            SQL = "SELECT DISTINCT RoleName FROM tblCtcGroupRoles WHERE GroupID=" & SQLQuotes(GroupID, DBType.DBNumeric)

            ExecSQLDR(SQL, dr, 240, False, "")
            GroupRoleName.DataSource = dr
            GroupRoleName.DataBind()


        End If
    End Sub

    Protected Sub WaitList_CheckedChanged(sender As Object, e As EventArgs) Handles WaitList.CheckedChanged
        If WaitList.Checked Then
            GroupRoleName.Enabled = True
        Else
            GroupRoleName.Enabled = False
            ' Unchecking disables the role list and moves its selection back to the first item.
            GroupRoleName.SelectedIndex = 0
        End If
    End Sub


End Class
