Public Class JobTests
    <Fact>
    Public Sub KeyLevelAndList()
        Dim given As New Se.Job("mail")
        Dim plain As New Se.Job()
        Assert.Equal("mail", given.Key)
        Assert.Equal(plain.GetHashCode(), plain.Key)
        Dim l As New Se.Job.List()
        l.Add(given, 3)
        Assert.Same(l, given.JobList)
        Assert.Equal(3, given.Level)
        l.Remove(given)
        Assert.Null(given.JobList)
        Assert.Equal(0, given.Level)
    End Sub
End Class
