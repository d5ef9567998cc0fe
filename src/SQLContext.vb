Imports System.Data.SQLite

''' <summary>
''' Holds one SQLite connection for the database that its connection string names.
''' </summary>
Public Class SQLContext
    ReadOnly Connection As SQLiteConnection

    Public Sub New(ConnectionString As String)
        Connection = New SQLiteConnection(ConnectionString)
    End Sub

    ''' <summary>
    ''' Opens the connection when it is not open and returns it. The shortcuts leave it open, so an
    ''' in-memory database keeps its data from one shortcut to the next.
    ''' </summary>
    Public Function OpenConnection() As IDbConnection
        If Connection.State <> ConnectionState.Open Then Connection.Open()
        Return Connection
    End Function
End Class
