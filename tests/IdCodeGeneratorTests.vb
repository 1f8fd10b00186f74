Imports MySql.Data.MySqlClient
Imports PosIdAndCode
Imports Xunit

' Each test gets a fresh database made from src/schema.sql on the server that POSIDANDCODE_TEST_DB
' names, by default the one that db.sh starts.
Public Class IdCodeGeneratorTests
    Implements IDisposable

    Private ReadOnly server As String = If(Environment.GetEnvironmentVariable("POSIDANDCODE_TEST_DB"),
        "Server=127.0.0.1;Port=3307;User ID=root")
    Private ReadOnly dbName As String = "test_" & Guid.NewGuid().ToString("N")
    Private ReadOnly cnn As MySqlConnection
    Private ReadOnly dbUtil As New POSMySQL.POSControl.CDBUtil

    Public Sub New()
        cnn = New MySqlConnection(server)
        cnn.Open()
        Put("Create Database " & dbName & "; Use " & dbName & "; " &
            IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Put("Drop Database " & dbName)
        cnn.Dispose()
    End Sub

    ' Runs SQL with its values as @p0, @p1 and so on.
    Private Sub Put(ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd As New MySqlCommand(sql, cnn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub GetNewIDGivesTheNextIDInsideTheRange()
        Put("Insert Into IDRange Values (@p0, @p1, @p2, @p3)", 3, 1, 1000, 1999)
        Put("Insert Into Products Values (@p0), (@p1), (@p2)", 1000, 1005, 2500)
        Assert.Equal(1006, IdCodeGenerator.GetNewID(dbUtil, cnn, 1, IdCodeGenerator.IDRangeType.Products))
    End Sub

End Class
