''' <summary>
''' Fruit maps the fruit table, and Main runs through the data access calls in order against the
''' configured database. It recreates the table and a SQL function, inserts two rows, then reads,
''' updates, aggregates, calls the function, selects raw rows as JSON, deletes and truncates,
''' printing after each step. The order matters: the ids 1 and 2 used later exist only because the
''' table was just recreated and the two inserts ran in that order.
''' </summary>
Public Class Fruit
    Inherits AdEntity

    <AdDbColumnInfo(DbType:=DbType.Int32, DataType:=GetType(Integer), IsPrimaryKey:=True, IsAutoIncrement:=True)>
    Public Property Id As Integer?

    <AdDbColumnInfo(DbType:=DbType.String, DataType:=GetType(String), ColumnSize:=20)>
    Public Property Name As String

    <AdDbColumnInfo(DbType:=DbType.Int32, DataType:=GetType(Integer), AllowDbNull:=True)>
    Public Property Quantity As Integer?
End Class

Module Program
    Sub Main()
        ' No later call here passes a connection, so each one falls back to this process-wide
        ' name.
        ConfigManager.ConnectionStringName = "Backend"
        AdDataAccessComponent.ExecuteNonQuery(New AdDataAccessOptions With {.Query =
            "drop table if exists fruit; drop function if exists fruit_total;" &
            "create table fruit(id serial primary key, name varchar(20) not null, quantity int);" &
            "create function fruit_total(p_min int, out total int) as 'select coalesce(sum(quantity), 0)::int from fruit where quantity >= p_min' language sql"})
        Console.WriteLine("Created table fruit and function fruit_total")

        AdDataAccessComponent.Insert(New Fruit With {.Name = "Apple", .Quantity = 3})
        AdDataAccessComponent.Insert(New Fruit With {.Name = "Pear", .Quantity = 5})
        Console.WriteLine("Inserted Apple and Pear")

        Dim fruits As List(Of Fruit) = AdDataAccessComponent.Retrieve(GetType(Fruit))
        Console.WriteLine("Retrieved: " & String.Join(", ", fruits.Select(Function(f) $"{f.Id} {f.Name} x{f.Quantity}")))

        ' Only Id and Quantity are set. The tests show that Update leaves a property that is
        ' Nothing unchanged in the row, so Name stays Apple and the read back prints Apple with 7.
        AdDataAccessComponent.Update(New Fruit With {.Id = 1, .Quantity = 7})
        Dim apple As Fruit = AdDataAccessComponent.RetrieveByKey(GetType(Fruit), 1)
        Console.WriteLine($"Updated Apple, read back by key: {apple.Id} {apple.Name} x{apple.Quantity}")

        Console.WriteLine("Count: " & AdDataAccessComponent.Count(GetType(Fruit)))
        Console.WriteLine("Max quantity: " & AdDataAccessComponent.Max(GetType(Fruit), "quantity"))

        Dim values As New Dictionary(Of String, Object) From {{"p_min", 4}}
        ' Execute writes the output value total back into the same dictionary. Apple now has 7 and
        ' Pear 5, both at least 4, so total is 7 + 5 = 12.
        AdDataAccessComponent.Execute("fruit_total", values)
        Console.WriteLine("fruit_total(p_min 4) output value total: " & values("total"))

        Dim ds = AdDataAccessComponent.Select("select id, name, quantity from fruit order by id")
        Console.WriteLine("Selected as JSON: " & JsonUtil.ToString(ds))

        AdDataAccessComponent.Delete(New Fruit With {.Id = 2})
        Console.WriteLine("Deleted Pear, count: " & AdDataAccessComponent.Count(GetType(Fruit)))

        AdDataAccessComponent.Truncate(GetType(Fruit))
        Console.WriteLine("Truncated, count: " & AdDataAccessComponent.Count(GetType(Fruit)))

        Try
            ' Name carries no AllowDbNull, so validation refuses the missing name with
            ' ApplicationException before anything is written.
            AdDataAccessComponent.Insert(New Fruit With {.Quantity = 1})
        Catch ex As ApplicationException
            Console.WriteLine("Insert without a name refused: " & ex.Message)
        End Try
    End Sub
End Module
