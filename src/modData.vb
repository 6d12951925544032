Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' Data access of the module: value helpers, SQL literals and the ExecSQL* calls over SqlClient
''' with the connection string AppSettings("iContact_ConnStr").
''' </summary>
Public Module modData

    Public Enum DBType
        DBString
        DBStringN
        DBNumeric
        DBDate
        DBDateTime
        DBShortDateTime
        DBFunction
    End Enum

    Public Function NZInt(ByVal Value As Object, Optional ByVal DefaultValue As Integer = 0) As Integer
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Try
            Return CInt(Value)
        Catch ex As OverflowException
            Return DefaultValue
        End Try
    End Function

    Public Function NZStr(ByVal Value As Object, Optional ByVal DefaultValue As String = "") As String
        If IsNothing(Value) OrElse IsDBNull(Value) Then Return DefaultValue
        Return CStr(Value)
    End Function

    Public Function NZDate(ByVal Value As Object, ByVal DefaultValue As Date) As Date
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsDate(Value) Then Return DefaultValue
        Return CDate(Value)
    End Function

    Public Function NZDbl(ByVal Value As Object, Optional ByVal DefaultValue As Double = 0) As Double
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Return CDbl(Value)
    End Function

    Public Function NZDec(ByVal Value As Object, Optional ByVal DefaultValue As Decimal = 0D) As Decimal
        If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return DefaultValue
        Return CDec(Value)
    End Function

    Public Function NZBool(ByVal Value As Object, Optional ByVal DefaultValue As Boolean = False) As Boolean
        If IsNothing(Value) OrElse IsDBNull(Value) Then Return DefaultValue
        Try
            Return CBool(Value)
        Catch ex As InvalidCastException
            Return DefaultValue
        End Try
    End Function

    ''' <summary>
    ''' A SQL literal of Value for DataType, as the page copy SQLQuotes2 writes it: N'O''Neil',
    ''' dates as 'd MMM yyyy[ HH:mm[:ss.fff]]', NULL for a missing date or number.
    ''' </summary>
    Public Function SQLQuotes(ByVal Value As Object, Optional ByVal DataType As DBType = DBType.DBStringN) As String
        Dim Text As String
        Select Case DataType
            Case DBType.DBFunction
                Return NZStr(Value)
            Case DBType.DBString, DBType.DBStringN
                Text = NZStr(Value)
                For Each Pair In {"145'", "146'", "147""", "148""", "149o", "150-"}
                    Text = Replace(Text, Chr(CInt(Left(Pair, 3))), Mid(Pair, 4))
                Next
                Return IIf(DataType = DBType.DBStringN, "N'", "'") & Replace(Text, "'", "''") & "'"
            Case DBType.DBDate, DBType.DBDateTime, DBType.DBShortDateTime
                If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsDate(Value) Then Return "NULL"
                Dim Style As String = "d MMM yyyy"
                If DataType = DBType.DBDateTime Then Style &= " HH:mm:ss.fff"
                If DataType = DBType.DBShortDateTime Then Style &= " HH:mm"
                Return "'" & CDate(Value).ToString(Style, Globalization.CultureInfo.InvariantCulture) & "'"
            Case DBType.DBNumeric
                If IsNothing(Value) OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return "NULL"
                Return Replace(CStr(Value), "'", "")
        End Select
        Return ""
    End Function

    Private Function OpenConnection() As SqlConnection
        Dim Cnn As New SqlConnection(ConfigurationManager.AppSettings("iContact_ConnStr"))
        Cnn.Open()
        Return Cnn
    End Function

    Private Function ReportError(ByVal SQL As String, ByVal ex As Exception, ByVal ThrowOnError As Boolean, ByRef ErrMsg As String) As Integer
        ErrMsg = ex.Message
        modLogging.Log("iEventAtt", "SQL error: " & ex.Message & vbCrLf & SQL, modLogging.SeverityLvl.ErrorNotify)
        If ThrowOnError Then Throw ex
        Return -1
    End Function

    ''' <summary>Fills Result with the first result set and returns its row count (-1 on error).</summary>
    Public Function ExecSQLDR(ByVal SQL As String, ByRef Result As DataTable, Optional ByVal TimeOut As Integer = 240, Optional ByVal ThrowOnError As Boolean = False, Optional ByRef ErrMsg As String = "") As Integer
        Dim DS As DataSet = Nothing
        Dim Count As Integer = ExecSQLDR(SQL, DS, TimeOut, ThrowOnError, ErrMsg)
        Result = If(DS IsNot Nothing AndAlso DS.Tables.Count > 0, DS.Tables(0), New DataTable)
        Return Count
    End Function

    ''' <summary>Fills Result with every result set and returns the first one's row count (-1 on error).</summary>
    Public Function ExecSQLDR(ByVal SQL As String, ByRef Result As DataSet, Optional ByVal TimeOut As Integer = 240, Optional ByVal ThrowOnError As Boolean = False, Optional ByRef ErrMsg As String = "") As Integer
        Result = New DataSet
        Try
            Using Cnn = OpenConnection(), Cmd As New SqlCommand(SQL, Cnn)
                Cmd.CommandTimeout = TimeOut
                Using Adapter As New SqlDataAdapter(Cmd)
                    Adapter.Fill(Result)
                End Using
            End Using
            Return If(Result.Tables.Count > 0, Result.Tables(0).Rows.Count, 0)
        Catch ex As Exception
            Return ReportError(SQL, ex, ThrowOnError, ErrMsg)
        End Try
    End Function

    ''' <summary>Runs SQL and returns the rows it affected (-1 on error).</summary>
    Public Function ExecSQLNonQuery(ByVal SQL As String, Optional ByVal TimeOut As Integer = 240, Optional ByVal ThrowOnError As Boolean = False, Optional ByRef ErrMsg As String = "") As Integer
        Try
            Using Cnn = OpenConnection(), Cmd As New SqlCommand(SQL, Cnn)
                Cmd.CommandTimeout = TimeOut
                Return Cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Return ReportError(SQL, ex, ThrowOnError, ErrMsg)
        End Try
    End Function

    ''' <summary>The first column of the first row, Nothing when there is none or on error.</summary>
    Public Function ExecSQLScalar(ByVal SQL As String, Optional ByVal TimeOut As Integer = 240, Optional ByVal ThrowOnError As Boolean = False, Optional ByRef ErrMsg As String = "") As Object
        Try
            Using Cnn = OpenConnection(), Cmd As New SqlCommand(SQL, Cnn)
                Cmd.CommandTimeout = TimeOut
                Return Cmd.ExecuteScalar()
            End Using
        Catch ex As Exception
            ReportError(SQL, ex, ThrowOnError, ErrMsg)
            Return Nothing
        End Try
    End Function

End Module
