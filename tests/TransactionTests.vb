''' <summary>
''' Checks the 16- and 32-bit wrapping counters. Inc past the maximum wraps to the minimum, and Dec
''' undoes it. Order goes by signed distance around the circle, so the wrapped value still compares
''' greater than the one before it. Inc(x) and Dec(x) take another counter's value plus or minus
''' one. ToBytes and FromBytes round-trip at any offset, GetBytes gives the same bytes, and a
''' serialization round trip keeps the value.
''' </summary>
Public Class TransactionTests
    <Fact>
    Public Sub Counter16WrapsAndKeepsOrder()
        Dim t As New Se.Transaction16(Short.MaxValue)
        Dim before As Se.Transaction16 = t
        t.Inc()
        Assert.Equal(Short.MinValue, t.Int16)
        Assert.True(t > before)
        Assert.Equal(1S, t.CompareTo(before))
        Assert.True(before < t AndAlso before <= t AndAlso t >= before AndAlso t <> before)
        t.Dec()
        Assert.True(t = before)
        Dim n As New Se.Transaction16
        n.Inc(before)
        Assert.Equal(Short.MinValue, n.Int16)
        n.Dec(n)
        Assert.Equal(Short.MaxValue, n.Int16)
        ' 32766 minus -32767 is 65533, which wraps in 16 bits to -3, the negative distance.
        Assert.Equal(-3S, New Se.Transaction16(Short.MaxValue - 1S).CompareTo(New Se.Transaction16(Short.MinValue + 1S)))
        ' Half the circle apart: the distance is told, not an overflow.
        Assert.Equal(Short.MinValue, New Se.Transaction16(0).CompareTo(New Se.Transaction16(Short.MinValue)))
    End Sub

    <Fact>
    Public Sub Counter32WrapsAndKeepsOrder()
        Dim t As New Se.Transaction32(Integer.MaxValue)
        Dim before As Se.Transaction32 = t
        t.Inc()
        Assert.Equal(Integer.MinValue, t.Int32)
        Assert.True(t > before AndAlso before < t)
        Assert.Equal(-1, before.CompareTo(t))
        t.Dec(t)
        Assert.True(t = before)
        Dim m As New Se.Transaction32(Integer.MinValue)
        m.Dec()
        Assert.Equal(Integer.MaxValue, m.Int32)
    End Sub

    <Fact>
    Public Sub BytesAndSerialization()
        Dim b(5) As Byte
        Call New Se.Transaction16(&H1234S).ToBytes(b, 0)
        Call New Se.Transaction32(-2).ToBytes(b, 2)
        Assert.Equal(&H1234S, New Se.Transaction16().FromBytes(b, 0).Int16)
        Assert.Equal(-2, New Se.Transaction32().FromBytes(b, 2).Int32)
        Assert.Equal(New Se.Transaction32(-2).GetBytes(), b.Skip(2).ToArray())
        Assert.Equal(77S, RoundTrip(Of Se.Transaction16)(New Se.Transaction16(77)).Int16)
        Assert.Equal(-9, RoundTrip(Of Se.Transaction32)(New Se.Transaction32(-9)).Int32)
    End Sub
End Class
