' Declares the syntax a query generator needs from a database dialect: keyword and punctuation
' tokens, plus quoting for table names, column names and literal values, so SQL text can be
' assembled without fixing one database's syntax.
Namespace Interfaces
Public Interface IQueryBuilder
    Function GetTokenSelect() As String
    Function GetTokenFrom() As String
    Function GetTokenWhere() As String
    Function GetTokenDelete() As String
    Function GetTokenInsert() As String
    Function GetTokenValues() As String
    Function GetTokenUpdate() As String
    Function GetTokenSet() As String
    Function GetTokenNull() As String

    Function GetTokenDot() As String
    Function GetTokenComma() As String
    Function GetTokenSemicolon() As String

    Function GetTokenEqual() As String
    Function GetTokenBracketOpen() As String
    Function GetTokenBracketClose() As String

    Function GetFormatColumnName(ColumnName As String) As String
    ''' <summary>
    ''' Takes the column's declared type separately from the value, so an implementation can choose
    ''' the literal form by type.
    ''' </summary>
    Function GetFormatColumnValue(ColumnType As Type, ColumnValue As Object) As String
    Function GetFormatTableName(TableName As String) As String
End Interface
End Namespace
