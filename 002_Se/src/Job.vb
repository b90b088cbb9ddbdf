' Holds the state that the nested List and TimeList classes read and write directly: a key that
' falls back to the hash code, the owning list, and a 64-bit ordering value. That value packs a
' level and a sequence number in a List, and is a due time in ticks in a TimeList.
Partial Public Class Job

Private _NextTime As Long
Private _Delay As Integer

Private _JobList As Object

Public Sub New()
End Sub

Public Sub New(ByVal Key As Object)
    _Key = Key
End Sub

Public Property JobList() As Object
    Get
        Return _JobList
    End Get
    Private Set(ByVal value As Object)
        _JobList = value
    End Set
End Property

''' <summary> Next possible time of execution. </summary>
Protected Overridable ReadOnly Property NextTime() As Long
    Get
        Return _NextTime
    End Get
End Property

Public Overridable ReadOnly Property Level() As Byte
    Get
        If Not TypeOf _JobList Is Job.List Then
            Return 0
        Else
            Return CByte((_NextTime >> 55) And 255)
        End If
    End Get
End Property

Private _Key As Object
Public ReadOnly Property Key() As Object
    Get
        Return If(_Key, GetHashCode())
    End Get
End Property

End Class
