' Part of an ASP.NET HTTP handler given read-only session state, holding one JSON reader.
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.Script.Serialization
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class JSON
    Implements System.Web.IHttpHandler, IReadOnlySessionState

    ''' <summary>
    ''' Created once per handler instance, when the instance is constructed.
    ''' </summary>
    Dim JR As New JsonFx.Json.JsonReader()

End Class
