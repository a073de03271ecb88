Imports Xunit
Public Class Probe
    <Fact>
    Public Sub Works()
        Dim db As New Pelravia.Practices.EnterpriseLibrary.Data.Database("Backend")
        Assert.Equal(1, CInt(db.ExecuteScalar(CommandType.Text, "select 1")))
    End Sub
End Class
