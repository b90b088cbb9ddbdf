Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' RoundTrip is shared by DateTests and ExceptionTests to check that a value survives binary
''' serialization.
''' </summary>
Public Module Serial
    ''' <summary>Writes o with the BinaryFormatter and reads it back.</summary>
    Public Function RoundTrip(Of T)(ByVal o As Object) As T
        Dim f As New BinaryFormatter
        Using m As New MemoryStream
            f.Serialize(m, o)
            ' The stream is rewound before reading, since Deserialize starts at the current
            ' position, which is the end after Serialize.
            m.Position = 0
            Return CType(f.Deserialize(m), T)
        End Using
    End Function
End Module

Public Class DateTests
    <Fact>
    Public Sub DayArithmeticFormatAndParts()
        Dim d As New Se.Date(2024, 2, 28)
        ' 2024 is a leap year, so 28 Feb + 2 days gives 1 Mar. Its day of year is 31 + 29 + 1 =
        ' 61.
        Assert.Equal("2024.03.01", d.Add(2).ToString())
        Assert.Equal(DayOfWeek.Friday, d.Add(2).DayOfWeek)
        Assert.Equal(61, d.Add(2).DayOfYear)
        ' Only whole days of a span count, in both directions.
        Assert.Equal("2024.02.29", (d + New TimeSpan(1, 23, 0, 0)).ToString())
        ' 2 days 5 hours subtracts only the 2 whole days: 28 - 2 = 26.
        Assert.Equal("2024.02.26", (d - New TimeSpan(2, 5, 0, 0)).ToString())
        Assert.Equal("2024.02.27", d.Subtract(1).ToString())
        ' 28 Feb 2024 to 28 Feb 2025 includes 29 Feb, which gives 366 days.
        Assert.Equal(TimeSpan.FromDays(366), New Se.Date(2025, 2, 28) - d)
        ' The parsed time of day is dropped, so 23:30 stays on the 28th.
        Assert.Equal("2024.02.28", New Se.Date("2024-02-28 23:30").ToString("yyyy.MM.dd"))
    End Sub

    <Fact>
    Public Sub ComparesWithDatesAndTimes()
        Dim d As New Se.Date(2024, 5, 10)
        Assert.True(d < d.Add(1) AndAlso d.Add(1) > d AndAlso d <= d AndAlso d >= d AndAlso d <> d.Add(1))
        ' A Date made from ticks one hour later still equals d, because only the day counts.
        Assert.True(d = New Se.Date(d.Ticks + TimeSpan.TicksPerHour))
        Assert.Equal(0, d.CompareTo(New Se.Date(2024, 5, 10)))
        Assert.Equal(-1, d.CompareTo(New System.DateTime(2024, 5, 11, 0, 0, 0, DateTimeKind.Utc)))
        Assert.Equal(1, d.CompareTo(New Se.DateTime(New System.DateTime(2024, 5, 9, 12, 0, 0, DateTimeKind.Local))))
        ' A System.DateTime of unspecified kind is refused as Illegal, while a value of a wrong
        ' type such as a string raises Type.
        Assert.Throws(Of Se.Exception.Argument.Illegal)(Function() d.CompareTo(New System.DateTime(2024, 5, 10)))
        Assert.Throws(Of Se.Exception.Argument.Type)(Function() d.CompareTo("2024.05.10"))
    End Sub

    <Fact>
    Public Sub RangeErrors()
        Dim last As New Se.Date(9999, 12, 31)
        Assert.Throws(Of Se.Exception.Argument.OutOfRange)(Function() last.Add(1))
        Assert.Throws(Of Se.Exception.Argument.OutOfRange)(Function() last.Add(TimeSpan.FromDays(1)))
        Assert.Throws(Of Se.Exception.Argument.OutOfRange)(Function() New Se.Date(1, 1, 1).Subtract(2))
        ' Negative ticks are rejected like days outside 1 Jan 1 to 31 Dec 9999.
        Assert.Throws(Of Se.Exception.Argument.OutOfRange)(Function() New Se.Date(-1L))
    End Sub

    <Fact>
    Public Sub BinaryAndSerialization()
        Dim d As New Se.Date(2020, 7, 4)
        Assert.Equal(d.Ticks, Se.Date.FromBinary(d.ToBinary()).Ticks)
        ' FromBinary takes only the ToBinary form; raw Ticks are refused.
        Assert.Throws(Of Se.Exception.Argument.Illegal)(Function() Se.Date.FromBinary(d.Ticks))
        Assert.Equal(d.Ticks, RoundTrip(Of Se.Date)(d).Ticks)
        ' A default Date reports IsEmpty, while a constructed one does not.
        Assert.True(New Se.Date().IsEmpty)
        Assert.False(d.IsEmpty)
    End Sub

    <Fact>
    Public Sub DateTimeGivesItsDay()
        ' Local time is two hours ahead of UTC on that day.
        Dim zone As String = Environment.GetEnvironmentVariable("TZ")
        ' TZ is switched for the test and restored in Finally. ClearCachedData makes TimeZoneInfo
        ' read the zone again after each change.
        Environment.SetEnvironmentVariable("TZ", "Europe/Berlin")
        TimeZoneInfo.ClearCachedData()
        Try
            Dim d As New Se.Date(2023, 8, 15)
            ' ToDateTime(8 h) on 15 Aug yields 08:00 local time on that day.
            Assert.Equal(New System.DateTime(2023, 8, 15, 8, 0, 0), New System.DateTime(d.ToDateTime(TimeSpan.FromHours(8)).Ticks))
            For Each h As Integer In {0, 1, 12, 23}
                ' Times from 00:59 to 23:59 all map back to the same calendar day.
                Assert.True(d.ToDateTime(TimeSpan.FromHours(h) + TimeSpan.FromMinutes(59)).ToDate() = d)
            Next
        Finally
            Environment.SetEnvironmentVariable("TZ", zone)
            TimeZoneInfo.ClearCachedData()
        End Try
        Assert.Equal(System.DateTime.Now.Date, New System.DateTime(Se.DateTime.Now.Ticks).Date)
    End Sub

    <Fact>
    Public Sub PerformanceCounterCountsHundredNanoseconds()
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Dim a As Long = Se.DateTime.PerformanceCounter()
        Threading.Thread.Sleep(50)
        Dim b As Long = Se.DateTime.PerformanceCounter()
        Dim elapsed As Long = sw.Elapsed.Ticks
        ' The 50 ms sleep is at least 500000 units. The upper bound is the Stopwatch's own elapsed
        ' TimeSpan ticks plus 1 ms of slack.
        Assert.InRange(b - a, 500000L, elapsed + 10000L)
    End Sub
End Class
