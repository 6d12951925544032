Imports System.Web
Imports System.Web.UI

Imports BizCubeMain
Imports iControls
''' <summary>
''' Renders a report as raw HTML, using a report ID and up to three parameters from the query
''' string.
''' </summary>
Public Class PrintHTML
    Inherits System.Web.UI.Page

    Private ReportID As String
    Private Param1 As String
    Private Param2 As String
    Private Param3 As String
    Private Param4 As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Absent query values become empty strings.
        ReportID = NZStr(Request.QueryString("RP"), "")
        Param1 = NZStr(Request.QueryString("P1"), "")
        Param2 = NZStr(Request.QueryString("P2"), "")
        Param3 = NZStr(Request.QueryString("P3"), "")

        If Not Page.IsPostBack Then
            ' The placeholder text is buffered first; successful output clears it, but if
            ' generation returns nothing it remains as the whole response.
            Response.Write("Generating...")
            ' Without a report ID, only the placeholder is sent.
            If Len(ReportID) > 0 Then
                GenHTML()
            End If
        End If
    End Sub

    Private Sub GenHTML()
        Dim removeSessRecipientString As Boolean

        ' When the session has no RecipientString, a match-all Target filter is set just for
        ' generation and blanked afterwards, so an existing value is left untouched.
        If Len(HttpContext.Current.Session("RecipientString")) = 0 Then
            removeSessRecipientString = True
            HttpContext.Current.Session("RecipientString") = "Target LIKE N'%'"
        End If

        Dim PrnName As String = Nothing
        Dim strError As String = Nothing
        ' The report ID, the connection string and the three parameters are passed in order.
        Dim strHTML As String = PrintMain.RequestGenReport(ReportID, ConnStr, Param1, Param2, Param3, True, False, False, PrnName, True, strError)

        If removeSessRecipientString Then
            HttpContext.Current.Session("RecipientString") = ""
        End If

        ' Response.End after writing stops the page, so no page markup follows the report HTML.
        If Len(strHTML) > 0 Then
            Response.Clear()
            Response.Write(strHTML)
            Response.End()
        End If
    End Sub

End Class
