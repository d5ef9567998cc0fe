' Supplies SQLite syntax for the query-building contract: fixed keyword strings, square-bracket
' quoting of identifiers, and conversion of values into SQL literals. Callers join the returned
' pieces directly, so keyword tokens carry their own surrounding spaces and punctuation does not.
' The literal form of a value depends on the declared column type, and unlisted types raise an
' exception.
Imports AlleVex.MicroORM.Interfaces
Imports AlleVex.MicroORM.Exceptions

Public Class SQLiteQueryBuilder
    Implements IQueryBuilder

    ''' <summary>
    ''' Each keyword is padded with spaces on both sides, so plain concatenation such as select +
    ''' column + from + table never runs two words together; SQLite ignores the extra spaces.
    ''' </summary>
    Const TOKEN_SELECT = " select "
    Const TOKEN_FROM = " from "
    Const TOKEN_WHERE = " where "
    Const TOKEN_DELETE = " delete "
    Const TOKEN_INSERT = " insert into "
    Const TOKEN_UPDATE = " update "
    Const TOKEN_SET = " set "
    Const TOKEN_VALUES = " values "
    Const TOKEN_NULL = " null "
    Const TOKEN_EQUAL = " = "
    Const TOKEN_BRACKET_OPEN = " ( "
    Const TOKEN_BRACKET_CLOSE = " ) "

    ''' <summary>
    ''' Punctuation is unpadded, which keeps qualified names like [t].[c] and comma-separated lists
    ''' compact.
    ''' </summary>
    Const TOKEN_DOT = "."
    Const TOKEN_COMMA = ","
    Const TOKEN_SEMICOLON = ";"

    Public Function GetTokenSemicolon() As String Implements IQueryBuilder.GetTokenSemicolon
        Return TOKEN_SEMICOLON
    End Function

    Public Function GetTokenDot() As String Implements IQueryBuilder.GetTokenDot
        Return TOKEN_DOT
    End Function

    Public Function GetTokenComma() As String Implements IQueryBuilder.GetTokenComma
        Return TOKEN_COMMA
    End Function

    Public Function GetTokenSelect() As String Implements IQueryBuilder.GetTokenSelect
        Return TOKEN_SELECT
    End Function

    Public Function GetTokenFrom() As String Implements IQueryBuilder.GetTokenFrom
        Return TOKEN_FROM
    End Function

    Public Function GetTokenWhere() As String Implements IQueryBuilder.GetTokenWhere
        Return TOKEN_WHERE
    End Function

    Public Function GetTokenDelete() As String Implements IQueryBuilder.GetTokenDelete
        Return TOKEN_DELETE
    End Function

    Public Function GetTokenInsert() As String Implements IQueryBuilder.GetTokenInsert
        Return TOKEN_INSERT
    End Function

    Public Function GetTokenUpdate() As String Implements IQueryBuilder.GetTokenUpdate
        Return TOKEN_UPDATE
    End Function

    Public Function GetTokenSet() As String Implements IQueryBuilder.GetTokenSet
        Return TOKEN_SET
    End Function

    Public Function GetTokenValues() As String Implements IQueryBuilder.GetTokenValues
        Return TOKEN_VALUES
    End Function

    Public Function GetTokenNull() As String Implements IQueryBuilder.GetTokenNull
        Return TOKEN_NULL
    End Function

    Public Function GetTokenEqual() As String Implements IQueryBuilder.GetTokenEqual
        Return TOKEN_EQUAL
    End Function

    Public Function GetTokenBracketOpen() As String Implements IQueryBuilder.GetTokenBracketOpen
        Return TOKEN_BRACKET_OPEN
    End Function

    Public Function GetTokenBracketClose() As String Implements IQueryBuilder.GetTokenBracketClose
        Return TOKEN_BRACKET_CLOSE
    End Function


    ''' <summary>
    ''' Square brackets make SQLite read the text as an identifier even when it contains spaces or
    ''' matches a keyword.
    ''' </summary>
    Public Function GetFormatTableName(TableName As String) As String Implements IQueryBuilder.GetFormatTableName
        Return $"[{TableName}]"
    End Function

    Public Function GetFormatColumnName(ColumnName As String) As String Implements IQueryBuilder.GetFormatColumnName
        Return $"[{ColumnName}]"
    End Function

    ''' <summary>
    ''' Compares against the exact Type object, so a Nullable or any type not listed here reaches
    ''' Case Else and throws ColumnNotSerializableException.
    ''' </summary>
    Public Function GetFormatColumnValue(ColumnType As Type, ColumnValue As Object) As String Implements IQueryBuilder.GetFormatColumnValue
        Select Case ColumnType
            ' Single quotes inside the text are doubled, which is the SQL escape for string
            ' literals: O'Brien becomes 'O''Brien'.
            Case GetType(String) : Return $"'{Replace(CType(ColumnValue, String), "'", "''")}'"
            ' Dates become quoted text in a fixed year-month-day, 24-hour layout with the
            ' invariant culture, so the output does not depend on regional settings.
            Case GetType(DateTime) : Return $"'{CType(ColumnValue, DateTime).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)}'"
            ' All three floating types are converted through Decimal and printed with the
            ' invariant culture, so 3.5 is written as 3.5 and never as 3,5.
            Case GetType(Single), GetType(Double), GetType(Decimal) : Return CType(ColumnValue, Decimal).ToString(Globalization.CultureInfo.InvariantCulture)
            Case GetType(Byte), GetType(Short), GetType(Integer), GetType(Long), GetType(SByte), GetType(UInteger), GetType(UShort), GetType(ULong) : Return CType(ColumnValue, String)
            Case Else : Throw New ColumnNotSerializableException
        End Select
    End Function
End Class
