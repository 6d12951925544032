Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports JsonFx.Json

Public Class RegListing_SOLNEZO
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Has no body; only the export button triggers server work.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Exports tfEvt_GetMainRegList rows for the GroupID from the query string as CSV, sent as an
    ''' attachment named RegistrationListing.csv.
    ''' </summary>
    Protected Sub ExportCSV_Click(sender As Object, e As EventArgs) Handles ExportCSV.Click
        Dim strFilename As String = String.Empty
        Dim dtData As DataTable = Nothing
        Dim GroupID As Integer = NZInt(Request.QueryString("GroupID"), 0)

        strFilename = "RegistrationListing"

        '-copy to datatable using sql 
        Dim strSQL As String = "SELECT * FROM dbo.tfEvt_GetMainRegList(" & SQLQuotes(GroupID, modData.DBType.DBStringN) & ", N'', N'')" _
                            & " ORDER BY RegID DESC"
        Dim strErrMsg As String = ""
        ' The loops below rely on this call filling dtData; the SQL sorts by RegID descending.
        ExecSQLDR(strSQL, dtData, 240, False, strErrMsg)

        '-user filename for download
        ModuleLog("SQL complete", modLogging.SeverityLvl.DebugInfo, False, False)
        '-START CSV Creation
        HttpContext.Current.Response.Clear()
        HttpContext.Current.Response.Buffer = True
        HttpContext.Current.Response.AddHeader("content-disposition", "attachment;filename=" & strFilename & ".csv")
        HttpContext.Current.Response.Charset = ""
        HttpContext.Current.Response.ContentType = "application/text"

        Dim sb As StringBuilder = New StringBuilder()
        ' Headers and data both end each field with a comma, giving a trailing comma on every
        ' line; CRLF separates lines.
        For intColCount = 0 To dtData.Columns.Count - 1
            '--write column name
            sb.Append(dtData.Columns(intColCount).ColumnName & ",")
        Next
        '"added this line for new row
        sb.Append(vbCr & vbLf)

        Dim i As Integer = 0
        While i < dtData.Rows.Count
            For k = 0 To dtData.Columns.Count - 1
                '--get data in string
                Dim strField As String = dtData.Rows(i)(k).ToString().Replace(",", ";")
                ' Order matters: commas become semicolons first, then quotes are doubled and the
                ' field wrapped only if it holds a quote, CR or LF; plain text passes through
                ' unchanged.
                sb.Append(If(strField.IndexOfAny({""""c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & strField.Replace("""", """""") & """", strField) & ",")
            Next
            'added this line for new row
            sb.Append(vbCr & vbLf)
            i = i + 1
        End While

        HttpContext.Current.Response.Output.Write(sb.ToString())
        '-END CSV Creation

        HttpContext.Current.Response.Flush()
        ' Ends the response right after flushing so the page markup is not rendered into the
        ' download.
        HttpContext.Current.Response.End()
    End Sub

End Class
