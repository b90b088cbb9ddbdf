''' <summary>
''' A point in local time. Inside the namespace Se the bare name DateTime means this structure, so
''' the system type is written as System.DateTime.
''' </summary>
Public Structure DateTime
    Private _Value As System.DateTime

    Public Sub New(ByVal Value As System.DateTime)
        _Value = Value
    End Sub

    Public Shared Function Now() As DateTime
        Return New DateTime(System.DateTime.Now)
    End Function

    ''' <summary>
    ''' Local ticks, as [Date].New(Ticks) takes them.
    ''' </summary>
    Public ReadOnly Property Ticks() As Long
        Get
            Return _Value.Ticks
        End Get
    End Property

    ''' <summary>
    ''' The local calendar day, as [Date].Now and [Date].ToDateTime count it.
    ''' </summary>
    Public Function ToDate() As [Date]
        Return New [Date](_Value.Year, _Value.Month, _Value.Day)
    End Function

    ''' <summary>
    ''' Monotonic counter in 100 ns units, 10000 to the millisecond, unaffected by changes of the
    ''' clock; Job.TimeList keys its due times with it.
    ''' </summary>
    Public Shared Function PerformanceCounter() As Long
        Dim t As Long = System.Diagnostics.Stopwatch.GetTimestamp()
        Dim f As Long = System.Diagnostics.Stopwatch.Frequency
        ' Whole seconds and the remainder are scaled apart, so the product cannot overflow.
        Return (t \ f) * TimeSpan.TicksPerSecond + (t Mod f) * TimeSpan.TicksPerSecond \ f
    End Function
End Structure
