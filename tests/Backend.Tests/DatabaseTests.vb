<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a fresh db_item table and the db_add and db_put functions from the constructor.
''' The name column is unique, which the UpdateBehavior theory uses to make one row fail.
''' </summary>
Public Class DatabaseTests
    Private ReadOnly db As New Database("Backend")

    Public Sub New()
        db.ExecuteNonQuery(CommandType.Text,
            "drop table if exists db_item; drop function if exists db_add; drop function if exists db_put; create table db_item(id serial primary key, name varchar(20) unique, qty int);" &
            "create function db_add(a int, b int, out total int) as 'select a + b' language sql;" &
            "create function db_put(p_name varchar, p_qty int, out name varchar) as 'insert into db_item(name, qty) values(p_name, p_qty) returning name' language sql;")
    End Sub

    Private Function Names() As String
        ' Names come back sorted and comma-joined, so inserting x1 after dup gives "dup,x1".
        ' Coalesce turns an empty table into "" instead of Nothing.
        Return CStr(db.ExecuteScalar(CommandType.Text, "select coalesce(string_agg(name, ',' order by name), '') from db_item"))
    End Function

    Private Function NewItems(ParamArray itemNames() As String) As DataSet
        ' The "where false" query returns no rows but does return the name and qty columns. Rows
        ' added here are therefore new, and UpdateDataSet sends them to its insert command.
        ' DataAdapter names this first table "Table".
        Dim ds = db.ExecuteDataSet(CommandType.Text, "select name, qty from db_item where false")
        For Each name In itemNames
            ds.Tables(0).Rows.Add(name, 1)
        Next
        Return ds
    End Function

    <Fact>
    Public Sub RunsTextCommandsIntoDataSetsScalarsAndReaders()
        Assert.Equal(2, db.ExecuteNonQuery(CommandType.Text, "insert into db_item(name, qty) values('a', 1), ('b', 5)"))
        ' count(*) comes back as a 64-bit value here, hence 2L.
        Assert.Equal(2L, db.ExecuteScalar(db.GetSqlStringCommand("select count(*) from db_item")))
        Assert.Equal("b", db.ExecuteDataSet(CommandType.Text, "select name from db_item order by name").Tables(0).Rows(1)("name"))
        Using reader = db.ExecuteReader(CommandType.Text, "select qty from db_item order by qty desc")
            Assert.True(reader.Read())
            Assert.Equal(5, reader.GetInt32(0))
        End Using
    End Sub

    <Fact>
    Public Sub LoadDataSetNamesTheResultSetsInOrder()
        Dim ds As New DataSet
        ' Table names are assigned to the result sets in the order they arrive.
        db.LoadDataSet(CommandType.Text, "select 1 as one; select 2 as two", ds, New String() {"First", "Second"})
        Assert.Equal(1, ds.Tables("First").Rows(0)("one"))
        Assert.Equal(2, ds.Tables("Second").Rows(0)("two"))
    End Sub

    <Fact>
    Public Sub TransactionIsLeftToTheCallerToCommitOrRollBack()
        Using connection = db.CreateConnection()
            connection.Open()
            ' The first transaction commits 'kept'. The second carries a text insert and a db_put
            ' call made through UpdateDataSet, so 3 rows are visible inside it, and Rollback
            ' leaves only 'kept'.
            Dim transaction = connection.BeginTransaction()
            db.ExecuteNonQuery(transaction, CommandType.Text, "insert into db_item(name, qty) values('kept', 1)")
            transaction.Commit()
            transaction = connection.BeginTransaction()
            db.ExecuteNonQuery(db.GetSqlStringCommand("insert into db_item(name, qty) values('lost', 1)"), transaction)
            db.UpdateDataSet(NewItems("gone"), "Table", db.GetStoredProcCommandWithSourceColumns("db_put", "name", "qty"), Nothing, Nothing, transaction)
            Assert.Equal(3L, db.ExecuteScalar(transaction, CommandType.Text, "select count(*) from db_item"))
            transaction.Rollback()
        End Using
        Assert.Equal("kept", Names())
    End Sub

    <Fact>
    Public Sub AddsParametersAndReadsOutputValues()
        Dim command = db.GetStoredProcCommand("db_add")
        db.AddInParameter(command, "a", DbType.Int32, 2)
        ' Here b is added without a value and set afterwards. The output total gets a size of 4,
        ' and 2 + 3 = 5.
        db.AddInParameter(command, "b", DbType.Int32)
        db.SetParameterValue(command, "b", 3)
        db.AddOutParameter(command, "total", DbType.Int32, 4)
        db.ExecuteNonQuery(command)
        Assert.Equal(5, db.GetParameterValue(command, "total"))
    End Sub

    <Fact>
    Public Sub ValuesGoByPositionToParametersCachedUntilCleared()
        ' Values fill the function's parameters by position, with Nothing taking the output slot,
        ' so 7 + 8 = 15.
        Dim command = db.GetStoredProcCommand("db_add", 7, 8, Nothing)
        db.ExecuteNonQuery(command)
        Assert.Equal(15, db.GetParameterValue(command, "total"))
        db.ExecuteNonQuery(CommandType.Text, "drop function db_add; create function db_add(a int, b int, c int, out total int) as 'select a + b + c' language sql")
        ' After db_add gains a third input, the cached parameter set still has the old shape, and
        ' the call is expected to fail until the cache is cleared. After that, 1 + 2 + 3 = 6.
        Assert.ThrowsAny(Of DbException)(Function() db.ExecuteScalar("db_add", 1, 2, Nothing))
        Database.ClearParameterCache()
        Assert.Equal(6, db.ExecuteScalar("db_add", 1, 2, 3, Nothing))
        command = db.GetStoredProcCommand("db_add")
        db.DiscoverParameters(command)
        ' BuildParameterName gives the provider's form of the name, which is the key of the
        ' parameter found by discovery.
        Assert.Equal(ParameterDirection.Output, command.Parameters(db.BuildParameterName("total")).Direction)
    End Sub

    <Fact>
    Public Sub WritesDataSetChangesBack()
        Dim insert = db.GetSqlStringCommand("insert into db_item(name, qty) values(:name, :qty)")
        ' Each parameter takes its value from the Current version of the row column named after
        ' it, so the two new rows give 2 inserts.
        db.AddInParameter(insert, "name", DbType.String, "name", DataRowVersion.Current)
        db.AddParameter(insert, "qty", DbType.Int32, ParameterDirection.Input, "qty", DataRowVersion.Current, Nothing)
        Assert.Equal(2, db.UpdateDataSet(NewItems("a", "b"), "Table", insert, Nothing, Nothing, UpdateBehavior.Standard))
        Dim ds As New DataSet
        Using adapter = db.GetDataAdapter()
            adapter.SelectCommand = db.GetSqlStringCommand("select name from db_item order by name")
            ' The select command needs its own connection. DataAdapter.Fill opens a closed
            ' connection for the fill and closes it afterwards.
            adapter.SelectCommand.Connection = db.CreateConnection()
            adapter.Fill(ds)
        End Using
        Assert.Equal("b", ds.Tables(0).Rows(1)("name"))
    End Sub

    <Theory>
    <InlineData(UpdateBehavior.Standard, True, "dup,x1")>
    <InlineData(UpdateBehavior.Continue, False, "dup,x1,x3")>
    <InlineData(UpdateBehavior.Transactional, True, "dup")>
    Public Sub UpdateBehaviorDecidesWhatAFailingRowDoes(behavior As UpdateBehavior, throws As Boolean, written As String)
        db.ExecuteNonQuery(CommandType.Text, "insert into db_item(name, qty) values('dup', 1)")
        Dim insert = db.GetStoredProcCommandWithSourceColumns("db_put", "name", "qty")
        Dim failed = Record.Exception(Function() db.UpdateDataSet(NewItems("x1", "dup", "x3"), "Table", insert, Nothing, Nothing, behavior))
        Assert.Equal(throws, failed IsNot Nothing)
        Assert.Equal(written, Names())
    End Sub
End Class
