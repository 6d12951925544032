Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports JsonFx.Json

Public Class ParticipantListing_PRIBEVAN
    Inherits System.Web.UI.Page

    Dim JR As New JsonReader

    ''' <summary>
    ''' Runs spEvt_ParticipantListing_GrpReport with GroupID and the current login ID and sends the
    ''' resulting DataSet as an .xlsx download.
    ''' </summary>
    Protected Sub GroupingReport_Click(sender As Object, e As EventArgs) Handles GroupingReport.Click
        Dim tmpDS As DataSet = Nothing
        Dim GroupID = NZInt(Request.QueryString("GroupID"), 0)
        '-create command string
        Dim strSQL As String = "EXEC spEvt_ParticipantListing_GrpReport " & GroupID & ", " & IGWebAppSecure.Main.GetCurrentLoginID
        Dim strErrMsg = ""
        ' GroupID and the login ID are spliced into the EXEC text as plain values, without
        ' quoting.
        ExecSQLDR(strSQL, tmpDS, 240, False, strErrMsg)

        ' The file name embeds today's date in the d MMM yyyy pattern: day without a leading zero,
        ' abbreviated month name, four-digit year.
        BizCubeMain.modMain.mSendXLSX(tmpDS, "GroupingReport " & Format(Now, "d MMM yyyy") & ".xlsx")
    End Sub

    ''' <summary>
    ''' Same flow as GroupingReport_Click, but runs the paid variant of the procedure and adds PAID
    ''' to the file name.
    ''' </summary>
    Protected Sub PaidGroupingReport_Click(sender As Object, e As EventArgs) Handles PaidGroupingReport.Click
        Dim tmpDS As DataSet = Nothing
        Dim GroupID = NZInt(Request.QueryString("GroupID"), 0)
        '-create command string
        Dim strSQL As String = "EXEC spEvt_ParticipantListing_GrpReportPaid " & GroupID & ", " & IGWebAppSecure.Main.GetCurrentLoginID
        Dim strErrMsg = ""
        ExecSQLDR(strSQL, tmpDS, 240, False, strErrMsg)

        BizCubeMain.modMain.mSendXLSX(tmpDS, "GroupingReport PAID " & Format(Now, "d MMM yyyy") & ".xlsx")
    End Sub

    ''' <summary>
    ''' Unpaid counterpart: runs spEvt_ParticipantListing_GrpReportUnpaid and adds UNPAID to the
    ''' file name.
    ''' </summary>
    Protected Sub UPaidGroupingReport_Click(sender As Object, e As EventArgs) Handles UPaidGroupingReport.Click
        Dim tmpDS As DataSet = Nothing
        Dim GroupID = NZInt(Request.QueryString("GroupID"), 0)
        '-create command string
        Dim strSQL As String = "EXEC spEvt_ParticipantListing_GrpReportUnpaid " & GroupID & ", " & IGWebAppSecure.Main.GetCurrentLoginID
        Dim strErrMsg = ""
        ExecSQLDR(strSQL, tmpDS, 240, False, strErrMsg)

        BizCubeMain.modMain.mSendXLSX(tmpDS, "GroupingReport UNPAID " & Format(Now, "d MMM yyyy") & ".xlsx")
    End Sub

End Class
