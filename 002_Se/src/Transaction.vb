' Two wrap-around sequence counters, 16 and 32 bits wide, that order values by their distance on a
' number circle instead of by plain signed value. Inc and Dec step by one and wrap explicitly
' between MaxValue and MinValue. CompareTo returns the signed shortest distance, and each
' relational operator is built on it, so a value just past the wrap counts as later than MaxValue.
' Byte conversion uses BitConverter's machine byte order, and serialization stores the value under
' key "i".
Imports System.Runtime.Serialization
<Serializable()> _
Public Structure Transaction16
    Implements ISerializable

    ''' <summary>
    ''' Public and mutable; FromBytes, Inc and Dec change it in place on the variable they are
    ''' called on.
    ''' </summary>
    Public Int16 As Int16
    Public Sub New(ByVal Value As Int16)
        Int16 = Value
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Int16 = info.GetValue("i", Int16.GetType)
    End Sub
    Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, _
                  ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue("i", Int16)
    End Sub

    ''' <summary>
    ''' Overwrites this instance's value from the two bytes at startIndex and returns the updated
    ''' copy.
    ''' </summary>
    Public Function FromBytes(ByRef Bytes() As Byte, ByVal startIndex As Integer) As Transaction16
        Int16 = BitConverter.ToInt16(Bytes, startIndex)
        Return Me
    End Function
    ''' <summary>
    ''' Writes exactly two bytes at startIndex in the same byte order FromBytes reads; the array
    ''' must have room for both, or indexing throws IndexOutOfRangeException.
    ''' </summary>
    Public Sub ToBytes(ByRef Bytes() As Byte, ByVal startIndex As Integer)
        Dim Array As Byte() = BitConverter.GetBytes(Int16)
        For Index As Int32 = 0 To 1
            Bytes(startIndex + Index) = Array(Index)
        Next
    End Sub
    Public Function GetBytes() As Byte()
        Return BitConverter.GetBytes(Int16)
    End Function

    Public Sub Inc()
        ' With integer overflow checks on, += 1 at MaxValue would throw, so the wrap is done by
        ' hand.
        If Int16 = Int16.MaxValue Then
            Int16 = Int16.MinValue
        Else
            Int16 += 1
        End If
    End Sub
    ''' <summary>
    ''' Ignores the current value: sets it to Previous plus one, with the same wrap.
    ''' </summary>
    Public Sub Inc(ByVal Previous As Se.Transaction16)
        If Previous.Int16 = Int16.MaxValue Then
            Int16 = Int16.MinValue
        Else
            Int16 = Previous.Int16 + 1
        End If
    End Sub

    Public Sub Dec()
        ' Mirror of Inc: MinValue steps back to MaxValue.
        If Int16 = Int16.MinValue Then
            Int16 = Int16.MaxValue
        Else
            Int16 -= 1
        End If
    End Sub
    Public Sub Dec(ByVal Previous As Se.Transaction16)
        If Previous.Int16 = Int16.MinValue Then
            Int16 = Int16.MaxValue
        Else
            Int16 = Previous.Int16 - 1
        End If
    End Sub

    ''' <summary>
    ''' Returns how far Me is ahead of Value on the 65536-value circle. Me 32767 and Value -32768
    ''' gives -1, because the direct gap of 1 beats 65535. Me 1 and Value -1 gives 2, because the
    ''' way round the wrap is 2.
    ''' </summary>
    Public Overloads Function CompareTo(ByVal Value As Se.Transaction16) As Short
        If Value.Int16 = Int16 Then
            Return 0
        Else
            ' Masking after widening maps the signed value onto 0..65535, so -1 becomes 65535 and
            ' -32768 becomes 32768.
            Dim u As Int32 = (Int16 And &HFFFF)
            Dim z As Int32 = (Value.Int16 And &HFFFF)

            If z > u Then
                ' When Value is ahead by the short way or by exactly half the circle, the direct
                ' gap is returned negated, so it always fits. Otherwise the gap going round the
                ' wrap is returned as positive.
                If (z - u) <= (u + &H10000L - z) Then Return -(z - u) Else Return (u + &H10000L - z)
            Else
                ' Here a gap of exactly 32768 with Me larger also returns -32768, so two values
                ' half the circle apart each compare less than the other.
                If (u - z) < (z + &H10000L - u) Then Return +(u - z) Else Return -(z + &H10000L - u)
            End If
        End If
    End Function
    Public Overrides Function ToString() As String
        Return Int16.ToString
    End Function

    Public Overloads Shared Operator =(ByVal Transaction16 As Se.Transaction16, ByVal compareTo As Se.Transaction16) As Boolean
        ' Only identical values give 0, so this matches plain equality of the raw values.
        Return Transaction16.CompareTo(compareTo) = 0
    End Operator
    Public Overloads Shared Operator <>(ByVal Transaction16 As Se.Transaction16, ByVal compareTo As Se.Transaction16) As Boolean
        Return Transaction16.CompareTo(compareTo) <> 0
    End Operator
    Public Overloads Shared Operator <(ByVal Transaction16 As Se.Transaction16, ByVal compareTo As Se.Transaction16) As Boolean
        ' The order follows the circle and so is not transitive over the whole range: 0 < 20000,
        ' 20000 < -25536, and -25536 < 0 all hold.
        Return Transaction16.CompareTo(compareTo) < 0
    End Operator
    Public Overloads Shared Operator <=(ByVal Transaction16 As Se.Transaction16, ByVal compareTo As Se.Transaction16) As Boolean
        Return Transaction16.CompareTo(compareTo) <= 0
    End Operator
    Public Overloads Shared Operator >(ByVal Transaction16 As Se.Transaction16, ByVal compareTo As Se.Transaction16) As Boolean
        Return Transaction16.CompareTo(compareTo) > 0
    End Operator
    Public Overloads Shared Operator >=(ByVal Transaction16 As Se.Transaction16, ByVal compareTo As Se.Transaction16) As Boolean
        Return Transaction16.CompareTo(compareTo) >= 0
    End Operator
