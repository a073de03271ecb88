/*
 * Checks each JsonUtil output against fixed strings built from one two-row table: the first row
 * holds quotes, a backslash, a date and an int, and the second has DBNull for its date and score.
 * The constructor sets the thread culture to invariant because DateTime.ToString and
 * DateTime.Parse in JsonUtil follow the current culture, and the expected date texts assume it.
 */
using System;
using System.Data;
using System.Globalization;
using System.Threading;
using Ad.JsonEx;
using Xunit;

public class JsonUtilTests
{
    /// <summary>
    /// The first row's name as the serializer escapes it: each double quote and the backslash gains
    /// a leading backslash.
    /// </summary>
    private const string AnnJson = "Ann \\\"A\\\" \\\\";

    public JsonUtilTests()
    {
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
    }

    private static DataTable People()
    {
        DataTable dt = new DataTable("People");
        dt.Columns.Add("Name", typeof(string));
        dt.Columns.Add("Born", typeof(DateTime));
        dt.Columns.Add("Score", typeof(int));
        dt.Rows.Add("Ann \"A\" \\", new DateTime(2020, 1, 2, 13, 4, 5), 1);
        dt.Rows.Add("Bob", DBNull.Value, DBNull.Value);
        return dt;
    }

    private static DataSet InASet(DataTable dt)
    {
        DataSet ds = new DataSet();
        ds.Tables.Add(dt);
        return ds;
    }

    [Fact]
    public void ConvertDataTableToHashTableGivesAStringPerColumn()
    {
        var rows = JsonUtil.ConvertDataTableToHashTable(People());
        Assert.Equal(2, rows.Count);
        Assert.Equal("Ann \"A\" \\", rows[0]["Name"]);
        Assert.Equal("1", rows[0]["Score"]);
        Assert.Equal("", rows[1]["Score"]);
    }

    [Fact]
    public void JsonDataTableNestsRowsAndColumns()
    {
        // These two methods write a date through plain ToString, so under the invariant culture 2
        // January 2020 13:04:05 appears month first as 01/02/2020 13:04:05, while the ToJSONString
        // and ToString tests expect 02/Jan/2020.
        Assert.Equal("{ \"TABLE\":[{ \"ROW\":[ { \"COL\":[ {\"DATA\":\"" + AnnJson + "\"},{\"DATA\":\"01/02/2020 13:04:05\"},{\"DATA\":\"1\"}]}, "
            + "{ \"COL\":[ {\"DATA\":\"Bob\"},{\"DATA\":\"\"},{\"DATA\":\"\"}]} ]}]}", JsonUtil.JSON_DataTable(People()));
    }

    [Fact]
    public void CreateJsonParametersNamesEachValueAndIsNullWithoutRows()
    {
        Assert.Equal("{ \"Head\":[ { \"Name\":\"" + AnnJson + "\",\"Born\":\"01/02/2020 13:04:05\",\"Score\":\"1\"}, { \"Name\":\"Bob\",\"Born\":\"\",\"Score\":\"\"} ]}",
            JsonUtil.CreateJsonParameters(People()));
        Assert.Null(JsonUtil.CreateJsonParameters(new DataTable()));
        Assert.Null(JsonUtil.CreateJsonParameters(null));
    }

    [Fact]
    public void ToJsonStringWritesTablesAndSetsWithFormattedDates()
    {
        string rows = "{'rows':[{'name':'" + AnnJson + "','born':'02/Jan/2020 13:04:05','score':'1'},{'name':'Bob','born':'','score':''}]}";
        Assert.Equal(rows, JsonUtil.ToJSONString(People()));
        Assert.Equal("{'people':" + rows + "}", JsonUtil.ToJSONString(InASet(People())));
        Assert.Equal("{'rows':[]}", JsonUtil.ToJSONString(new DataTable()));
        Assert.Equal("{}", JsonUtil.ToJSONString(new DataSet()));
    }

    [Fact]
    public void ToStringKeepsValueTypesAndWritesDbNullAsNull()
    {
        // Unlike ToJSONString, the int score stays a number and DBNull values come out as null
        // rather than empty strings.
        string json = "{\"people\":{\"rows\":[{\"name\":\"" + AnnJson + "\",\"born\":\"02/Jan/2020 13:04:05\",\"score\":1},{\"name\":\"Bob\",\"born\":null,\"score\":null}]}}";
        Assert.Equal(json, JsonUtil.ToString(InASet(People())));
        DataTable dt = People();
        Assert.Equal(json, JsonUtil.ToString(dt));
        // Shows that ToString(DataTable) lower-cases names only on its copies, so the caller's
        // column keeps its original casing.
        Assert.Equal("Born", dt.Columns[1].ColumnName);
    }

    [Fact]
    public void EscapeJsonCharsEscapesQuotesAndBackslashes()
    {
        Assert.Equal(AnnJson, JsonUtil.EscapeJsonChars("Ann \"A\" \\"));
        Assert.Equal("", JsonUtil.EscapeJsonChars(null));
    }
}
