''' <summary>
''' DbExceptionTranslatorTests checks that DbExceptionTranslator.Translate turns an SqlException
''' into one of its own exception types and keeps the original as InnerException. NewSqlException
''' builds the input through reflection, one SqlError per given number, each with the message
''' "error" plus the number. One test uses a real refused connection, which is expected to give the
''' general DatabaseException. The theory maps single error numbers to login, foreign key, deadlock
''' and unique constraint exceptions. The last test shows that errors numbered 50000 or more decide
''' the result before the known codes.
''' </summary>
Public Class DbExceptionTranslatorTests
    ' SqlException has no public constructor: the test builds one as SqlClient does.
    Private Shared Function NewSqlException(ParamArray numbers() As Integer) As SqlException
        Dim errors = Activator.CreateInstance(GetType(SqlErrorCollection), True)
        For Each number In numbers
            Dim sqlError = Activator.CreateInstance(GetType(SqlError), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing,
                New Object() {number, CByte(1), CByte(16), "server", "error " & number, "procedure", 1, Nothing}, Nothing)
            GetType(SqlErrorCollection).GetMethod("Add", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(errors, {sqlError})
        Next
        Return GetType(SqlException).GetMethod("CreateException", BindingFlags.NonPublic Or BindingFlags.Static, Nothing,
            {GetType(SqlErrorCollection), GetType(String)}, Nothing).Invoke(Nothing, {errors, "1"})
    End Function

    <Fact>
    Public Sub RefusedConnectionBecomesDatabaseException()
        Dim refused = Assert.Throws(Of SqlException)(Sub() Call New SqlConnection("Data Source=127.0.0.1,1;Connect Timeout=2").Open())
        Dim translated = DbExceptionTranslator.Translate(refused)
        Assert.IsType(Of DatabaseException)(translated)
        Assert.Same(refused, translated.InnerException)
    End Sub

    <Theory>
    <InlineData(18456, GetType(DbLoginException))>
    <InlineData(4060, GetType(DbLoginException))>
    <InlineData(17, GetType(DbLoginException))>
    <InlineData(547, GetType(DbForeignKeyException))>
    <InlineData(1205, GetType(DbDeadLockException))>
    <InlineData(2627, GetType(DbUniqueConstraintException))>
    <InlineData(2601, GetType(DbUniqueConstraintException))>
    Public Sub ErrorNumbersMapToTheirExceptions(number As Integer, expected As Type)
        Dim ex = NewSqlException(number)
        Dim translated = DbExceptionTranslator.Translate(ex)
        Assert.IsType(expected, translated)
        Assert.Same(ex, translated.InnerException)
    End Sub

    <Fact>
    Public Sub CustomErrorsComeBeforeTheCodesAndTheLastMessageWins()
        ' Alone, 2627 would give DbUniqueConstraintException. With 50001 and 50000 also present,
        ' the result is a DatabaseException carrying the message of 50000, the last of them.
        Dim translated = DbExceptionTranslator.Translate(NewSqlException(2627, 50001, 50000))
        Assert.IsType(Of DatabaseException)(translated)
        Assert.Equal("error 50000", translated.Message)
        ' 49999 is not treated like 50000 and 50001, so 2627 still decides the type.
        Assert.IsType(Of DbUniqueConstraintException)(DbExceptionTranslator.Translate(NewSqlException(2627, 49999)))
    End Sub
End Class
