''' <summary>
''' Person maps the person table, and AdDataAccessComponentTests checks each entry point of
''' AdDataAccessComponent against a real database. It covers inserts, updates and deletes by key or
''' by criteria, lists and data tables, aggregates, free SQL, entity and row conversion, validation,
''' connection choice, transactions and the options object. The constructor recreates the table and
''' the person_older function before every test. Because of this, ids restart at 1 and follow the
''' order in which the helpers insert rows. The column attributes on Person are what the validation
''' and auto-increment tests rely on.
''' </summary>
Public Class Person
    Inherits AdEntity

    <AdDbColumnInfo(DbType:=DbType.Int32, DataType:=GetType(Integer), IsPrimaryKey:=True, IsAutoIncrement:=True)>
    Public Property Id As Integer?

    ''' <summary>
    ''' The size of 10 matches varchar(10). The validation test accepts a 10-character name and
    ''' refuses 11 characters. No AllowDbNull here makes Name required.
    ''' </summary>
    <AdDbColumnInfo(DbType:=DbType.String, DataType:=GetType(String), ColumnSize:=10)>
    Public Property Name As String

    <AdDbColumnInfo(DbType:=DbType.Int32, DataType:=GetType(Integer), AllowDbNull:=True)>
    Public Property Age As Integer?
End Class

Public Class AdDataAccessComponentTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts with an empty table and an id
    ''' sequence at 1.
    ''' </summary>
    Public Sub New()
        ConfigManager.ConnectionStringName = "Backend"
        AdDataAccessComponent.ExecuteNonQuery(New AdDataAccessOptions With {.Query =
            "drop table if exists person; drop function if exists person_older;" &
            "create table person(id serial primary key, name varchar(10) not null, age int);" &
            "create function person_older(p_age int, out total int) as 'select count(*)::int from person where age > p_age' language sql"})
    End Sub

    ''' <summary>
    ''' Rows are inserted in argument order, so the first person gets id 1, the second id 2, and so
    ''' on.
    ''' </summary>
    Private Shared Sub Add(ParamArray people() As Person)
        For Each p In people
            AdDataAccessComponent.Insert(p)
        Next
    End Sub

    ''' <summary>
    ''' The criteria text gets " order by id" appended, so the default "true" keeps every row while
    ''' still ordering them. Each row becomes "id:name:age", with an empty age for Nothing, as in
    ''' "1:Ann:".
    ''' </summary>
    Private Shared Function People(Optional criteria As String = "true") As String()
        Dim list As List(Of Person) = AdDataAccessComponent.Retrieve(GetType(Person), criteria & " order by id")
        Return list.Select(Function(p) $"{p.Id}:{p.Name}:{p.Age}").ToArray()
    End Function

    ''' <summary>
    ''' These instances are shared by all tests. Whenever Ann is added first, she gets id 1.
    ''' </summary>
    Private Shared ReadOnly Ann As New Person With {.Name = "Ann", .Age = 40}
    Private Shared ReadOnly Bob As New Person With {.Name = "Bob", .Age = 20}

    <Fact>
    Public Sub ExecutesAProcedureWithNamedValues()
        Add(Ann, Bob)
        Dim values As New Dictionary(Of String, Object) From {{"p_age", 30}}
        ' Only Ann (40) is older than 30, so total is 1. The test expects it both in the returned
        ' data set and written back into the dictionary under "total".
        Dim ds = AdDataAccessComponent.Execute("person_older", values)
        Assert.Equal(1, ds.Tables(0).Rows(0)("total"))
        Assert.Equal(1, values("total"))
    End Sub

    <Fact>
    Public Sub ExecutesAProcedureWithPositionalValues()
        Add(Ann, Bob)
        ' Values go by position: 10 fills p_age, and the Nothing slot receives the output. Both 40
        ' and 20 exceed 10, so slot 1 becomes 2.
        Dim values() As Object = {10, Nothing}
        AdDataAccessComponent.Execute("person_older", values, New AdConnectionInfo("Backend"))
        Assert.Equal(2, values(1))
    End Sub

    <Fact>
    Public Sub InsertsAnEntitySkippingTheAutoIncrementColumn()
        Dim newId As Integer = -1
        ' The Id of 99 is skipped because the column is auto-increment, so the row gets id 1.
        ' newId starts at -1 so the assert shows that Insert overwrote it.
        AdDataAccessComponent.Insert(New Person With {.Id = 99, .Name = "Ann"}, newId)
        Assert.Equal(0, newId) ' only SQL Server and Oracle give the new id back
        Assert.Equal({"1:Ann:"}, People())
    End Sub

    <Fact>
    Public Sub UpdatesByKeyLeavingNothingAlone()
        Add(Ann, Bob)
        ' Only Name is set, so Age keeps 40. The return value is the count of rows changed.
        Assert.Equal(1, AdDataAccessComponent.Update(New Person With {.Id = 1, .Name = "Anna"}))
        Assert.Equal({"1:Anna:40", "2:Bob:20"}, People())
    End Sub

    <Fact>
    Public Sub DeletesByKey()
        Add(Ann, Bob)
        Assert.Equal(1, AdDataAccessComponent.Delete(New Person With {.Id = 1}))
        Assert.Equal({"2:Bob:20"}, People())
    End Sub

    <Fact>
    Public Sub CriteriaTakeThePlaceOfTheKey()
        Add(Ann, Bob, New Person With {.Name = "Cy", .Age = 30})
        ' With criteria, the Id of 1 is ignored. The condition age < 35 matches Bob (20) and Cy
        ' (30), so 2 rows get age 50, and Ann stays at 40.
        Assert.Equal(2, AdDataAccessComponent.Update(New Person With {.Id = 1, .Age = 50}, "age < 35"))
        Assert.Equal({"1:Ann:40", "2:Bob:50", "3:Cy:50"}, People())
        ' Again the Id is ignored. The condition age = 50 removes Bob and Cy, leaving only Ann.
        Assert.Equal(2, AdDataAccessComponent.Delete(New Person With {.Id = 1}, "age = 50"))
        Assert.Equal({"1:Ann:40"}, People())
    End Sub

    <Fact>
    Public Sub RetrievesListsAndDataTables()
        Add(Ann, Bob)
        Assert.Equal({"1:Ann:40"}, People("age > 30"))
        Assert.Equal(2, AdDataAccessComponent.RetrieveDataTable(GetType(Person)).Rows.Count)
        Assert.Equal("Bob", AdDataAccessComponent.RetrieveDataTable(GetType(Person), "age < 30").Rows(0)("name"))
    End Sub

    <Fact>
    Public Sub RetrievesOneByKey()
        Add(Ann, Bob)
        Assert.Equal("Bob", AdDataAccessComponent.RetrieveByKey(GetType(Person), 2).Name)
        Assert.Equal(40, AdDataAccessComponent.RetrieveDataRowByKey(GetType(Person), 1)("age"))
    End Sub

    <Fact>
    Public Sub MissingRowsGiveNothingOrAnEmptyList()
        Assert.Empty(People())
        ' On an empty table, Retrieve gives an empty list and RetrieveByKey gives Nothing.
        Assert.Null(AdDataAccessComponent.RetrieveByKey(GetType(Person), 1))
    End Sub

    <Fact>
    Public Sub CountsAndTakesMaxAndMin()
        ' Cy has no age, so Count sees 3 rows while Max and Min over age see only 40 and 20.
        Add(Ann, Bob, New Person With {.Name = "Cy"})
        Assert.Equal(3, AdDataAccessComponent.Count(GetType(Person)))
        Assert.Equal(1, AdDataAccessComponent.Count(GetType(Person), "age > 30"))
        Assert.Equal(40, AdDataAccessComponent.Max(GetType(Person), "age"))
        Assert.Equal(20, AdDataAccessComponent.Min(GetType(Person), "age"))
        ' When no row matches the criteria, Max and Min are expected to give 0 rather than
        ' Nothing.
        Assert.Equal(0, AdDataAccessComponent.Max(GetType(Person), "age", "age > 100"))
        Assert.Equal(0, AdDataAccessComponent.Min(GetType(Person), "age", "age > 100"))
        Assert.Equal(3, AdDataAccessComponent.MaxPrimaryKeyValue(GetType(Person)))
    End Sub

    <Fact>
    Public Sub TruncatesTheTable()
        Add(Ann, Bob)
        AdDataAccessComponent.Truncate(GetType(Person))
        Assert.Equal(0, AdDataAccessComponent.Count(GetType(Person)))
    End Sub

    <Fact>
    Public Sub RunsFreeSql()
        Assert.Equal(2, AdDataAccessComponent.ExecuteNonQuery(New AdDataAccessOptions With {.Query = "insert into person(name) values('Ann'), ('Bob')"}))
        Assert.Equal("Bob", AdDataAccessComponent.Select("select name from person order by name desc").Tables(0).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub ConvertsBetweenEntitiesAndRows()
        ' Id and Name are set, while Age is Nothing. The round trip through the table must keep
        ' Age as Nothing.
        Dim dt = AdDataAccessComponent.ToDataTable(New List(Of AdEntity) From {New Person With {.Id = 1, .Name = "Ann"}})
        Dim list As List(Of Person) = AdDataAccessComponent.ToListOfEntity(GetType(Person), dt)
        Assert.Equal("Ann", list.Single().Name)
        Assert.Null(list.Single().Age)
        Assert.Equal(1, AdDataAccessComponent.ToEntity(GetType(Person), dt.Rows(0)).Id)
    End Sub

    <Fact>
    Public Sub ValidationRefusesNullsAndLongStringsAndWritesNothing()
        ' Ten characters fit ColumnSize 10, so no exception is raised. The checks below show that
        ' a missing Name or an 11-character Name is refused on insert and on update, and the
        ' message names the property.
        AdDataAccessComponent.ValidateEntityForInsert(New Person With {.Name = "Abcdefghij"})
        Dim missing = Assert.Throws(Of ApplicationException)(Sub() AdDataAccessComponent.Insert(New Person With {.Age = 1}))
        Assert.Contains("Property: Name", missing.Message)
        Assert.Throws(Of ApplicationException)(Sub() AdDataAccessComponent.Insert(New Person With {.Name = "Abcdefghijk"}))
        Add(Ann)
        Assert.Throws(Of ApplicationException)(Sub() AdDataAccessComponent.Update(New Person With {.Id = 1, .Name = "Abcdefghijk"}))
        Assert.Equal({"1:Ann:40"}, People())
    End Sub

    <Fact>
    Public Sub PicksTheConnectionByNameOrByConnectionStringAndProvider()
        ' The process-wide name now points at an entry the test does not expect to work, so the
        ' calls below succeed only through the name or AdConnectionInfo passed in.
        ConfigManager.ConnectionStringName = "Nowhere"
        AdDataAccessComponent.Insert(Ann, "Backend")
        Assert.Equal(1, AdDataAccessComponent.Count(GetType(Person), New AdConnectionInfo("Backend")))
        ' Without a ConnectionStringName, the Provider decides the client. The expected
        ' SqlException shows that SqlClient was used.
        Dim sqlServer As New AdConnectionInfo With {.ConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=2", .Provider = "System.Data.SqlClient"}
        Assert.Throws(Of SqlClient.SqlException)(Function() AdDataAccessComponent.Select("select 1", sqlServer))
    End Sub

    <Fact>
    Public Sub RolledBackTransactionLeavesNoRow()
        ' The test owns the connection and the transaction. Insert and Select run inside it, so
        ' the count inside is 1, and after Rollback the table is empty.
        Using connection = New Database("Backend").CreateConnection()
            connection.Open()
            Using transaction = connection.BeginTransaction()
                AdDataAccessComponent.Insert(Ann, transaction)
                Assert.Equal(1L, AdDataAccessComponent.Select(transaction, "select count(*) from person").Tables(0).Rows(0)(0))
                transaction.Rollback()
            End Using
        End Using
        Assert.Empty(People())
    End Sub

    <Fact>
    Public Sub OptionsCarryTheCallsSettings()
        ' NewPkValue starts at -1 so the assert below proves Insert wrote the value back into the
        ' options object.
        Dim options As New AdDataAccessOptions With {.Entity = Ann, .NewPkValue = -1}
        AdDataAccessComponent.Insert(options)
        Assert.Equal(0, options.NewPkValue) ' only SQL Server and Oracle give the new id back
        AdDataAccessComponent.Insert(New AdDataAccessOptions With {.Entity = Bob})
        Assert.Equal("Bob", AdDataAccessComponent.RetrieveByKey(New AdDataAccessOptions With {.EntityType = GetType(Person), .PkValue = 2}).Name)
        Assert.Equal(40, AdDataAccessComponent.Max(New AdDataAccessOptions With {.EntityType = GetType(Person), .ColumnName = "age"}))
        ' Only Age is set on id 2, so Bob keeps his name. After deleting Ann, the final select
        ' finds only Bob's age of 41.
        Assert.Equal(1, AdDataAccessComponent.Update(New AdDataAccessOptions With {.Entity = New Person With {.Id = 2, .Age = 41}}))
        Assert.Equal(1, AdDataAccessComponent.Delete(New AdDataAccessOptions With {.Entity = New Person With {.Id = 1}}))
        Assert.Equal(41, AdDataAccessComponent.Select(New AdDataAccessOptions With {.Query = "select age from person"}).Tables(0).Rows(0)(0))
    End Sub
End Class
