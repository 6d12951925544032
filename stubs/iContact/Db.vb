' Part of the stand-in for the vendor's iContact library: its queries, with parameters, through
' SqlClient on the module's connection string AppSettings("iContact_ConnStr").
Imports System.Configuration
Imports System.Data.SqlClient

Namespace iContact

    Friend Module Db

        Private Function Command(ByVal Cnn As SqlConnection, ByVal SQL As String, ByVal Values() As Object) As SqlCommand
            Dim Cmd As New SqlCommand(SQL, Cnn)
            For i As Integer = 0 To Values.Length - 1
                Cmd.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
            Next
            Return Cmd
        End Function

        Private Function Open() As SqlConnection
            Dim Cnn As New SqlConnection(ConfigurationManager.AppSettings("iContact_ConnStr"))
            Cnn.Open()
            Return Cnn
        End Function

        ''' <summary>The first column of the first row of SQL run with @p0, @p1 ... = Values.</summary>
        Public Function Scalar(ByVal SQL As String, ByVal ParamArray Values() As Object) As Object
            Using Cnn = Open(), Cmd = Command(Cnn, SQL, Values)
                Dim Result As Object = Cmd.ExecuteScalar()
                Return If(IsDBNull(Result), Nothing, Result)
            End Using
        End Function

        Public Function NonQuery(ByVal SQL As String, ByVal ParamArray Values() As Object) As Integer
            Using Cnn = Open(), Cmd = Command(Cnn, SQL, Values)
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function Table(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
            Dim Result As New DataTable
            Using Cnn = Open(), Cmd = Command(Cnn, SQL, Values), Adapter As New SqlDataAdapter(Cmd)
                Adapter.Fill(Result)
            End Using
            Return Result
        End Function

        Public Function ToInt(ByVal Value As Object) As Integer
            If Value Is Nothing OrElse IsDBNull(Value) OrElse Not IsNumeric(Value) Then Return 0
            Return CInt(Value)
        End Function

    End Module

End Namespace
