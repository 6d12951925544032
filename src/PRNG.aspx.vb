Imports iControls
Imports BizCubeMain
Imports IGWebAppSecure
''' <summary>
''' Generates a report for one group over a date range, shown in a frame through the URL built on
''' PrintMain.CrytalReport_Request.
''' </summary>
Public Class PRNG
    Inherits System.Web.UI.Page

    Private GroupID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        GroupID = NZInt(Request.QueryString("GroupID"), 0)

        ' A missing or non-numeric GroupID becomes 0; the output is replaced by a message, and
        ' Response.End stops any further processing of the request.
        If GroupID <= 0 Then
            Response.Clear()
            Response.Write("GroupID needs to be specified for this report to be generated.")
            Response.End()
        End If

        If Not IsPostBack Then
            ' Both dates default to now only on the first load, so postbacks keep the user's
            ' choices.
            DateFrom.DbSelectedDate = Now
            DateTo.DbSelectedDate = Now
        End If
    End Sub

    Protected Sub btnGen_Click(sender As Object, e As EventArgs) Handles btnGen.Click
        Dim filename As String

        ' Each date is formatted with the "d MMM yyyy" pattern and URL-encoded because that
        ' pattern contains spaces; each date parameter is followed by its matching _DT entry.
        filename = PrintMain.CrytalReport_Request(RID.Value, PrintMain.CrystalOutputFormat.NotSet, "", "") & _
                 "&@GID=" & GroupID & _
                 "&@StartDate=" & System.Web.HttpUtility.UrlEncode(Format(DateFrom.SelectedDate, "d MMM yyyy")) & "&@StartDate_DT=dt" & _
                 "&@EndDate=" & System.Web.HttpUtility.UrlEncode(Format(DateTo.SelectedDate, "d MMM yyyy")) & "&@EndDate_DT=dt"

        ' The frame loads the finished request URL.
        rptframe.Attributes("Src") = filename
    End Sub
End Class
