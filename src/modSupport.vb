Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web
Imports System.IO
Imports System.Configuration
Imports System.Web.HttpServerUtility
Imports System.Web.UI.Page
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports iContact.iContact
Imports iContact.cFieldDB_Interface
Imports IGWebAppSecure.Main
Imports iKnowledgeBase
Imports System.Web.Script.Serialization
Imports iKnowledgeBase.cWikiDB_Interface
Imports iKnowledgeBase.cWikiMedia
Imports Telerik.Web.UI

Module modSupport
#Region "iEventAttendance Settings Propoerty"
    ''' <summary>
    ''' DebugLevel starts at 9 until InitModule replaces it with the AppSettings "DebugLevel"
    ''' lookup, which falls back to 0.
    ''' </summary>
    Private DebugLevel As Integer = 9
#End Region

    ''' <summary>
    ''' Loads role names and display texts from tblAttLookup into shared variables, using the
    ''' built-in defaults when entries are missing. SaveToDB is False, so those defaults are not
    ''' written back.
    ''' </summary>
    Public Function InitModule(Optional ByRef ErrMsg As String = "") As Boolean
        ' Any runtime error jumps to L0, which appends the error number and description to ErrMsg.
        ' The function then returns False, as set below. Values assigned before the error stay in
        ' place.
        On Error GoTo L0
        InitModule = False


        RegularRole = GetLookupValue("Attendance", "RegularRole", "Regular", False)
        NewFriendRole = GetLookupValue("Attendance", "NewFriendRole", "New Friend", False)
        IntegrationRole = GetLookupValue("Attendance", "IntegrationRole", "Integration", False)
        GuestRole = GetLookupValue("Attendance", "GuestRole", "Guest", False)
        KIVRole = GetLookupValue("Attendance", "KIVRole", "KIV", False)
        NonMemRole = GetLookupValue("Attendance", "NonMemRole", "Non Member", False)
        ' Any non-zero number switches the flag on. A missing or non-numeric entry falls back to
        ' 0, which gives False.
        HasPreAndPost = NZInt(GetLookupValue("Attendance", "HasPreAndPost", "0", False), 0) <> 0
        SalvationText = GetLookupValue("Attendance", "SalvationText", "Salvation", False)
        DecisionText = GetLookupValue("Attendance", "DecisionText", "Decision", False)

        DebugLevel = NZInt(GetLookupValue("AppSettings", "DebugLevel", "0", False), 0)

        ' Success, Return True
        Return True

        Exit Function
L0:
        ErrMsg &= "EventAttendance InitModule Err " & Err.Number & ": " & Err.Description

    End Function

    Friend Function GetLookupValue(Category As String, Key As String, DefaultValue As String, SaveToDB As Boolean) As String
        ' Attempt to read value from table tblAttLookup, if not found, insert and save default value
        Dim Value As String
        Dim SQL As String
        ' The IF EXISTS guard returns no result when tblAttLookup is absent. Value then ends up
        ' empty and the default is used instead of a query error.
        SQL = "IF EXISTS (SELECT TOP 1 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME='tblAttLookup') " &
        "SELECT Description FROM tblAttLookup WHERE (LookupCat=" & SQLQuotes(Category, DBType.DBStringN) & ") AND (LookupKey=" & SQLQuotes(Key, DBType.DBStringN) & ")"
        Value = NZStr(ExecSQLScalar(SQL), "")

        ' An empty Description is treated like a missing row. GetLookupValue("Attendance",
        ' "GuestRole", "Guest", True) with no row saves "Guest" and returns it. With SaveToDB
        ' False it only returns "Guest". An empty default is never saved.
        If Len(Value) <= 0 Then
            If SaveToDB And Len(DefaultValue) > 0 Then SetLookupValue(Category, Key, DefaultValue)
            Value = DefaultValue
        End If
        Return Value

    End Function

    Friend Function SetLookupValue(Category As String, Key As String, ValueToSet As String) As Boolean
        Dim Result As Boolean
        Dim SQL As String
        ' The INSERT is tried first. If it raises an error, the CATCH block runs an UPDATE of the
        ' existing row. The result is True when ExecSQLNonQuery reports more than zero affected
        ' rows.
        SQL = "BEGIN TRY INSERT INTO tblAttLookup (LookupCat, LookupKey, Description) VALUES (" & SQLQuotes(Category, DBType.DBStringN) & "," & SQLQuotes(Key, DBType.DBStringN) & "," & SQLQuotes(ValueToSet, DBType.DBStringN) & "); " &
            "END TRY BEGIN CATCH IF @@ROWCOUNT=0 UPDATE tblAttLookup SET Description=" & SQLQuotes(ValueToSet, DBType.DBStringN) & " WHERE LookupCat=" & SQLQuotes(Category, DBType.DBStringN) & " AND LookupKey=" & SQLQuotes(Key, DBType.DBStringN) & "; END CATCH;"
        Result = ExecSQLNonQuery(SQL) > 0
        Return Result
    End Function

    ''' <summary>
    ''' The current response is replaced by a script that runs in a fixed order. First it writes
    ''' ParentSubmitData into the opener's hRefresh field and submits the opener's form. Next it
    ''' shows Message. Then it closes the window. Response.End stops any further page processing.
    ''' </summary>
    Friend Sub CloseMe(Optional ByVal Message As String = "", Optional ByVal ParentSubmitData As String = "")
        Dim strjs As String = String.Empty

        Dim Content = HttpContext.Current

        Content.Response.Clear()

        If Len(ParentSubmitData) > 0 Then
            strjs = "if (window.opener && !window.opener.closed) {" & _
                         "if (window.opener.document.getElementById('hRefresh') != null) {" & _
                         "window.opener.document.getElementById('hRefresh').value='" & HttpUtility.JavaScriptStringEncode(ParentSubmitData) & "'; window.opener.document.forms[0].submit();" & _
                         "}" & _
                         "}"
        End If

        If Len(Message) > 0 Then
            strjs = IIf(Len(strjs) > 0, strjs & vbCrLf, "") & "alert('" & HttpUtility.JavaScriptStringEncode(Message) & "');"
        End If

        strjs = IIf(Len(strjs) > 0, strjs & vbCrLf, "") & "self.close();"

        Content.Response.Write("<SCRIPT>" & strjs & "</SCRIPT>")
        Content.Response.End()
    End Sub

    ''' <summary>
    ''' Follows the same sequence as CloseMe: the opener refresh, then the alert. It ends by
    ''' navigating the current window to URL instead of closing it.
    ''' </summary>
    Friend Sub RedirectMe(ByVal URL As String, Optional ByVal Message As String = "", Optional ByVal ParentSubmitData As String = "")
        Dim strjs As String = String.Empty

        Dim Content = HttpContext.Current

        Content.Response.Clear()

        If Len(ParentSubmitData) > 0 Then
            strjs = "if (window.opener && !window.opener.closed) {" & _
                 "if (window.opener.document.getElementById('hRefresh') != null) {" & _
                 "window.opener.document.getElementById('hRefresh').value='" & HttpUtility.JavaScriptStringEncode(ParentSubmitData) & "'; window.opener.document.forms[0].submit();" & _
                 "}" & _
                 "}"
        End If

        If Len(Message) > 0 Then
            strjs = IIf(Len(strjs) > 0, strjs & vbCrLf, "") & "alert('" & HttpUtility.JavaScriptStringEncode(Message) & "');"
        End If

        strjs = IIf(Len(strjs) > 0, strjs & vbCrLf, "") & "document.location.href='" & URL & "';"

        Content.Response.Write("<SCRIPT>" & strjs & "</SCRIPT>")
        Content.Response.End()

    End Sub

    ''' <summary>
    ''' Trailing CR, LF and spaces are stripped one character at a time. "abc \r\n" becomes "abc".
    ''' Tabs and leading characters are kept, and an empty input returns empty.
    ''' </summary>
    Friend Function RTRIM_CRLF(ByVal Input As String) As String
        'Remove all trailing CR LF and Space from the string
        Do While Len(Input) > 0 AndAlso (Asc(Right(Input, 1)) = 13 Or Asc(Right(Input, 1)) = 10 Or Asc(Right(Input, 1)) = 32)
            Input = Left(Input, Len(Input) - 1)
        Loop
        Return Input
    End Function

    ''' <summary>
    ''' Passes the message on to modLogging.Log under the fixed source name "iEventAtt". The
    ''' severity defaults to ErrorNotify.
    ''' </summary>
    Friend Sub ModuleLog(strData As String, Optional NotifySeverityLevel As modLogging.SeverityLvl = modLogging.SeverityLvl.ErrorNotify, Optional ForceLogToTxtFile As Boolean = False, Optional ForceDoNotLogToDB As Boolean = False)
        modLogging.Log("iEventAtt", strData, NotifySeverityLevel, ForceLogToTxtFile, ForceDoNotLogToDB)
    End Sub

    Friend Function Log(ByVal strData As String) As Boolean
        On Error GoTo L0

        ' Writes to one file per calendar day in LogDir. Each call appends one line made of the
        ' current time, " -> " and the text.
        Dim sFile As String = LogDir & "\iAttendance_" & Format(Today(), "d MMM yyyy") & ".txt"
        Dim tWriter As TextWriter = File.AppendText(sFile)

        tWriter.Write(Now & " -> " & strData & vbCrLf)
        tWriter.Close()

' A successful write also falls through to L0, so the writer reference is released on both paths.
L0:
        tWriter = Nothing
    End Function

    Friend Function GetCnnStr() As String
        On Error Resume Next

        ' Returns the "iContact_ConnStr" appSettings entry, or an empty string when the entry is
        ' absent.
        Return NZStr(ConfigurationManager.AppSettings("iContact_ConnStr"), "")

    End Function

End Module
