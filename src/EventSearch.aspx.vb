''' <summary>
''' Sets up the event search page: each load puts today's date as both DateFrom and DateTo into
''' window.CourseData for the page scripts. Only the first, non-postback load fills the two date
''' boxes with a default range from today to the last day of the second month after this one.
''' </summary>
Public Class EventSearch
    Inherits System.Web.UI.Page

    Dim DateFrom, DateTo As Date

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Any error is logged as urgent and then leaves through Exit_Here, so the exception does
        ' not end the request.
        On Error GoTo Err_Handler

        DateFrom = Now.Date
        DateTo = Now.Date

        headjs.Text = "<script type='text/javascript'>window.CourseData={ ""DateFrom"":" + SQLQuotes(DateFrom, DBType.DBDate) + ",""DateTo"":" + SQLQuotes(DateTo, DBType.DBDate) + " };</script>"  ' used by javascripts

        If Not IsPostBack Then
            InitPage()  ' page setup
        End If

Exit_Here:
        Exit Sub

Err_Handler:
        ModuleLog("EventSearch.aspx Err " + CStr(Err.Number) + ": " + Err.Description, SeverityLvl.ErrorNotifyUrgent)
        Resume Exit_Here

    End Sub

    Private Sub InitPage()
        ' This local hides the DateTo field, so the field keeps today's date.
        Dim DateTo As Date

        ' On any day in March this gives 01-Mar, then 01-Jun, then 31-May.
        DateTo = DateSerial(DatePart("yyyy", Date.Today), DatePart("m", Date.Today), 1).AddMonths(3).AddDays(-1)
        txtdatefrom.Text = Now.Date.ToString("dd-MMM-yyyy")
        txtdateto.Text = DateTo.ToString("dd-MMM-yyyy")

    End Sub

End Class
