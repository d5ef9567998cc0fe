Imports System.Data.SQLite
Imports AlleVex.MicroORM
Imports AlleVex.MicroORM.Extensions
Imports Xunit

Public Class SQLTests
    <Fact>
    Public Sub PlainShortcutsRunOnAContext()
        Dim Context As New SQLContext("Data Source=:memory:")
        ' A create statement changes no rows, so the count is 0.
        Assert.Equal(0, Context.ExecNonQuery("create table t (Id integer, Name text)"))
        SQLContextExtensions.ExecNonQuery(Context, "insert into t values (@id, @name)", 1, "a")
        SQLContextExtensions.ExecNonQuery(Context, "insert into t values (@id, @name)", 2, "b")

        ' The update touches both rows and returns 2. It also uppercases a and b, which is why A,B
        ' is expected next.
        Assert.Equal(2, Context.ExecNonQuery("update t set Name = upper(Name)"))
        ' SQLite returns count(*) as Int64, which is why 2L is compared.
        Assert.Equal(2L, Context.ExecScalar("select count(*) from t"))
        Assert.Equal("A,B", Context.ExecScalar(Of String)("select group_concat(Name) from t order by Id"))
        Using R = Context.ExecReader("select Id from t order by Id")
            Assert.True(R.Read() AndAlso R.GetInt64(0) = 1 AndAlso R.Read() AndAlso R.GetInt64(0) = 2)
            Assert.False(R.Read())
        End Using
    End Sub

    <Fact>
    Public Sub PlainShortcutsRunOnAnOpenConnection()
        ' The connection is opened by hand here. These shortcuts run on the connection they are
        ' given, and Using disposes it at the end.
        Using Connection As New SQLiteConnection("Data Source=:memory:")
            Connection.Open()
            Connection.ExecNonQuery("create table t (Id integer)")
            SQLContextExtensions.ExecNonQuery(Connection, "insert into t values (@id)", 7)

            Assert.Equal(1, Connection.ExecNonQuery("update t set Id = Id * 2"))
            Assert.Equal(14L, Connection.ExecScalar("select Id from t"))
            ' The typed scalar converts the stored Int64 14 into an Integer.
            Assert.Equal(14, Connection.ExecScalar(Of Integer)("select Id from t"))
            Using R = Connection.ExecReader("select Id from t")
                Assert.True(R.Read() AndAlso R.GetInt64(0) = 14)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ParameterisedShortcutsPassValuesInOrder()
        Dim Context As New SQLContext("Data Source=:memory:")
        Context.ExecNonQuery("create table t (Id integer, Name text)")
        ' One row is inserted. 5 fills @id and it's fills @name.
        Assert.Equal(1, SQLContextExtensions.ExecNonQuery(Context, "insert into t values (@id, @name)", 5, "it's"))

        Assert.Equal("it's", SQLContextExtensions.ExecScalar(Of String)(Context, "select Name from t where Id = @id", 5))
        Assert.Equal(5L, SQLContextExtensions.ExecScalar(Context, "select Id from t where Name = @name", "it's"))
        ' The cache makes one parameter for each distinct name, so the single value 5 fills both
        ' uses of @id.
        Using R = SQLContextExtensions.ExecReader(Context, "select Name from t where Id = @id or Name = @id", 5)
            Assert.True(R.Read() AndAlso R.GetString(0) = "it's")
        End Using
    End Sub

    <Fact>
    Public Sub ContextOpensTheDatabaseItsConnectionStringNames()
        ' GetTempFileName creates an empty file, and SQLite opens a zero-length file as an empty
        ' database.
        Dim File = IO.Path.GetTempFileName()
        Try
            Dim Context As New SQLContext("Data Source=" & File)
            Context.ExecNonQuery("create table t (Id integer)")
            SQLContextExtensions.ExecNonQuery(Context, "insert into t values (@id)", 3)
            ' The context otherwise leaves its connection open, so it is closed here before a
            ' second connection reads the file and before the file is deleted.
            Context.OpenConnection().Close()

            Using Other As New SQLiteConnection("Data Source=" & File)
                Other.Open()
                Assert.Equal(3L, Other.ExecScalar("select Id from t"))
            End Using
        Finally
            IO.File.Delete(File)
        End Try
    End Sub

    <Fact>
    Public Sub ValuesReuseOnePreparedCommandForEachTextAndConnection()
        Dim Connection = New SQLContext("Data Source=:memory:").OpenConnection()
        ' Parameters are @a then @b, in order of first appearance, so {1, 2} gives 1 + 2 * 1 = 3.
        Dim First = SQLContextOptions.PreparedCommand.Prepare("select @a + @b * @a", Connection, New Object() {1, 2})
        Assert.Equal(3L, First.ExecuteScalar())
        Dim Again = SQLContextOptions.PreparedCommand.Prepare("select @a + @b * @a", Connection, New Object() {10, 20})
        ' The same connection and text return the cached command, with only its values replaced.
        ' {10, 20} then gives 10 + 20 * 10 = 210.
        Assert.Same(First, Again)
        Assert.Equal(210L, Again.ExecuteScalar())

        Assert.NotSame(First, SQLContextOptions.PreparedCommand.Prepare("select @a + @b", Connection, New Object() {1, 2}))
        ' A query without values is never cached, so each call creates a new command.
        Assert.NotSame(SQLContextOptions.PreparedCommand.Prepare("select 1", Connection, New Object() {}),
                       SQLContextOptions.PreparedCommand.Prepare("select 1", Connection, New Object() {}))
        ' The fresh in-memory database has no tables, so sqlite_master is empty and the count is
        ' 0.
        Assert.Equal(0L, SQLContextExtensions.ExecScalar(Connection, "select count(*) from sqlite_master"))
    End Sub

    <Fact>
    Public Sub TypedScalarOfNoRowGivesTheDefault()
        Dim Context As New SQLContext("Data Source=:memory:")
        Context.ExecNonQuery("create table t (Id integer)")
        ' The select returns no row, and the typed scalar gives the Integer default of 0.
        Assert.Equal(0, Context.ExecScalar(Of Integer)("select Id from t"))
        Assert.Equal(0, SQLContextExtensions.ExecScalar(Of Integer)(Context, "select Id from t where Id = @id", 1))
    End Sub
End Class
