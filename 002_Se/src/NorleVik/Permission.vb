' Exposes an Se.Permission object to COM clients through a class with fixed GUIDs and dispatch
' IDs. The constructor sets up Se.Monitor and creates the single wrapped instance that every
' property and method forwards to. Nearly every member logs a failure to Se.Monitor and rethrows
' it, so COM callers still see the error; the language lookup instead returns Nothing on any
' failure. Events from the wrapped object are re-raised unchanged, and Close disposes it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace Global.NorleVik
<ComClass(Permission.ClassId, Permission.InterfaceId, Permission.EventsId)> _
Public Class Permission

    Public Sub New()
        MyBase.New()
        ' Monitor is set up before the wrapped object is created because every logging catch block
        ' in this class writes to it.
        Se.Monitor.Initialize()
        SePermission = New Se.Permission(True)
    End Sub

#Region " Declarations "

    ''' <summary>
    ''' COM clients find the class, its interface and its event interface by these GUIDs, so they
    ''' must stay fixed once registered.
    ''' </summary>
    Public Const ClassId As String = "914AEF33-23B2-4A49-BC09-EFEB2E34C120"
    Public Const InterfaceId As String = "5328DF67-034C-43F2-95E9-9695C6FE1220"
    Public Const EventsId As String = "F5789547-3CB2-4f3C-A68A-8DE7310B7020"

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to this instance's events.
    ''' </summary>
    Private WithEvents SePermission As Se.Permission

#End Region

#Region " Events "

    ''' <summary>
    ''' These dispatch IDs belong to the event interface, so they may repeat the numbers used by
    ''' properties and methods.
    ''' </summary>
    <DispId(1)> Public Event LanguageChanged()
    <DispId(2)> Public Event PermissionChanged()
    <DispId(3)> Public Event UserChanged()

#End Region

#Region " Public Properties "

    <DispId(1)> ReadOnly Property AccountId() As String
        Get
            Try
                Return SePermission.AccountId
            Catch ex As Exception
                Se.Monitor.Write(ex)
                Throw
            End Try
        End Get
    End Property

    <DispId(2)> ReadOnly Property Account() As String
        Get
            Try
                Return SePermission.Account
            Catch ex As Exception
                Se.Monitor.Write(ex)
                Throw
            End Try
        End Get
    End Property

    <DispId(3)> ReadOnly Property Name() As String
        Get
            Try
                Return SePermission.Name
            Catch ex As Exception
                Se.Monitor.Write(ex)
                Throw
            End Try
        End Get
    End Property

    <DispId(4)> ReadOnly Property LoginType() As Login
        Get
            Try
                Return SePermission.LoginType
            Catch ex As Exception
                Se.Monitor.Write(ex)
                Throw
            End Try
        End Get
    End Property

    <DispId(5)> Function ThreeLetterISOLanguageName(ByVal Index As Integer) As String
        Try
            ' Any exception, including one from a bad Index, is swallowed without logging and
            ' becomes Nothing.
            Return SePermission(Index).ThreeLetterISOLanguageName
        Catch
            Return Nothing
        End Try
    End Function

    <DispId(6)> ReadOnly Property Level() As Integer
        Get
            Try
                Return SePermission.Level
            Catch ex As Exception
                Se.Monitor.Write(ex)
                Throw
            End Try
        End Get
    End Property

#End Region

#Region " Public Methods "

    <DispId(7)> Function Add(ByVal Key As String, ByVal PermissionId As String) As Boolean
        Try
            Return SePermission.Add(Key, PermissionId)
        Catch ex As Exception
            Se.Monitor.Write(ex)
            Throw
        End Try
    End Function

    <DispId(8)> Function Grant(ByVal Key As String) As Boolean
        Try
            Return SePermission.Grant(Key)
        Catch ex As Exception
            Se.Monitor.Write(ex)
            Throw
        End Try
    End Function

    <DispId(9)> Sub OnLogOn()
        Try
            SePermission.OnLogOn()
        Catch ex As Exception
            Se.Monitor.Write(ex)
            Throw
        End Try
    End Sub

    <DispId(10)> Sub OnLogOff()
        Try
            SePermission.OnLogOff()
        Catch ex As Exception
            Se.Monitor.Write(ex)
            Throw
        End Try
    End Sub

    <DispId(11)> Sub Close()
        Try
            ' Disposes the wrapped object created in the constructor; this class holds no other
            ' resource.
            SePermission.Dispose()
        Catch ex As Exception
            Se.Monitor.Write(ex)
            Throw
        End Try
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Each handler only relays the event, passing no arguments because the events declare none.
    ''' </summary>
    Private Sub SePermission_LanguageChanged() Handles SePermission.LanguageChanged
        RaiseEvent LanguageChanged()
    End Sub

    Private Sub SePermission_PermissionChanged() Handles SePermission.PermissionChanged
        RaiseEvent PermissionChanged()
    End Sub

    Private Sub SePermission_UserChanged() Handles SePermission.UserChanged
        RaiseEvent UserChanged()
    End Sub

#End Region

End Class

#Region " Introdouced Types "

<ComVisible(True)> _
Public Enum Login
    ''' <summary>
    ''' Values are explicit so COM clients see stable numbers, 0 through 2.
    ''' </summary>
    [Default] = 0
    Community = 1
    WindowsNT = 2
End Enum

#End Region

End Namespace
