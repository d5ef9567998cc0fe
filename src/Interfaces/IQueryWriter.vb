Namespace Interfaces
''' <summary>
''' Keywords, punctuation, names and literals from which a statement is written, with each literal
''' formed from its column type and its property type.
''' </summary>
Public Interface IQueryWriter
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

    Function GetTableName(TableName As String) As String
    Function GetColumnName(ColumnName As String) As String
    Function GetColumnValue(ColumnValue As Object, ColumnType As Type, PropertyType As Type) As String
End Interface
End Namespace
