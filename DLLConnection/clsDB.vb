''' <summary>
''' The rows that a command returns from PostgreSQL, ready for a DataView RowFilter. The connection
''' string comes from the CMP_FORMULA_DB environment variable, else the local server.
''' </summary>
Public Class clsDB
    Inherits DataTable

    Public Sub New()
    End Sub

    Public Sub New(ByVal cmd As Npgsql.NpgsqlCommand)
        Dim lsConn As String = Environment.GetEnvironmentVariable("CMP_FORMULA_DB")
        If String.IsNullOrEmpty(lsConn) Then lsConn = "Host=localhost;Username=postgres;Password=postgres;Database=cmp_formula"

        Using conn As New Npgsql.NpgsqlConnection(lsConn), da As New Npgsql.NpgsqlDataAdapter(cmd)
            cmd.Connection = conn
            da.Fill(Me)
        End Using
    End Sub

End Class
