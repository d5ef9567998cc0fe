Namespace Extensions

    ''' <summary>
    ''' Each shortcut comes in two forms: one takes an SQLContext and one takes an already open
    ''' connection. The context forms only delegate to the connection forms.
    ''' </summary>
    Public Module SQLContextExtensions

        ' ================== Query Functions ==================

        ''' <summary>
        ''' Execute select query and return IDataReader.
        ''' </summary>
        ''' <param name="Context">Current context instance.</param>
        ''' <param name="SqlText">Sql-expression: SELECT TOP(@count) Name, Color FROM Products WHERE Id == @id</param>
        ''' <param name="Values">Parameter values: Context.ExecuteReader("SELECT * FROM TABLE WHERE Id == @id", ID) </param>
        ''' <remarks>Basic shortcut for using connection.</remarks>
        Function ExecReader(Context As SQLContext, SqlText As String, ParamArray Values() As Object) As IDataReader
            ' The connection obtained here is not closed by this method; the returned reader still
            ' needs it.
            Return ExecReader(Context.OpenConnection, SqlText, Values)
        End Function

        ''' <summary>
        ''' Execute query and returns the number of affected rows.
        ''' </summary>
        Function ExecNonQuery(Context As SQLContext, SqlText As String, ParamArray Values() As Object) As Integer
            Return ExecNonQuery(Context.OpenConnection, SqlText, Values)
        End Function

        ''' <summary>
        ''' Execute query and returns the first column of the first row.
        ''' </summary>
        Function ExecScalar(Context As SQLContext, SqlText As String, ParamArray Values() As Object) As Object
            Return ExecScalar(Context.OpenConnection, SqlText, Values)
        End Function

        ''' <summary>
        ''' Execute query and returns the first column of the first row.
        ''' </summary>
        Function ExecScalar(Of TResult)(Context As SQLContext, SqlText As String, ParamArray Values() As Object) As TResult
            Return ExecScalar(Of TResult)(Context.OpenConnection, SqlText, Values)
        End Function

        ''' <summary>
        ''' Execute select query and return IDataReader.
        ''' </summary>
        ''' <param name="Connection">Connection instance.</param>
        ''' <param name="SqlText">Sql-expression: SELECT TOP(@count) Name, Color FROM Products WHERE Id == @id</param>
        ''' <param name="Values">Parameter values: Context.ExecuteReader("SELECT * FROM TABLE WHERE Id == @id", ID) </param>
        ''' <remarks>Basic shortcut for using connection.</remarks>
        Function ExecReader(Connection As IDbConnection, SqlText As String, ParamArray Values() As Object) As IDataReader
            ' Values are passed in order to the prepared command. An empty Values array means the
            ' query has no parameters.
            Dim Command As IDbCommand = SQLContextOptions.PreparedCommand.Prepare(SqlText, Connection, Values)
            Dim Reader As IDataReader = Command.ExecuteReader
            ' The command is disposed only when no values were given. With parameters the command
            ' is left undisposed, and the reader is returned either way.
            If Values.Length = 0 Then Command.Dispose()
            Return Reader
        End Function

        ''' <summary>
        ''' Execute query and returns the number of affected rows.
        ''' </summary>
        Function ExecNonQuery(Connection As IDbConnection, SqlText As String, ParamArray Values() As Object) As Integer
            Dim Command As IDbCommand = SQLContextOptions.PreparedCommand.Prepare(SqlText, Connection, Values)
            Dim Result As Integer = Command.ExecuteNonQuery
            ' Same rule as ExecReader: the command is disposed only for parameterless queries.
            If Values.Length = 0 Then Command.Dispose()
            Return Result
        End Function

        ''' <summary>
        ''' Execute query and returns the first column of the first row.
        ''' </summary>
        Function ExecScalar(Connection As IDbConnection, SqlText As String, ParamArray Values() As Object) As Object
            Dim Command As IDbCommand = SQLContextOptions.PreparedCommand.Prepare(SqlText, Connection, Values)
            Dim Result As Object = Command.ExecuteScalar
            ' The result is read before disposing, so disposal cannot affect the returned value.
            If Values.Length = 0 Then Command.Dispose()
            Return Result
        End Function

        ''' <summary>
        ''' Execute query and returns the first column of the first row.
        ''' </summary>
        Function ExecScalar(Of TResult)(Connection As IDbConnection, SqlText As String, ParamArray Values() As Object) As TResult
            Dim Command As IDbCommand = SQLContextOptions.PreparedCommand.Prepare(SqlText, Connection, Values)
            Dim Result As Object = Command.ExecuteScalar
            If Values.Length = 0 Then Command.Dispose()
            ' No row gives Nothing, which becomes the default of TResult. A DBNull result throws
            ' unless TResult can hold DBNull.
            Return CType(Result, TResult)
        End Function

    End Module

End Namespace