End Structure

''' <summary>
''' Same scheme as Transaction16 on a circle of 2^32 values.
''' </summary>
<Serializable()> _
Public Structure Transaction32
    Implements ISerializable

    Public Int32 As Int32
    Public Sub New(ByVal Value As Int32)
        Int32 = Value
    End Sub

    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        Int32 = info.GetValue("i", Int32.GetType)
    End Sub
    Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, _
                  ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue("i", Int32)
    End Sub

    Public Function FromBytes(ByRef Bytes() As Byte, ByVal startIndex As Integer) As Transaction32
        ' Overwrites this instance's value from four bytes at startIndex and returns the updated
        ' copy.
        Int32 = BitConverter.ToInt32(Bytes, startIndex)
        Return Me
    End Function
    Public Sub ToBytes(ByRef Bytes() As Byte, ByVal startIndex As Integer)
        Dim Array As Byte() = BitConverter.GetBytes(Int32)
        ' Copies all four bytes, so the array needs room at startIndex through startIndex + 3.
        For Index As Int32 = 0 To 3
            Bytes(startIndex + Index) = Array(Index)
        Next
    End Sub
    Public Function GetBytes() As Byte()
        Return BitConverter.GetBytes(Int32)
    End Function

    Public Sub Inc()
        ' Explicit wrap, as in Transaction16, so stepping never overflows.
        If Int32 = Int32.MaxValue Then
            Int32 = Int32.MinValue
        Else
            Int32 += 1
        End If
    End Sub
    Public Sub Inc(ByVal Previous As Se.Transaction32)
        If Previous.Int32 = Int32.MaxValue Then
            Int32 = Int32.MinValue
        Else
            Int32 = Previous.Int32 + 1
        End If
    End Sub

    Public Sub Dec()
        If Int32 = Int32.MinValue Then
            Int32 = Int32.MaxValue
        Else
            Int32 -= 1
        End If
    End Sub
    Public Sub Dec(ByVal Previous As Se.Transaction32)
        If Previous.Int32 = Int32.MinValue Then
            Int32 = Int32.MaxValue
        Else
            Int32 = Previous.Int32 - 1
        End If
    End Sub

    Public Overloads Function CompareTo(ByVal Value As Se.Transaction32) As Int32
        If Value.Int32 = Int32 Then
            Return 0
        Else
            ' The distances are computed in Int64, so adding &H100000000L never overflows; masking
            ' maps -1 to 4294967295.
            Dim u As Int64 = (Int32 And &HFFFFFFFFL)
            Dim z As Int64 = (Value.Int32 And &HFFFFFFFFL)

            If z > u Then
                ' A tie at exactly 2^31 returns -2^31, which is Int32.MinValue, so the result
                ' always fits the return type.
                If (z - u) <= (u + &H100000000L - z) Then Return -(z - u) Else Return (u + &H100000000L - z)
            Else
                If (u - z) < (z + &H100000000L - u) Then Return +(u - z) Else Return -(z + &H100000000L - u)
            End If
        End If
    End Function
    Public Overrides Function ToString() As String
        Return Int32.ToString
    End Function

    Public Overloads Shared Operator =(ByVal Transaction32 As Se.Transaction32, ByVal compareTo As Se.Transaction32) As Boolean
        Return Transaction32.CompareTo(compareTo) = 0
    End Operator
    Public Overloads Shared Operator <>(ByVal Transaction32 As Se.Transaction32, ByVal compareTo As Se.Transaction32) As Boolean
        Return Transaction32.CompareTo(compareTo) <> 0
    End Operator
    Public Overloads Shared Operator <(ByVal Transaction32 As Se.Transaction32, ByVal compareTo As Se.Transaction32) As Boolean
        ' Circular order as in Transaction16: MinValue, one step past the wrap, is greater than
        ' MaxValue.
        Return Transaction32.CompareTo(compareTo) < 0
    End Operator
    Public Overloads Shared Operator <=(ByVal Transaction32 As Se.Transaction32, ByVal compareTo As Se.Transaction32) As Boolean
        Return Transaction32.CompareTo(compareTo) <= 0
    End Operator
    Public Overloads Shared Operator >(ByVal Transaction32 As Se.Transaction32, ByVal compareTo As Se.Transaction32) As Boolean
        Return Transaction32.CompareTo(compareTo) > 0
    End Operator
    Public Overloads Shared Operator >=(ByVal Transaction32 As Se.Transaction32, ByVal compareTo As Se.Transaction32) As Boolean
        Return Transaction32.CompareTo(compareTo) >= 0
    End Operator

End Structure
