' Stand-in for the maker's POSMySQL assembly: CDBUtil with the two calls that ClsSaleReports
' makes, run on the caller's open connection through MySql.Data.
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    <Serializable()> _
    Public Class CDBUtil

        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using da As New MySqlDataAdapter(strSQL, objCnn)
                da.Fill(dt)
            End Using
            Return dt
        End Function

        Public Sub sqlExecute(ByVal strSQL As String, ByVal objCnn As MySqlConnection)
            Using cmd As New MySqlCommand(strSQL, objCnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class
End Namespace
