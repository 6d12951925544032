Imports System.Web
Imports System.Web.SessionState
Imports System.Security.Cryptography
Imports iKnowledgeBase
Imports System.Web.UI
Imports iContact.modData
Imports iContact.formData
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Object
Imports iControls
Imports System.Web.HttpApplication
Imports JsonFx.Json
Imports EmailSettings
Imports System.Xml.Serialization
Imports Telerik.Web.UI.Calendar
Imports FarPoint.Web.Spread
Imports FarPoint.Excel
Imports System.Web.UI.HtmlControls

Partial Public Class JSON
    Implements System.Web.IHttpHandler, IReadOnlySessionState


    ''' <summary>
    ''' Sets the stored value of one named field for one registration, reading RegID, FieldName and
    ''' Val late-bound from Data and answering with a JSON result code.
    ''' </summary>
    Private Sub UpdateRegIndexAllRemarks(Data As Object)
        Dim RegID As Integer = NZInt(Data.RegID, 0)
        Dim FieldName As String = NZStr(Data.FieldName, "")
        Dim FieldVal As String = NZStr(Data.Val, "")


        Dim strSQL As String = String.Empty


        ' Only changes an existing row for that RegID and FieldName pair, and never inserts one.
        strSQL = "UPDATE tblEvtRegIndexAll SET FieldVal = " & SQLQuotes(FieldVal, DBType.DBStringN) &
                   " WHERE RegID = " & RegID & " AND FieldName = " & SQLQuotes(FieldName, DBType.DBStringN)

        ' If no row matches, zero rows are affected and the client gets DBError, even when the
        ' database raised no error.
        If ExecSQLNonQuery(strSQL, 240, False, "") > 0 Then
            SendJSON(ResultCodes.Success, "", "", False, True)
        Else
            SendJSON(ResultCodes.DBError, "", "", False, True)
        End If
    End Sub


End Class
