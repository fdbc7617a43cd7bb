''' <summary>
''' Writes and reads the rows of the tests, on the database and data source the program uses.
''' </summary>
Public Module TestDatabase
    Private Function Command(ByVal sql As String, ByVal values As Object()) As OdbcCommand
        Dim connection As New OdbcConnection("SERVER=localhost;USER=fwbd;PASSWORD=<password>;DSN=FasterWeb" & CInt(TBEnum.user_id) & ";")
        connection.Open()
        Dim cmd As New OdbcCommand(sql, connection)
        For Each value In values
            cmd.Parameters.AddWithValue("p", value)
        Next
        Return cmd
    End Function

    Public Sub Run(ByVal sql As String, ParamArray values As Object())
        Using cmd = Command(sql, values), connection = cmd.Connection
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(ByVal sql As String, ParamArray values As Object()) As Object
        Using cmd = Command(sql, values), connection = cmd.Connection
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Removes every row of a client number from the tables the tests write.
    ''' </summary>
    Public Sub Clear(ByVal klantnummer As Long)
        For Each table In {"klantdossiers", "dossiers", "dossiermappen"}
            Run("DELETE FROM " & table & " WHERE klantnummer = ?", klantnummer)
        Next
        Run("DELETE FROM mutatieklantdossiers WHERE Klantnummer = ?", klantnummer)
    End Sub
End Module
