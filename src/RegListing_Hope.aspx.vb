Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports JsonFx.Json

Public Class RegListing_Hope
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Empty; exports run from the two button handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Fetches the main registration list for the GroupID query-string value, highest RegID first,
    ''' and passes the table to mSendXLSX instead of writing CSV text.
    ''' </summary>
    Protected Sub ExportCSV_Click(sender As Object, e As EventArgs) Handles ExportCSV.Click
        Dim strFilename As String = String.Empty
        Dim dtData As DataTable = Nothing
        ' GroupID is quoted through SQLQuotes with DBStringN before it is spliced into the
        ' function call.
        Dim GroupID As Integer = NZInt(Request.QueryString("GroupID"), 0)

        strFilename = "RegistrationListing"

        '-copy to datatable using sql 
        Dim strSQL As String = "SELECT * FROM dbo.tfEvt_GetMainRegList(" & SQLQuotes(GroupID, modData.DBType.DBStringN) & ", N'', N'')" _
                            & " ORDER BY RegID DESC"
        Dim strErrMsg As String = ""
        ExecSQLDR(strSQL, dtData, 240, False, strErrMsg)

        '-user filename for download
        BizCubeMain.modMain.mSendXLSX(dtData, strFilename)

    End Sub

    ''' <summary>
    ''' Same flow as ExportCSV_Click but reads tfEvt_GetMainRegListDetails, which takes only
    ''' GroupID, and uses Raw-RegistrationListing as the file name.
    ''' </summary>
    Protected Sub ExportRaw_Click(sender As Object, e As EventArgs) Handles ExportRaw.Click
        Dim strFilename As String = String.Empty
        Dim dtData As DataTable = Nothing
        Dim GroupID As Integer = NZInt(Request.QueryString("GroupID"), 0)

        strFilename = "Raw-RegistrationListing"

        '-copy to datatable using sql 
        Dim strSQL As String = "SELECT * FROM dbo.tfEvt_GetMainRegListDetails(" & SQLQuotes(GroupID, modData.DBType.DBStringN) & ")" _
                            & " ORDER BY RegID DESC"
        Dim strErrMsg As String = ""
        ' dtData goes straight to mSendXLSX, so this call must fill it before the export.
        ExecSQLDR(strSQL, dtData, 240, False, strErrMsg)

        '-user filename for download
        BizCubeMain.modMain.mSendXLSX(dtData, strFilename)

    End Sub

End Class
