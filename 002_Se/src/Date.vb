' Holds a calendar day as one tick count: the constructors take the chosen day at 12:00 UTC and
' store that instant as local ticks. The day, day of week, day of year, text, day difference,
' ordering and equality are all read by converting the ticks back to UTC and keeping only the
' date. Because of the noon anchor, a drift of a few hours, such as a change of local offset after
' Add, still reads back as the same day. Add and Subtract move the ticks only by whole days.
' ToBinary and FromBinary tag and check the top bits so a round trip can be verified.
Imports System.Runtime.Serialization

''' <summary>
''' Represents the date.
''' </summary>
<Serializable()> _
Public Structure [Date]
#Region " Private Members "
    Implements ISerializable, IComparable
    ''' <summary>
    ''' Local ticks of 12:00 UTC on the stored day; zero in a default value, which IsEmpty reports.
    ''' </summary>
    Private _Ticks As Long
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Restores the raw ticks under key "d" as written, without normalising them again.
        _Ticks = info.GetValue("d", _Ticks.GetType)
    End Sub
    Private Sub Object_GetObjectData(ByVal info As SerializationInfo, _
                  ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        info.AddValue("d", _Ticks)
    End Sub
    Public Shared Function Now() As [Date]
        Dim d As [Date]
        Dim dd As DateTime = DateTime.Now
        ' Relabels the current local wall-clock ticks as UTC, so the local calendar day is kept.
        ' At UTC+2 and 01:00 local this stores today, where New(DateTime.Now.Ticks) would store
        ' yesterday.
        d._Ticks = New System.DateTime(dd.Ticks, DateTimeKind.Utc).Date.Add(TimeSpan.FromHours(12)).ToLocalTime.Ticks
        Return d
    End Function
#End Region

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' Nothing for a Long is 0, so only a value whose ticks are zero counts as empty.
            Return _Ticks = Nothing
        End Get
    End Property

    ''' <summary>
    ''' Creates date progressing from the local ticks
    ''' </summary>
    ''' <param name="Ticks">required</param>
    ''' <remarks>date is truncated from the time part after converting the local ticks into UTC</remarks>
    Public Sub New(ByVal Ticks As Long)
        ' Range is checked on the raw input, before any time-zone conversion.
        If Ticks < System.DateTime.MinValue.Ticks OrElse Ticks > System.DateTime.MaxValue.Ticks Then _
            Throw New Exception.Argument.OutOfRange(0, 0, 0)

        ' The day comes from the UTC side of the given local instant: at UTC+2, local 01:00 is
        ' 23:00 UTC of the previous day, so the previous day is stored.
        _Ticks = New System.DateTime(Ticks, DateTimeKind.Local).ToUniversalTime().Date.Add(TimeSpan.FromHours(12)).ToLocalTime.Ticks
    End Sub

    ''' <summary>
    ''' Creates local date from the year, month, day arguments.
    ''' </summary>
    ''' <param name="year">required</param>
    ''' <param name="month">required</param>
    ''' <param name="day">required</param>
    ''' <remarks>date is truncated from the time part after converting the UTC date into the local time zone</remarks>
    Public Sub New(ByVal year As Integer, ByVal month As Integer, ByVal day As Integer)
        ' An invalid year, month or day is rejected by System.DateTime itself; at UTC+2 the stored
        ' ticks read as 14:00 local on the given day.
        _Ticks = New System.DateTime(year, month, day, 12, 0, 0, 0, DateTimeKind.Utc).ToLocalTime.Ticks
    End Sub
    ''' <summary>
    ''' Creates date from the Local DateTime string representation
    ''' </summary>
    ''' <param name="localDateTime">required</param>
    ''' <remarks>date is truncated from the time part after converting the UTC date into the local time zone</remarks>
    Public Sub New(ByVal localDateTime As String)
        ' Parse uses the current culture. The parsed wall-clock day has its midnight relabelled as
        ' UTC, so, unlike New(Ticks), no UTC shift can move it to another day.
        _Ticks = New System.DateTime(System.DateTime.Parse(localDateTime).Date.Ticks, DateTimeKind.Utc).Add(TimeSpan.FromHours(12)).ToLocalTime.Ticks
    End Sub

    Public Function ToDateTime(ByVal TimeOfDay As TimeSpan) As DateTime
        ' The stored day is read on the UTC side and TimeOfDay is added as local time, so at
        ' UTC+2 TimeOfDay 08:00 gives 08:00 local on that day.
        Return New DateTime(New System.DateTime(New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks, DateTimeKind.Local).Add(TimeOfDay))
    End Function

    Public ReadOnly Property Ticks() As Long
        Get
            ' These raw ticks differ between time zones for the same day; use the operators or
            ' CompareTo to compare days.
            Return _Ticks
        End Get
    End Property
    Public ReadOnly Property DayOfWeek() As DayOfWeek
        Get
            ' Read on the UTC side, so it matches the day given to the constructors.
            Return New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.DayOfWeek
        End Get
    End Property
    Public ReadOnly Property DayOfYear() As Int32
        Get
            Return New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.DayOfYear
        End Get
    End Property

    Public Function ToBinary() As Long
        ' Sets bit 63; valid ticks never reach bit 62, so FromBinary can tell a tagged value from
        ' a plain tick count.
        Return _Ticks Or System.Int64.MinValue
    End Function
    Public Shared Function FromBinary(ByVal binaryValue As Long) As [Date]
        Dim d As [Date]
        ' Clears bits 63 and 62; the XOR then holds only the cleared bits, which must be exactly
        ' bit 63. A plain tick count (bit 63 clear) or a value with bit 62 set throws Illegal.
        d._Ticks = (&H3FFFFFFFFFFFFFFF And binaryValue)
        If (d._Ticks Xor binaryValue) <> System.Int64.MinValue Then Throw New Exception.Argument.Illegal(0, 0, 0)
        Return d
    End Function

    Public Function Subtract(ByVal [Date] As [Date]) As System.TimeSpan
        ' Both sides are cut to their UTC midnight, so the result is a whole number of days,
        ' positive when Me is the later day.
        Return New System.TimeSpan(New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks - New System.DateTime([Date]._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
    End Function
    Public Function Subtract(ByVal timeSpan As TimeSpan) As [Date]
        Subtract = Me
        ' Removes only the whole days of timeSpan by adding the remainder back. 30 hours subtracts
        ' 24 hours; -30 hours leaves a remainder of -6 hours (Mod keeps the dividend's sign), so
        ' it adds 24 hours. A span under one day leaves the date unchanged.
        Subtract._Ticks = _Ticks - timeSpan.Ticks + (timeSpan.Ticks Mod TimeSpan.TicksPerDay)
        ' The check runs on the result, so a day out of range throws instead of being returned.
        If Subtract._Ticks < System.DateTime.MinValue.Ticks OrElse Subtract._Ticks > System.DateTime.MaxValue.Ticks Then Throw New Exception.Argument.OutOfRange(0, 0, 0)
    End Function
    Public Function Subtract(ByVal days As Integer) As [Date]
        Subtract = Me
        ' CLng widens before multiplying so the Integer product cannot overflow; a negative days
        ' value moves forward.
        Subtract._Ticks = _Ticks - CLng(days) * TimeSpan.TicksPerDay
        If Subtract._Ticks < System.DateTime.MinValue.Ticks OrElse Subtract._Ticks > System.DateTime.MaxValue.Ticks Then Throw New Exception.Argument.OutOfRange(0, 0, 0)
    End Function

    Public Function Add(ByVal timeSpan As TimeSpan) As [Date]
        Add = Me
        ' Mod binds tighter than + and -, so only the whole-day part of timeSpan is added,
        ' truncated toward zero: 36 hours adds 24, 23 hours adds nothing.
        Add._Ticks = _Ticks + timeSpan.Ticks - timeSpan.Ticks Mod TimeSpan.TicksPerDay
        If Add._Ticks < System.DateTime.MinValue.Ticks OrElse Add._Ticks > System.DateTime.MaxValue.Ticks Then Throw New Exception.Argument.OutOfRange(0, 0, 0)
    End Function
    Public Function Add(ByVal days As Integer) As [Date]
        Add = Me
        ' Adds 24 hours of local ticks per day. Across a change of local offset the anchor drifts
        ' by that change (for example to 11:00 UTC), which still reads back as the intended UTC
        ' day.
        Add._Ticks = _Ticks + CLng(days) * TimeSpan.TicksPerDay
        If Add._Ticks < System.DateTime.MinValue.Ticks OrElse Add._Ticks > System.DateTime.MaxValue.Ticks Then Throw New Exception.Argument.OutOfRange(0, 0, 0)
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is [Date] Then
            Dim a As [Date] = obj
            ' Ordering is by UTC day only, so any two values on the same day compare as 0.
            Return New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks.CompareTo(New System.DateTime(a._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
        ElseIf TypeOf obj Is DateTime Then
            Dim a As DateTime = obj
            ' A Se DateTime is turned into a Date through its ToDate and then read the same way.
            Return New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks.CompareTo(New System.DateTime(a.ToDate._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
        ElseIf TypeOf obj Is System.DateTime Then
            Dim a As System.DateTime = obj
            ' Unspecified kind is rejected. A Local value is converted to UTC first, so 23:30
            ' local at UTC-2 compares as the next day.
            If a.Kind = DateTimeKind.Unspecified Then Throw New Exception.Argument.Illegal("DateTimeKind.Unspecified", 0, 0, 0)
            Return New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks.CompareTo(a.ToUniversalTime.Date.Ticks)
        Else
            ' Any other type throws, so a Date only compares against these three kinds.
            Throw New Se.Exception.Argument.Type(obj.GetType.Name, 0, 0, 0)
        End If
    End Function
    Public Overloads Function ToString() As String
        ' Formats the UTC day, the same day the comparisons use.
        Return New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.Date.ToString("yyyy.MM.dd")
    End Function
    Public Overloads Function ToString(ByVal format As String) As String
        Return New System.DateTime(_Ticks, DateTimeKind.Local).ToUniversalTime.Date.ToString(format)
    End Function

    Public Overloads Shared Operator +(ByVal [date] As [Date], ByVal add As TimeSpan) As [Date]
        ' These operators delegate to Add and Subtract, so a TimeSpan moves the date only by whole
        ' days, and Date minus Date gives whole days.
        Return [date].Add(add)
    End Operator
    Public Overloads Shared Operator -(ByVal [date] As [Date], ByVal subtract As TimeSpan) As [Date]
        Return [date].Subtract(subtract)
    End Operator
    Public Overloads Shared Operator -(ByVal [date] As [Date], ByVal subtract As [Date]) As TimeSpan
        Return [date].Subtract(subtract)
    End Operator
    Public Overloads Shared Operator =(ByVal [Date] As [Date], ByVal compareTo As [Date]) As Boolean
        ' Equality is by UTC day, so two Dates with different raw ticks, for instance after Add
        ' across an offset change, can still be equal.
        Return (New System.DateTime([Date]._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks = New System.DateTime(compareTo._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
    End Operator
    Public Overloads Shared Operator <>(ByVal [Date] As [Date], ByVal compareTo As [Date]) As Boolean
        Return (New System.DateTime([Date]._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks <> New System.DateTime(compareTo._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
    End Operator
    Public Overloads Shared Operator <(ByVal [Date] As [Date], ByVal compareTo As [Date]) As Boolean
        Return (New System.DateTime([Date]._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks < New System.DateTime(compareTo._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
    End Operator
    Public Overloads Shared Operator <=(ByVal [Date] As [Date], ByVal compareTo As [Date]) As Boolean
        Return (New System.DateTime([Date]._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks <= New System.DateTime(compareTo._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
    End Operator
    Public Overloads Shared Operator >(ByVal [Date] As [Date], ByVal compareTo As [Date]) As Boolean
        Return (New System.DateTime([Date]._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks > New System.DateTime(compareTo._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
    End Operator
    Public Overloads Shared Operator >=(ByVal [Date] As [Date], ByVal compareTo As [Date]) As Boolean
        Return (New System.DateTime([Date]._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks >= New System.DateTime(compareTo._Ticks, DateTimeKind.Local).ToUniversalTime.Date.Ticks)
    End Operator

End Structure
