Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' Runs the BLLs' SQL on the database named by the connection string CAS
    ''' (the environment variable CAS_DATABASE, where set, names another database)
    ''' </summary>
    Public Class DBHelper
        Public Shared Function Connect() As NpgsqlConnection
            Dim csb As New NpgsqlConnectionStringBuilder(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            If Environment.GetEnvironmentVariable("CAS_DATABASE") <> "" Then csb.Database = Environment.GetEnvironmentVariable("CAS_DATABASE")
            Dim con As New NpgsqlConnection(csb.ConnectionString)
            con.Open()
            Return con
        End Function

        ''' <summary>
        ''' a command on con with the values named @p0, @p1, ... in the SQL
        ''' </summary>
        Public Shared Function Command(ByVal con As NpgsqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As NpgsqlConnection = Connect()
                Using rd As NpgsqlDataReader = Command(con, sql, values).ExecuteReader()
                    dt.Load(rd)
                End Using
            End Using
            Return dt
        End Function

        Public Shared Function ExecuteScalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using con As NpgsqlConnection = Connect()
                Return Command(con, sql, values).ExecuteScalar()
            End Using
        End Function
    End Class
End Namespace
