' Shows a group's registration settings and its group record. On the first load it reads the
' tblCtcRegDetails row for the event group and then the tblCtcGroups row. For each table that
' returns rows it data-binds the page and assigns list items.
Option Explicit On
Option Strict On
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports BizCubeMain.ctcModule
Imports BizCubeMain.ctcModule.modTemplate

Partial Class EventDetails
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These fields are public so the page's binding expressions can read them during DataBind.
    ''' </summary>
    Public Tbl As DataTable, Tbl2 As DataTable
    Private GroupID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Unlike the report pages, a missing GroupID is not rejected. It becomes 0 and simply
        ' filters both queries on 0.
        GroupID = NZInt(Request.QueryString("GroupID"), 0)
        If (Not Page.IsPostBack) Then
            Tbl = PG_GetSelectDataTable(Me.Controls, "", "tblCtcRegDetails", "EventGID=" & GroupID, "")
            If (Not Tbl Is Nothing) AndAlso (Tbl.Rows.Count > 0) Then
                Page.DataBind()
                PG_TryAssignListItems(Me.Controls)
            End If

            Tbl2 = PG_GetSelectDataTable(Me.Controls, "", "tblCtcGroups", "GroupID=" & GroupID, "")
            If (Not Tbl2 Is Nothing) AndAlso (Tbl2.Rows.Count > 0) Then
                ' The page binds a second time so that expressions using Tbl2 also get values.
                ' This re-evaluates the Tbl expressions too.
                Page.DataBind()
                PG_TryAssignListItems(Me.Controls)
            End If
        End If

    End Sub

End Class
