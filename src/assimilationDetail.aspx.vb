' Fills four filter drop-downs from distinct values of vwAsmAssimilationList on the first load
' only. When the generate button is clicked, it gets a report request URL from PrintMain and
' appends the filter values as query parameters. It then points the report frame at that URL. Each
' list starts with "-All-", which the click handler sends as an empty parameter.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports BizCubeMain
Partial Public Class AssimilationDetail1
    Inherits System.Web.UI.Page
    Dim sqlCon As SqlConnection
    Dim dt As New DataTable
    Dim conString
    Dim strConnString As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Filling the lists only when the page is not a postback keeps the user's selections,
        ' because rebinding would reset them.
        If Not IsPostBack Then
            PopulateCategory()
            PopulateGender()
            PopulateStatus()
            PopulateEntryPoint()
        End If
    End Sub

    Protected Sub PopulateCategory()
        Dim ds As DataTable = Nothing
        Dim strSQLQuery As String
        Dim errMsg As String = ""

        strSQLQuery = ""
        strSQLQuery = "SELECT DISTINCT ISNULL(Category,'') As Category FROM vwAsmAssimilationList"
        ' The list is bound only when ExecSQLDR returns a count above zero, so on no rows or
        ' failure the drop-down stays empty and errMsg is not shown. ISNULL turns nulls into a
        ' blank option.
        If ExecSQLDR(strSQLQuery, ds, 240, False, errMsg) > 0 Then
            ddlCategory.DataSource = ds
            ddlCategory.DataBind()
            ' "-All-" is inserted after DataBind so that binding does not clear it.
            ddlCategory.Items.Insert(0, "-All-")
        End If
    End Sub

    Protected Sub PopulateGender()
        Dim ds As DataTable = Nothing
        Dim strSQLQuery As String
        Dim errMsg As String = ""

        strSQLQuery = "SELECT DISTINCT ISNULL(Sex,'') AS Gender FROM vwAsmAssimilationList"
        If ExecSQLDR(strSQLQuery, ds, 240, False, errMsg) > 0 Then
            ddlSex.DataSource = ds
            ddlSex.DataBind()
            ddlSex.Items.Insert(0, "-All-")
        End If
    End Sub

    Protected Sub PopulateStatus()
        Dim ds As DataTable = Nothing
        Dim strSQLQuery As String
        Dim errMsg As String = ""

        strSQLQuery = "SELECT DISTINCT ISNULL(Status,'') AS Status FROM vwAsmAssimilationList"
        If ExecSQLDR(strSQLQuery, ds, 240, False, errMsg) > 0 Then

            ddlStatus.DataSource = ds
            ddlStatus.DataBind()
            ddlStatus.Items.Insert(0, "-All-")
        End If
    End Sub

    Protected Sub PopulateEntryPoint()
        Dim ds As DataTable = Nothing
        Dim strSQLQuery As String
        Dim errMsg As String = ""

        strSQLQuery = "SELECT DISTINCT ISNULL(EntryPoint,'') AS EntryPoint FROM vwAsmAssimilationList"
        If ExecSQLDR(strSQLQuery, ds, 240, False, errMsg) > 0 Then

            ddlEntryPoint.DataSource = ds
            ddlEntryPoint.DataBind()
            ddlEntryPoint.Items.Insert(0, "-All-")
        End If
    End Sub

    Protected Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim asmID As String = RID.Value
        Dim frmat As PrintMain.CrystalOutputFormat = 0
        Dim mExcludeFields As String = ""
        Dim retVal As String = ""
        Dim errMsg As String = ""
        retVal = PrintMain.CrytalReport_Request(asmID, frmat, mExcludeFields, errMsg)
        ' Any error message stops generation and is shown as an alert. JavaScriptStringEncode
        ' keeps quotes in the message from breaking the script.
        If errMsg <> "" Then
            ClientScript.RegisterStartupScript(Me.GetType(), "rptErr", "alert('" + System.Web.HttpUtility.JavaScriptStringEncode(errMsg) + "');", True)
            Exit Sub
        End If
        ' Blank age boxes become 0, and other text is URL-escaped. "-All-" becomes empty, so a
        ' Gender of "-All-" yields "&@Gender=".
        retVal = retVal _
        + "&@AgeTo=" + CStr(IIf(txtAgeTo.Text.Trim() = "", 0, Uri.EscapeDataString(txtAgeTo.Text.Trim()))) + "&@AgeFrom=" + CStr(IIf(txtAgeFrom.Text.Trim() = "", 0, Uri.EscapeDataString(txtAgeFrom.Text.Trim()))) + "&@Location=" + Uri.EscapeDataString(txtLocation.Text.Trim()) + "&@Gender=" + Uri.EscapeDataString(CStr(IIf(ddlSex.SelectedValue.Trim() = "-All-", "", ddlSex.SelectedValue))) + "&@Category=" + Uri.EscapeDataString(CStr(IIf(ddlCategory.SelectedValue.Trim() = "-All-", "", ddlCategory.SelectedValue))) + "&@Status=" + Uri.EscapeDataString(CStr(IIf(ddlStatus.SelectedValue.Trim() = "-All-", "", ddlStatus.SelectedValue))) + "&@EntryPoint=" + Uri.EscapeDataString(CStr(IIf(ddlEntryPoint.SelectedValue.Trim() = "-All-", "", ddlEntryPoint.SelectedValue)))
        ' Setting Src makes the frame load the report in the browser.
        rptframe.Attributes("Src") = retVal
    End Sub
End Class
