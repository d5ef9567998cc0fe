Imports System.Text.RegularExpressions

''' <summary>
''' A query with values is prepared once for each connection and text and kept; later calls only
''' replace its parameter values. A query without values gets a new command each time, which the
''' caller disposes.
''' </summary>
Public Class PreparedCommandCache
    ReadOnly Commands As New Dictionary(Of (IDbConnection, String), IDbCommand)

    Public Function Prepare(SqlText As String, Connection As IDbConnection, Values() As Object) As IDbCommand
        Dim Command As IDbCommand = Nothing
        If Values.Length = 0 OrElse Not Commands.TryGetValue((Connection, SqlText), Command) Then
            Command = Connection.CreateCommand()
            Command.CommandText = SqlText
            If Values.Length = 0 Then Return Command

            ' One named parameter for each distinct @name, in order of first appearance.
            For Each Name In Regex.Matches(SqlText, "@\w+").Select(Function(m) m.Value).Distinct()
                Dim Parameter As IDbDataParameter = Command.CreateParameter()
                Parameter.ParameterName = Name
                Command.Parameters.Add(Parameter)
            Next
            Command.Prepare()
            Commands.Add((Connection, SqlText), Command)
        End If

        For i = 0 To Values.Length - 1
            CType(Command.Parameters(i), IDataParameter).Value = Values(i)
        Next
        Return Command
    End Function
End Class
