Imports AlleVex.MicroORM
Imports AlleVex.MicroORM.Extensions
Imports AlleVex.MicroORM.Providers

' Writes a few tasks through the plain and the parameterised shortcuts and SQLiteQueryWriter, then
' reads them back through SQLiteQueryReader and prints them.
' Usage: dotnet run --project example -- [database file]
Module Program
    Sub Main(Args As String())
        ' With no argument the database is in memory, and it lasts only while the context's
        ' connection stays open, so all the steps below share that one connection.
        Dim Context As New SQLContext("Data Source=" & If(Args.Length > 0, Args(0), ":memory:"))
        Context.ExecNonQuery("create table if not exists Task (Name text, Due text, Done integer)")
        ' The three values fill @name, @due and @done by position. Done is stored as 1 or 0 in the
        ' integer column.
        SQLContextExtensions.ExecNonQuery(Context, "insert into Task values (@name, @due, @done)", "Write the README", "2026-12-01 09:00:00", 1)
        SQLContextExtensions.ExecNonQuery(Context, "insert into Task values (@name, @due, @done)", "Run the tests", "2026-12-02 10:30:00", 0)

        Dim W As New SQLiteQueryWriter
        ' Each literal is formed from its column type and its property type, so the DateTime
        ' becomes quoted text and False becomes 0.
        Dim Literals = {W.GetColumnValue("Ship it", GetType(String), GetType(String)),
                        W.GetColumnValue(New DateTime(2026, 12, 15, 17, 0, 0), GetType(String), GetType(DateTime)),
                        W.GetColumnValue(False, GetType(Integer), GetType(Boolean))}
        Context.ExecNonQuery(W.GetTokenInsert() & W.GetTableName("Task") & W.GetTokenValues() &
                             W.GetTokenBracketOpen() & String.Join(W.GetTokenComma(), Literals) & W.GetTokenBracketClose())

        Dim Q As New SQLiteQueryReader
        Using R = Context.ExecReader("select Name, Due, Done from Task")
            While R.Read()
                ' The stored column type lets the reader choose the conversion. Here the text of
                ' Due is parsed back into a DateTime.
                Dim Due As DateTime = Q.GetPropertyValue(R.GetValue(1), R.GetFieldType(1), GetType(DateTime))
                Dim Done As Boolean = Q.GetPropertyValue(R.GetValue(2), R.GetFieldType(2), GetType(Boolean))
                Console.WriteLine($"{R.GetString(0)} | due {Due:yyyy-MM-dd HH:mm} | done: {Done}")
            End While
        End Using
    End Sub
End Module
