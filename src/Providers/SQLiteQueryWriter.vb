' Renders SQL fragments for SQLite. The token getters return fixed keywords and punctuation for
' callers to concatenate, and table and column names are bracket-quoted. GetColumnValue turns a
' property value into a literal, writing DateTime and Boolean in the same column forms that
' SQLiteQueryReader reads back. Property types it cannot render raise
' ColumnNotSerializableException.
Imports AlleVex.MicroORM.Interfaces
Imports AlleVex.MicroORM.Exceptions
Imports System.Globalization

Namespace Providers
Public Class SQLiteQueryWriter
    Implements IQueryWriter

    ''' <summary>
    ''' Keywords carry a space on each side so fragments joined back to back never run together;
    ''' dot, comma and semicolon are bare because they sit directly against names.
    ''' </summary>
    Const TOKEN_SELECT As String = " select "
    Const TOKEN_FROM As String = " from "
    Const TOKEN_WHERE As String = " where "
    Const TOKEN_DELETE As String = " delete "
    Const TOKEN_INSERT As String = " insert into "
    Const TOKEN_UPDATE As String = " update "
    Const TOKEN_SET As String = " set "
    Const TOKEN_VALUES As String = " values "
    Const TOKEN_NULL As String = " null "
    Const TOKEN_EQUAL As String = " = "
    Const TOKEN_BRACKET_OPEN As String = " ( "
    Const TOKEN_BRACKET_CLOSE As String = " ) "
    Const TOKEN_DOT As String = "."
    Const TOKEN_COMMA As String = ","
    Const TOKEN_SEMICOLON As String = ";"

    Public Function GetTokenSemicolon() As String Implements IQueryWriter.GetTokenSemicolon
        Return TOKEN_SEMICOLON
    End Function

    Public Function GetTokenDot() As String Implements IQueryWriter.GetTokenDot
        Return TOKEN_DOT
    End Function

    Public Function GetTokenComma() As String Implements IQueryWriter.GetTokenComma
        Return TOKEN_COMMA
    End Function

    Public Function GetTokenSelect() As String Implements IQueryWriter.GetTokenSelect
        Return TOKEN_SELECT
    End Function

    Public Function GetTokenFrom() As String Implements IQueryWriter.GetTokenFrom
        Return TOKEN_FROM
    End Function

    Public Function GetTokenWhere() As String Implements IQueryWriter.GetTokenWhere
        Return TOKEN_WHERE
    End Function

    Public Function GetTokenDelete() As String Implements IQueryWriter.GetTokenDelete
        Return TOKEN_DELETE
    End Function

    Public Function GetTokenInsert() As String Implements IQueryWriter.GetTokenInsert
        Return TOKEN_INSERT
    End Function

    Public Function GetTokenUpdate() As String Implements IQueryWriter.GetTokenUpdate
        Return TOKEN_UPDATE
    End Function

    Public Function GetTokenSet() As String Implements IQueryWriter.GetTokenSet
        Return TOKEN_SET
    End Function

    Public Function GetTokenValues() As String Implements IQueryWriter.GetTokenValues
        Return TOKEN_VALUES
    End Function

    Public Function GetTokenNull() As String Implements IQueryWriter.GetTokenNull
        Return TOKEN_NULL
    End Function

    Public Function GetTokenEqual() As String Implements IQueryWriter.GetTokenEqual
        Return TOKEN_EQUAL
    End Function

    Public Function GetTokenBracketOpen() As String Implements IQueryWriter.GetTokenBracketOpen
        Return TOKEN_BRACKET_OPEN
    End Function

    Public Function GetTokenBracketClose() As String Implements IQueryWriter.GetTokenBracketClose
        Return TOKEN_BRACKET_CLOSE
    End Function

    Public Function GetTableName(TableName As String) As String Implements IQueryWriter.GetTableName
        ' Square brackets let SQLite accept table names that contain spaces or match keywords.
        Return String.Format("[{0}]", TableName)
    End Function

    Public Function GetColumnName(ColumnName As String) As String Implements IQueryWriter.GetColumnName
        ' Uses the same bracket quoting as table names, so a qualified name reads [t].[c] once
        ' joined with the dot token.
        Return String.Format("[{0}]", ColumnName)
    End Function

    Public Function GetColumnValue(ColumnValue As Object, ColumnType As Type, PropertyType As Type) As String Implements IQueryWriter.GetColumnValue
        ' DateTime as String transformation 
        If PropertyType Is GetType(DateTime) AndAlso ColumnType Is GetType(String) Then
            ' Uses the same pattern SQLiteQueryReader parses, so the text round-trips; fractional
            ' seconds are dropped.
            Return String.Format("'{0}'", CDate(ColumnValue).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
        End If

        ' DateTime as Integer transformation 
        If PropertyType Is GetType(DateTime) AndAlso ColumnType Is GetType(Int64) Then
            Dim origin As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
            ' Seconds since 1970-01-01 UTC. For example, 1970-01-02 00:00:00 UTC gives 86400; a
            ' local or unspecified time is taken as local and converted to UTC first.
            ' Truncation drops the fraction toward zero.
            Dim DiffSeconds As Double = (CDate(ColumnValue).ToUniversalTime() - origin).TotalSeconds
            Return Math.Truncate(DiffSeconds).ToString()
        End If

        ' Boolean as Integer transformation 
        If PropertyType Is GetType(Boolean) AndAlso ColumnType Is GetType(Integer) Then
            ' Only Integer columns match here; a Boolean bound to an Int64 column reaches the
            ' Select's Boolean case, which writes the same 1 or 0.
            Return If(CBool(ColumnValue), "1", "0")
        End If

        ' From here the property type alone picks the literal form, whatever the column type.
        Select Case PropertyType
            Case GetType(String)
                ' Embedded single quotes are doubled, so it's becomes 'it''s' and the literal is
                ' not ended early.
                Return String.Format("'{0}'", Replace(CStr(ColumnValue), "'", "''"))
            Case GetType(Single), GetType(Double), GetType(Decimal)
                ' Going through Decimal with the invariant culture writes a dot separator, so 1.5
                ' is written as 1.5 in any locale; a Single or Double beyond Decimal's range, such
                ' as 1E30, throws OverflowException.
                Return CDec(ColumnValue).ToString(CultureInfo.InvariantCulture)
            Case GetType(Byte), GetType(Int16), GetType(Int32), GetType(Int64), GetType(SByte), GetType(UInt32), GetType(UInt16), GetType(UInt64)
                ' Integers need no quoting, so their plain text is the literal.
                Return ColumnValue.ToString()
            Case GetType(Boolean)
                Return If(CBool(ColumnValue), "1", "0")
        End Select

        ' Reached by any unlisted property type, including a DateTime bound to a column that is
        ' neither String nor Int64.
        Throw New ColumnNotSerializableException()
    End Function
End Class
End Namespace
