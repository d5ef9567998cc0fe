Imports System
Imports System.Data
Imports System.Data.SQLite

Namespace Extensions
Public Module SQLExtensions

    ''' <summary>
    ''' Esegue un comando di selezione e restituisce un lettore dei risultati.
    ''' </summary>
    ''' <param name="SqlText">Stringa SQL da eseguire.</param> 
    ''' <returns>Lettore dei dati selezionati.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecReader(Context As SQLContext, SqlText As String) As IDataReader
        ' The connection from OpenConnection is neither closed nor disposed here; only the command
        ' is.
        Return Context.OpenConnection().ExecReader(SqlText)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecReader(Connection As IDbConnection, SqlText As String) As IDataReader
        Using cmd As IDbCommand = Connection.CreateCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = SqlText
            ' The caller owns the returned reader and should dispose it.
            Return cmd.ExecuteReader
        End Using
    End Function


    ''' <summary>
    ''' Esegue un comando che non restituisce nulla.
    ''' </summary>
    ''' <param name="SqlText">Stringa SQL da eseguire.</param> 
    ''' <returns>Numero di righe coinvolte.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecNonQuery(Context As SQLContext, SqlText As String) As Integer
        ' As with ExecReader, the opened connection is left open.
        Return Context.OpenConnection().ExecNonQuery(SqlText)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecNonQuery(Connection As IDbConnection, SqlText As String) As Integer
        Using cmd As IDbCommand = Connection.CreateCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = SqlText
            ' The count covers rows changed by insert, update or delete statements.
            Return cmd.ExecuteNonQuery
        End Using
    End Function


    ''' <summary>
    ''' Esegue un comando di selezione e scarica il valore scalare.
    ''' </summary>
    ''' <param name="SqlText">Stringa SQL da eseguire.</param> 
    ''' <returns>Contenuto della cella di posizione 0,0</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecScalar(Context As SQLContext, SqlText As String) As Object
        Return Context.OpenConnection().ExecScalar(SqlText)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecScalar(Connection As IDbConnection, SqlText As String) As Object
        Using cmd As IDbCommand = Connection.CreateCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = SqlText
            ' Only the first column of the first row is read. No rows gives Nothing, and a NULL
            ' cell gives DBNull.Value.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Esegue un comando di selezione e scarica il valore scalare.
    ''' </summary>
    ''' <param name="SqlText">Stringa SQL da eseguire.</param> 
    ''' <returns>Contenuto della cella di posizione 0,0</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecScalar(Of TResult)(Context As SQLContext, SqlText As String) As TResult
        Return Context.OpenConnection().ExecScalar(Of TResult)(SqlText)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ExecScalar(Of TResult)(Connection As IDbConnection, SqlText As String) As TResult
        Using cmd As IDbCommand = Connection.CreateCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = SqlText
            ' No rows converts Nothing to the default of TResult, e.g. 0 for Integer, so an empty
            ' result and a real 0 look the same.
            Return CType(cmd.ExecuteScalar(), TResult)
        End Using
    End Function

End Module
End Namespace
