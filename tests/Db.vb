Imports MySql.Data.MySqlClient

' The tests share the one database that db/start.sh starts, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Opens the test database with its tables emptied, and puts in a test's own rows.
Friend Module Db

    ''' <summary>
    ''' Empties the four tables the report jobs read, so each test starts with no shops, sales,
    ''' targets or setting row; the caller disposes the open connection it returns.
    ''' </summary>
    Public Function OpenEmpty() As MySqlConnection
        Dim cnn As New MySqlConnection(If(Environment.GetEnvironmentVariable("POS_CONNECTION"), "Server=127.0.0.1;Database=pos;User ID=pos;Password=pos"))
        cnn.Open()
        For Each table As String In {"productlevel", "summarysalebydate", "producttargetshop", "ProgramPropertyValue"}
            Exec(cnn, "DELETE FROM " & table)
        Next
        Return cnn
    End Function

    Public Sub Exec(ByVal cnn As MySqlConnection, ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Fills all seven columns in table order; the code and name come from the id, so shop 3 is S3
    ''' and Shop 3, and the defaults make a shop the report lists.
    ''' </summary>
    Public Sub AddShop(ByVal cnn As MySqlConnection, ByVal id As Integer, ByVal order As Integer, Optional ByVal isShop As Integer = 1, Optional ByVal deleted As Integer = 0, Optional ByVal showInReport As Integer = 1)
        Exec(cnn, "INSERT INTO productlevel VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", id, "S" & id, "Shop " & id, order, isShop, deleted, showInReport)
    End Sub

    Public Sub AddSale(ByVal cnn As MySqlConnection, ByVal id As Integer, ByVal saleDate As Date, ByVal amount As Decimal, Optional ByVal updateDate As Object = Nothing)
        ' A missing update time is stored as NULL through DBNull.Value.
        Exec(cnn, "INSERT INTO summarysalebydate (ProductLevelID, SaleDate, SalePrice, UpdateDate) VALUES (@p0, @p1, @p2, @p3)", id, saleDate, amount, If(updateDate, DBNull.Value))
    End Sub

    Public Sub AddTarget(ByVal cnn As MySqlConnection, ByVal id As Integer, ByVal targetDate As Date, ByVal amount As Decimal)
        ' Each call adds a row, so two targets for one shop and month stay as two rows.
        Exec(cnn, "INSERT INTO producttargetshop VALUES (@p0, @p1, @p2)", id, targetDate, amount)
    End Sub

End Module
