Imports System.Web
Imports System.Web.SessionState

Public Class AssimilationListingHandler
    Implements System.Web.IHttpHandler, IReadOnlySessionState

    ''' <summary>
    ''' Updates one field of one assimilation record. The field name comes from FN, the new value
    ''' from FD and the record from AsmID. The reply is JSON with the procedure's result and the
    ''' refreshed row.
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim sSQL As String
        Dim sFieldName, sFieldValue, sFieldDBType As String
        Dim sCols As String
        Dim AsmID As Integer
        Dim dtCols As DataTable

        Dim LoginID As Integer = IGWebAppSecure.Main.GetCurrentLoginID

        ' Only logged-in users reach the update; anyone else gets result code 10001.
        If LoginID > 0 Then
            Dim dsResult As DataSet
            sSQL = String.Empty
            dsResult = Nothing

            sFieldName = context.Request("FN")
            sFieldValue = context.Request("FD")
            AsmID = NZInt(context.Request("AsmID"))

            dtCols = Nothing
            sCols = ""
            Dim sAlert As String = ""
            ' With the True flag, sCols receives the column list for the refreshed row. dtCols and
            ' sAlert are not read afterwards.
            GetModuleTableColsAndNames(dtCols, "Asm", "Edit", sCols, True, sAlert)

            'get type of field from ModuleFields table
            sFieldDBType = GetModuleFieldUpdateDBType("Asm", "Edit", sFieldName)

            ' The field's configured type selects how the value is quoted, and any unlisted or
            ' empty type falls back to Unicode string quoting. The three date types are first
            ' completed by PreProcessDateStr.
            Select Case LCase(sFieldDBType)
                Case "string"
                    sFieldValue = SQLQuotes(sFieldValue, DBType.DBString)
                Case "date"
                    sFieldValue = SQLQuotes(PreProcessDateStr(sFieldValue), DBType.DBDate)
                Case "datetime"
                    sFieldValue = SQLQuotes(PreProcessDateStr(sFieldValue), DBType.DBDateTime)
                Case "shortdatetime"
                    sFieldValue = SQLQuotes(PreProcessDateStr(sFieldValue), DBType.DBShortDateTime)
                Case "numeric"
                    sFieldValue = SQLQuotes(sFieldValue, DBType.DBNumeric)
                Case "function"
                    sFieldValue = SQLQuotes(sFieldValue, DBType.DBFunction)
                Case Else
                    sFieldValue = SQLQuotes(sFieldValue, DBType.DBStringN)
            End Select

            ' A single batch declares the output variables, runs the update procedure, then
            ' returns two result sets. The first is the status row, and the second is the
            ' @RefreshAsmID row using the listing's column list.
            sSQL = "DECLARE @Success bit, @RefreshAsmID int, @ReturnMsg nvarchar(800);" & vbCrLf &
                   "EXEC dbo.spAsm_UpdateAsmInfo " & AsmID & "," & SQLQuotes(sFieldName, DBType.DBStringN) & "," & sFieldValue & "," & LoginID & ", @Success OUTPUT, @RefreshAsmID OUTPUT, @ReturnMsg OUTPUT;" & vbCrLf &
                    "SELECT @Success AS Success, @ReturnMsg AS ReturnMsg; SELECT " & sCols & " FROM vwAsmAssimilationList WHERE AssimilationID=@RefreshAsmID;"
            ExecSQLDR(sSQL, dsResult)

            ' Exactly two tables are expected; any other count is reported as 10003. The Success
            ' flag then selects Success or 10004, and both replies carry the refreshed table.
            If dsResult.Tables.Count = 2 Then
                Dim dtStatus, dtTable As DataTable

                dtStatus = dsResult.Tables(0)
                dtTable = dsResult.Tables(1)

                ' RetInfo and Tbl are attached at run time through late binding on the
                ' ExpandoObject.
                Dim RetInfo As Object = New System.Dynamic.ExpandoObject()
                RetInfo.RetInfo = ""
                RetInfo.Tbl = New JSONRetTbl(dtTable)

                If CBool(dtStatus.Rows(0)("Success")) Then
                    Call SendJSON_Dynamic(ResultCodes.Success, NZStr(dtStatus.Rows(0)("ReturnMsg"), ""), RetInfo)
                Else
                    Call SendJSON_Dynamic(CType(10004, ResultCodes), NZStr(dtStatus.Rows(0)("ReturnMsg"), ""), RetInfo)
                End If
            Else
                Call SendJSON(CType(10003, ResultCodes), "Update failed")
            End If
        Else
            Call SendJSON(CType(10001, ResultCodes), "Not logged in")
        End If
    End Sub

    ''' <summary>
    ''' Completes partial dates. A 5- or 6-character string, such as a day plus a short month name,
    ''' gets the current year appended. A numeric string under 5 characters, such as "7", becomes
    ''' "7", the short current month name and the current year. Strings already recognised as dates,
    ''' and strings whose completion still fails, are returned cleaned but otherwise unchanged.
    ''' </summary>
    Private Function PreProcessDateStr(StrDate As String) As String
        CleanDateStr(StrDate)

        If Not IsDate(StrDate) Then
            Dim sTempDateStr As String

            If Len(StrDate) = 5 Or Len(StrDate) = 6 Then
                sTempDateStr = StrDate & " " & Now.Year

                If IsDate(sTempDateStr) Then
                    Return sTempDateStr
                End If
            ElseIf Len(StrDate) < 5 And IsNumeric(StrDate) Then
                sTempDateStr = StrDate & " " & MonthName(Now.Month, True) & " " & Now.Year

                If IsDate(sTempDateStr) Then
                    Return sTempDateStr
                End If
            End If
        End If

        Return StrDate
    End Function

    ''' <summary>
    ''' Removes weekday names, HTML breaks, line endings, commas and double spaces, ignoring case.
    ''' Full names come before their abbreviations, so "Monday" goes whole rather than leaving "day"
    ''' behind once "Mon" is removed. The loop stops early if the string becomes empty, and the
    ''' result is trimmed.
    ''' </summary>
    Private Sub CleanDateStr(ByRef InputStr As String)
        Dim sCleaningStrs As String() = Split("Monday|Mon|Tuesday|Tue|Wednesday|Wed|Thursday|Thu|Friday|Fri|Saturday|Sat|Sunday|Sun|<br>|<br />|" & vbCrLf & "|" & vbCr & "|" & vbLf & "|,|  ", "|")

        If Len(InputStr) > 0 Then
            Dim I As Integer

            For I = LBound(sCleaningStrs) To UBound(sCleaningStrs)
                InputStr = Replace(InputStr, sCleaningStrs(I), "", , , CompareMethod.Text)

                If Len(InputStr) <= 0 Then Exit For
            Next I

            InputStr = Trim(InputStr)
        End If
    End Sub

    ''' <summary>
    ''' Returning False means each request gets a new handler instance.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
