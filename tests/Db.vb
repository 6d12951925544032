Imports System.Data
Imports System.Data.SqlClient

''' <summary>The tests' own data, written through the SQL Server stand-in with parameters @p0, @p1 ...</summary>
Public Module Db
    Public ReadOnly ConnStr As String = If(Environment.GetEnvironmentVariable("SQLSERVER_CONNSTR"), "Data Source=127.0.0.1,14330;Initial Catalog=iContact;User ID=sa;Password=stand-in;Encrypt=False;Pooling=False")

    Private Function Command(ByVal Cnn As SqlConnection, ByVal SQL As String, ByVal Values() As Object) As SqlCommand
        Dim Cmd As New SqlCommand(SQL, Cnn)
        For i As Integer = 0 To Values.Length - 1
            Cmd.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
        Next
        Return Cmd
    End Function

    Public Function Scalar(ByVal SQL As String, ByVal ParamArray Values() As Object) As Object
        Using Cnn As New SqlConnection(ConnStr)
            Cnn.Open()
            Return Command(Cnn, SQL, Values).ExecuteScalar()
        End Using
    End Function

    Public Function Table(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
        Using Cnn As New SqlConnection(ConnStr)
            Cnn.Open()
            Dim Result As New DataTable
            Result.Load(Command(Cnn, SQL, Values).ExecuteReader())
            Return Result
        End Using
    End Function

    ''' <summary>A name no other test or run has used.</summary>
    Public Function Unique(ByVal Prefix As String) As String
        Return Prefix & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>A person with a login and a personal role; returns its RoleID.</summary>
    Public Function NewPerson(ByVal DisplayName As String, Optional ByVal LoginID As Integer = 0) As Integer
        Dim PersonID As Integer = CInt(Scalar("INSERT INTO tblCtcPersons (DisplayName, FirstName, LoginID) VALUES (@p0, @p0, @p1); SELECT SCOPE_IDENTITY();", DisplayName, If(LoginID > 0, CObj(LoginID), Nothing)))
        Return CInt(Scalar("INSERT INTO tblCtcRoles (PersonID) VALUES (@p0); SELECT SCOPE_IDENTITY();", PersonID))
    End Function

    ''' <summary>A login id no other test uses.</summary>
    Public Function NewLoginID() As Integer
        Return Random.Shared.Next(100000, 900000000)
    End Function
End Module
