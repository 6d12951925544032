Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.Script.Serialization

''' <summary>
''' The JSON handlers' replies and requests. Every reply is one object:
''' {"ResultCode": n, "ResultMsg": "...", "Data": ...}; ResultCode 0 is success, and codes from
''' 10000 up are failures (10000 + n for step n of a registration).
''' </summary>
Public Module modJSON

    Public Enum ResultCodes
        Success = 0
        NoAccess_NoLogin = 10001
        NoAccess_SaveFailed = 10002
        UpdateFailure = 10003
        CustomError = 10004
        NoAccess = 10010
        NoAccess_InvalidData
        NoAccess_LoginRequired
        NoAccess_SaveOthFailed
        NoAccess_RegistrationClosed
        NoAccess_Custom
        NoAccess_Param
        NoAccess_NoSignupProc
        MandatoryInformationMissing
        BadParams
        Error_InvalidParams
        NoData
        NoResults
        Custom
        GenericException
        GenericExceptionMasked
        SQLError
        DBError
        UnknownError
        ExceptionError
        UnexpectedError
        CannotLocateHandlerSP
        CantUpdateStatus
        CantUpdateBRT
        CantUpdateBP
        CantCheckOutAndConvert
        CantCheckInCI
    End Enum

    ''' <summary>A DataTable as JSON: Cols, the column names, and Rows, each an array of values (an object when RowsAsObjects).</summary>
    Public Class JSONRetTbl
        Public Property Cols As New List(Of String)
        Public Property ColTypes As List(Of String)
        Public Property Rows As New List(Of Object)

        Public Sub New(ByVal Table As DataTable, Optional ByVal RowsAsObjects As Boolean = False, Optional ByVal IncludeTypes As Boolean = False)
            If Table Is Nothing Then Return
            Cols = Table.Columns.Cast(Of DataColumn)().Select(Function(C) C.ColumnName).ToList()
            If IncludeTypes Then ColTypes = Table.Columns.Cast(Of DataColumn)().Select(Function(C) C.DataType.Name).ToList()
            For Each Row As DataRow In Table.Rows
                Dim Values = Row.ItemArray.Select(AddressOf JSONValue).ToList()
                If RowsAsObjects Then
                    Dim Item As New Dictionary(Of String, Object)
                    For i As Integer = 0 To Cols.Count - 1
                        Item(Cols(i)) = Values(i)
                    Next
                    Rows.Add(Item)
                Else
                    Rows.Add(Values)
                End If
            Next
        End Sub

        Private Shared Function JSONValue(ByVal Value As Object) As Object
            If IsDBNull(Value) Then Return Nothing
            If TypeOf Value Is Date Then Return CDate(Value).ToString("yyyy-MM-ddTHH:mm:ss.fff")
            Return Value
        End Function
    End Class

    Private Function Serializer() As JavaScriptSerializer
        Return New JavaScriptSerializer With {.MaxJsonLength = Integer.MaxValue}
    End Function

    Private Sub Reply(ByVal ResultCode As Integer, ByVal ResultMsg As String, ByVal DataJSON As String, ByVal EndResponse As Boolean)
        Dim Context As HttpContext = HttpContext.Current
        Context.Response.ContentType = "application/json"
        Context.Response.Write("{""ResultCode"":" & ResultCode & ",""ResultMsg"":" & Serializer().Serialize(If(ResultMsg, "")) & ",""Data"":" & DataJSON & "}")
        If EndResponse Then
            Context.Response.Flush()
            Context.ApplicationInstance.CompleteRequest()
        End If
    End Sub

    ''' <summary>Sends a reply whose Data is a string (or, when DataIsJSON, JSON text as it is).</summary>
    Public Sub SendJSON(ByVal ResultCode As ResultCodes, Optional ByVal ResultMsg As String = "", Optional ByVal Data As Object = "", Optional ByVal DataIsJSON As Boolean = False, Optional ByVal EndResponse As Boolean = False)
        Reply(ResultCode, ResultMsg, If(DataIsJSON, NZStr(Data, "null"), Serializer().Serialize(NZStr(Data))), EndResponse)
    End Sub

    ''' <summary>Sends a reply whose Data is an object graph (ExpandoObject, JSONRetTbl, lists ...).</summary>
    Public Sub SendJSON_Dynamic(ByVal ResultCode As ResultCodes, Optional ByVal ResultMsg As String = "", Optional ByVal Data As Object = Nothing, Optional ByVal DataIsJSON As Boolean = False, Optional ByVal EndResponse As Boolean = False)
        Reply(ResultCode, ResultMsg, Serializer().Serialize(Data), EndResponse)
    End Sub

    ''' <summary>The parsed JSON graph as JSON text.</summary>
    Public Function GetJSONStr_Raw(ByVal Obj As Object) As String
        Return Serializer().Serialize(Obj)
    End Function

    ''' <summary>The fields of a raw text/plain body (IE's cross-domain requests), such as "data".</summary>
    Public Function GetPOSTParams_IECrossDomain_BugFix(ByVal Request As HttpRequest) As NameValueCollection
        Dim Body As IO.Stream = Request.InputStream
        If Body.CanSeek Then Body.Position = 0
        Return HttpUtility.ParseQueryString(New IO.StreamReader(Body, Request.ContentEncoding).ReadToEnd())
    End Function

    ''' <summary>
    ''' Marks the request as coming through one of the module's web parts (Items("WebPartID"), the
    ''' handler's path), reads the posted "data" into JSONData (Nothing when none is posted) and
    ''' checks that a user is signed in when RequireLogin. On failure it sends the reply itself and
    ''' returns False.
    ''' </summary>
    Public Function PreprocessWebPart(ByVal context As HttpContext, ByRef JSONData As Object, Optional ByVal ParseData As Boolean = True, Optional ByVal RequireLogin As Boolean = False, Optional ByVal Reserved5 As Boolean = False) As Boolean
        context.Items("WebPartID") = context.Request.FilePath
        If RequireLogin AndAlso GetCurrentLoginID() <= 0 Then
            SendJSON(ResultCodes.NoAccess_NoLogin, "Please log in.")
            Return False
        End If
        If Not ParseData Then Return True
        Dim Data As String = If(context.Request.Form("data"), GetPOSTParams_IECrossDomain_BugFix(context.Request)("data"))
        Try
            JSONData = New JsonFx.Json.JsonReader().Read(Data)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is InvalidOperationException
            SendJSON(ResultCodes.BadParams, "The data sent is not valid JSON.")
            Return False
        End Try
        Return True
    End Function

    Public Function HasProperty(ByVal Obj As Object, ByVal PropertyName As String) As Boolean
        Dim Members = TryCast(Obj, IDictionary(Of String, Object))
        Return Members IsNot Nothing AndAlso Members.ContainsKey(PropertyName)
    End Function

    ''' <summary>A member of a parsed JSON object as text: "" when missing, and for null when NullAsEmpty.</summary>
    Public Function GetProperty(ByVal Obj As Object, ByVal PropertyName As String, ByVal NullAsEmpty As Boolean) As String
        If Not HasProperty(Obj, PropertyName) Then Return ""
        Dim Value As Object = CType(Obj, IDictionary(Of String, Object))(PropertyName)
        If Value Is Nothing Then Return If(NullAsEmpty, "", Nothing)
        Return Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
