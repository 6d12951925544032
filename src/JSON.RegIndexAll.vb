Imports System.Web
Imports JsonFx.Json
Imports System.Web.Script.Serialization

Partial Public Class JSON
    Implements System.Web.IHttpHandler, System.Web.SessionState.IReadOnlySessionState


    ''' <summary>
    ''' Overwrites FieldVal on the single field row picked out by registration, index and field
    ''' name, and returns whatever ExecSQLNonQuery reports.
    ''' </summary>
    Private Function UpdateRegIndexAll(ByVal regID As Integer, ByVal regIndex As Integer, ByVal fieldName As String, ByVal fieldVal As String) As Integer
        Dim strSQL As String = String.Empty
        ' Text values go through SQLQuotes as N-string literals, while both integer keys are
        ' concatenated directly.
        strSQL = "UPDATE tblEvtRegIndexAll SET FieldVal = " & SQLQuotes(fieldVal, DBType.DBStringN) & " WHERE RegID = " & regID & " AND FieldName = " & SQLQuotes(fieldName, DBType.DBStringN) & " AND RegIndex = " & regIndex

        ' Logs the whole statement before it runs.
        ModuleLog("strSQL for updating tblEvtRegIndexAll for participant's information." & strSQL, SeverityLvl.ErrorNotify, False, False)
        Return ExecSQLNonQuery(strSQL, 240, False, "")

    End Function

End Class
