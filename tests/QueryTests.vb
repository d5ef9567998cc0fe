Imports System.Globalization
Imports AlleVex.MicroORM
Imports AlleVex.MicroORM.Exceptions
Imports AlleVex.MicroORM.Extensions
Imports AlleVex.MicroORM.Providers
Imports Xunit

' The prepared commands are shared by every context, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' These tests check that the builder and writer literals run in an in-memory SQLite table, and
''' that the reader turns the stored values back into the expected property values.
''' </summary>
Public Class QueryTests
    ''' <summary>
    ''' This is the Unix epoch in UTC. A DateTime written to an integer column counts its seconds
    ''' from here.
    ''' </summary>
    Shared ReadOnly Origin As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    <Fact>
    Public Sub BuilderAssemblesAStatementThatRuns()
        Dim B As New SQLiteQueryBuilder
        Dim Context As New SQLContext("Data Source=:memory:")
        ' Order is a keyword, so the create statement brackets it. The later statements name the
        ' table through GetFormatTableName.
        Context.ExecNonQuery("create table [Order] (Name text, Price real, Qty integer, Made text)")
        ' The apostrophe in it's checks that the text literal is quoted so that it stays one
        ' value. Literals(2) is reused later as the right-hand side of the where clause.
        Dim Literals = {B.GetFormatColumnValue(GetType(String), "it's"), B.GetFormatColumnValue(GetType(Double), 2.5),
                        B.GetFormatColumnValue(GetType(Integer), 3), B.GetFormatColumnValue(GetType(DateTime), New DateTime(2024, 5, 6, 7, 8, 9))}
        Assert.Equal(1, Context.ExecNonQuery(B.GetTokenInsert() & B.GetFormatTableName("Order") & B.GetTokenValues() &
                                             B.GetTokenBracketOpen() & String.Join(B.GetTokenComma(), Literals) & B.GetTokenBracketClose()))

        Using R = Context.ExecReader(B.GetTokenSelect() & "*" & B.GetTokenFrom() & B.GetFormatTableName("Order") &
                                     B.GetTokenWhere() & B.GetFormatColumnName("Qty") & B.GetTokenEqual() & Literals(2))
            Assert.True(R.Read())
            ' SQLite hands back the integer as Int64 (3L), the real as Double, and the DateTime as
            ' the text it was written as.
            Assert.Equal(New Object() {"it's", 2.5, 3L, "2024-05-06 07:08:09"}, Enumerable.Range(0, 4).Select(Function(i) R.GetValue(i)))
        End Using
    End Sub

    <Fact>
    Public Sub WriterWritesARowThatRuns()
        Dim W As New SQLiteQueryWriter
        Dim Context As New SQLContext("Data Source=:memory:")
        Context.ExecNonQuery("create table t (Name text, Made text, Stamp integer, Done integer)")
        ' Origin.AddDays(1) written to an Int64 column should become 86400, which is one day of
        ' seconds. True written to an integer column should become 1.
        Dim Literals = {W.GetColumnValue("it's", GetType(String), GetType(String)),
                        W.GetColumnValue(New DateTime(2024, 5, 6, 7, 8, 9), GetType(String), GetType(DateTime)),
                        W.GetColumnValue(Origin.AddDays(1), GetType(Int64), GetType(DateTime)),
                        W.GetColumnValue(True, GetType(Integer), GetType(Boolean))}
        Assert.Equal(1, Context.ExecNonQuery(W.GetTokenInsert() & W.GetTableName("t") & W.GetTokenValues() &
                                             W.GetTokenBracketOpen() & String.Join(W.GetTokenComma(), Literals) & W.GetTokenBracketClose()))

        ' Selecting Name and then * gives five columns, so the first two are both it's.
        Using R = Context.ExecReader(W.GetTokenSelect() & W.GetColumnName("Name") & W.GetTokenComma() & "*" & W.GetTokenFrom() & W.GetTableName("t"))
            Assert.True(R.Read())
            Assert.Equal(New Object() {"it's", "it's", "2024-05-06 07:08:09", 86400L, 1L}, Enumerable.Range(0, 5).Select(Function(i) R.GetValue(i)))
        End Using
    End Sub

    <Fact>
    Public Sub ReaderTurnsStoredValuesIntoPropertyValues()
        Dim Context As New SQLContext("Data Source=:memory:")
        Context.ExecNonQuery("create table t (Made text, Stamp integer, Done integer, Name text)")
        ' The four values fill @made, @stamp, @done and @name in that order.
        SQLContextExtensions.ExecNonQuery(Context, "insert into t values (@made, @stamp, @done, @name)", "2024-05-06 07:08:09", 86400, 1, "a")

        Dim Q As New SQLiteQueryReader
        Dim PropertyTypes = {GetType(DateTime), GetType(DateTime), GetType(Boolean), GetType(String)}
        Using R = Context.ExecReader("select * from t")
            Assert.True(R.Read())
            ' Stamp 86400 is read as the epoch plus one day, expressed in local time. Done 1 is
            ' read as True, and the text Made is parsed back into a DateTime.
            Assert.Equal(New Object() {New DateTime(2024, 5, 6, 7, 8, 9), Origin.ToLocalTime().AddSeconds(86400), True, "a"},
                         Enumerable.Range(0, 4).Select(Function(i) Q.GetPropertyValue(R.GetValue(i), R.GetFieldType(i), PropertyTypes(i))))
        End Using
    End Sub

    <Fact>
    Public Sub LiteralsKeepADotAndAColonUnderAFinnishCulture()
        Dim Saved = CultureInfo.CurrentCulture
        ' Finnish culture uses a decimal comma, so a literal built from current-culture formatting
        ' would not match the dot and colon expected here.
        CultureInfo.CurrentCulture = New CultureInfo("fi-FI")
        Try
            Assert.Equal("1234.5", New SQLiteQueryBuilder().GetFormatColumnValue(GetType(Double), 1234.5))
            ' 0.00001 is expected in plain digits, not in exponent form.
            Assert.Equal("0.00001", New SQLiteQueryWriter().GetColumnValue(0.00001, GetType(Double), GetType(Double)))
            Assert.Equal("'2024-05-06 07:08:09'", New SQLiteQueryBuilder().GetFormatColumnValue(GetType(DateTime), New DateTime(2024, 5, 6, 7, 8, 9)))
            Assert.Equal("'2024-05-06 07:08:09'", New SQLiteQueryWriter().GetColumnValue(New DateTime(2024, 5, 6, 7, 8, 9), GetType(String), GetType(DateTime)))
        Finally
            ' The culture is restored even when an assertion fails, so later tests see the
            ' original culture.
            CultureInfo.CurrentCulture = Saved
        End Try
    End Sub

    <Fact>
    Public Sub DateTimesRoundTripAsTextAndAsUnixSeconds()
        Dim W As New SQLiteQueryWriter, Q As New SQLiteQueryReader
        ' The 500 milliseconds are dropped, because the text form keeps whole seconds only.
        Assert.Equal("'2024-05-06 07:08:09'", W.GetColumnValue(New DateTime(2024, 5, 6, 7, 8, 9, 500), GetType(String), GetType(DateTime)))
        Assert.Equal(New DateTime(2024, 5, 6, 7, 8, 9), Q.GetPropertyValue("2024-05-06 07:08:09", GetType(String), GetType(DateTime)))

        ' A local time is written as seconds since the UTC origin and read back as the same local time.
        Dim Local = Origin.ToLocalTime().AddSeconds(86400.7)
        ' The local time is converted back to UTC, so the offset cancels. 86400.7 seconds becomes
        ' 86400, with the fraction cut off rather than rounded up.
        Assert.Equal("86400", W.GetColumnValue(Local, GetType(Int64), GetType(DateTime)))
        Assert.Equal(Origin.ToLocalTime().AddSeconds(86400), Q.GetPropertyValue(86400L, GetType(Int64), GetType(DateTime)))
    End Sub

    <Fact>
    Public Sub BooleansAreStoredAsOneAndZero()
        Dim W As New SQLiteQueryWriter, Q As New SQLiteQueryReader
        Assert.Equal("1", W.GetColumnValue(True, GetType(Integer), GetType(Boolean)))
        Assert.Equal("0", W.GetColumnValue(False, GetType(Int64), GetType(Boolean)))
        Assert.Equal(True, Q.GetPropertyValue(1L, GetType(Int64), GetType(Boolean)))
        ' Only 1 counts as True. A stored 2 is read as False.
        Assert.Equal(False, Q.GetPropertyValue(2, GetType(Integer), GetType(Boolean)))
    End Sub

    <Fact>
    Public Sub TypesWithoutALiteralThrow()
        Assert.Throws(Of ColumnNotSerializableException)(Function() New SQLiteQueryBuilder().GetFormatColumnValue(GetType(Boolean), True))
        Assert.Throws(Of ColumnNotSerializableException)(Function() New SQLiteQueryWriter().GetColumnValue(Guid.Empty, GetType(String), GetType(Guid)))
        ' A DateTime has a literal for a text column and for an Int64 column, but not for a 32-bit
        ' Integer column.
        Assert.Throws(Of ColumnNotSerializableException)(Function() New SQLiteQueryWriter().GetColumnValue(Date.Now, GetType(Integer), GetType(DateTime)))
    End Sub
End Class
