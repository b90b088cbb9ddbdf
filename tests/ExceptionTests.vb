''' <summary>
''' Checks the Se.Exception classes. A serialized NotFound comes back as Se.Exception.Base, keeping
''' its short type name, message and the three codes. The Access and Db subclasses fall under their
''' roots, and constructor codes land in ErrNumber and iError in order, after an optional message
''' and inner exception.
''' </summary>
Public Class ExceptionTests
    <Fact>
    Public Sub SerializedComesBackAsBaseWithCodes()
        Dim e As Se.Exception.Base = RoundTrip(Of Se.Exception.Base)(New Se.Exception.Key.NotFound("gone", 1, 2, 3))
        Assert.Equal(GetType(Se.Exception.Base), e.GetType())
        Assert.Equal("NotFound", e.TypeNameThis)
        Assert.Equal("gone", e.Message)
        Assert.Equal({1, 2, 3}, {e.ErrNumber, e.iError, e.eReason})
    End Sub

    <Fact>
    Public Sub HierarchyAndShortNames()
        Dim a As New Se.Exception.Access.Data.Crc(5)
        Assert.IsAssignableFrom(Of Se.Exception.Access.Base)(a)
        Assert.Equal("Crc", a.TypeNameThis)
        Assert.Equal(5, a.ErrNumber)
        Assert.IsAssignableFrom(Of Se.Exception.Db.Base)(New Se.Exception.Db.Data.Null())
        Assert.IsAssignableFrom(Of Se.Exception.Db.Base)(New Se.Exception.Db.TimeOut())
        ' Here 0 fills ErrNumber and 7 fills iError, after the message and the inner exception.
        Dim t As New Se.Exception.Argument.Type("String", New InvalidOperationException(), 0, 7)
        Assert.Equal(7, t.iError)
        Assert.IsType(Of InvalidOperationException)(t.InnerException)
        Assert.Equal("AlreadyExists", RoundTrip(Of Se.Exception.Base)(New Se.Exception.Access.AlreadyExists(183)).TypeNameThis)
    End Sub
End Class
