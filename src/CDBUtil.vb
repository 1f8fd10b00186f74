' The program's own database helper, with only the members that IdCodeGenerator calls. Each runs
' its SQL on the caller's open connection; an error reaches the caller.
Imports MySql.Data.MySqlClient

Namespace Global.POSMySQL.POSControl

    Public Class CDBUtil

        Public Function List(ByVal sqlString As String, ByVal objCnn As MySqlConnection) As DataTable
            Return List(sqlString, objCnn, Nothing)
        End Function

        Public Function List(ByVal sqlString As String, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction) As DataTable
            Dim dt As New DataTable
            Using da As New MySqlDataAdapter(New MySqlCommand(sqlString, objCnn, objTrans))
                da.Fill(dt)
            End Using
            Return dt
        End Function

        Public Sub sqlExecute(ByVal sqlString As String, ByVal objCnn As MySqlConnection)
            Using cmd As New MySqlCommand(sqlString, objCnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
