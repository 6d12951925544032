Imports Telerik.Web.UI
Imports IGWebAppSecure
Public Class EventSignup1
    Inherits System.Web.UI.Page
    Public Tbl As DataTable
    Private GroupID As Integer
    Private LoginID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo Err_Handler
        If Not IsPostBack Then
            'this function is called only when page launches
            InitPage()
        End If

        ' GID falls back to 0, and GroupID is written into window.GID on every request, postbacks
        ' included.
        GroupID = NZInt(Request.QueryString("GID"), 0)
        LoginID = Main.GetCurrentLoginID()
        headjs.Text = "<script type='text/javascript'>window.GID={ ""GroupID"": " + CStr(GroupID) + " };</script>"  ' used by javascripts

Exit_Here:
        Exit Sub

Err_Handler:
        ModuleLog("EventSignup.aspx Err " + CStr(Err.Number) + ": " + Err.Description, SeverityLvl.ErrorNotifyUrgent)
        Resume Exit_Here

    End Sub

    Private Sub InitPage()

        ' InitPage runs before Page_Load sets GroupID, so it reads GID itself and puts it inside
        ' the call to fnCtc_GetListRoleFees that fills the role drop-down.
        GroupID = NZInt(Request.QueryString("GID"), 0)

        ddlrolename.SQLString = "SELECT * FROM [dbo].[fnCtc_GetListRoleFees] (" + CStr(GroupID) + ")"
        PG_PopulateListItems(Controls)
        ' The SQL and the connection string are both set before Populate runs.
        ddlrolename.ConnectionString = ConnStr
        ddlrolename.Populate(False, "", "")
    End Sub

End Class
