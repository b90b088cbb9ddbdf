Imports System.Globalization
Imports System.Security.Principal

''' <summary>
''' Permissions of the current Windows account: who is logged on, in which languages, and which
''' registered permissions (role names) the account holds. NorleVik.Permission wraps it for COM.
''' </summary>
Public Class Permission
    Implements IDisposable

    Private _Identity As WindowsIdentity
    Private _Principal As WindowsPrincipal
    Private _Languages As New List(Of CultureInfo)
    ''' <summary>
    ''' Role names by key, as Add registered them.
    ''' </summary>
    Private _Roles As New Dictionary(Of String, String)
    Private _IsDisposed As Boolean

    Public Event UserChanged()
    Public Event LanguageChanged()
    Public Event PermissionChanged()

    Public Sub New(ByVal LogOn As Boolean)
        If LogOn Then OnLogOn()
    End Sub

    ''' <summary>
    ''' Takes the current account; its languages are the UI culture and its parents, de-DE giving
    ''' de-DE and de.
    ''' </summary>
    Public Sub OnLogOn()
        _CheckDisposed()
        _Identity = WindowsIdentity.GetCurrent()
        _Principal = New WindowsPrincipal(_Identity)
        _Languages.Clear()
        Dim c As CultureInfo = CultureInfo.CurrentUICulture
        While c.Name <> CultureInfo.InvariantCulture.Name
            _Languages.Add(c)
            c = c.Parent
        End While
        _RaiseAll()
    End Sub

    Public Sub OnLogOff()
        _CheckDisposed()
        _Identity = Nothing
        _Principal = Nothing
        _Languages.Clear()
        _RaiseAll()
    End Sub

    ''' <summary>
    ''' "DOMAIN\user" on Windows; "" while logged off.
    ''' </summary>
    Public ReadOnly Property Account() As String
        Get
            _CheckDisposed()
            If _Identity Is Nothing Then Return ""
            Return _Identity.Name
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Dim s As String = Account
            Return s.Substring(s.LastIndexOf("\") + 1)
        End Get
    End Property

    ''' <summary>
    ''' The security identifier; where the runtime has none (Mono), the token, which is the user id.
    ''' </summary>
    Public ReadOnly Property AccountId() As String
        Get
            _CheckDisposed()
            If _Identity Is Nothing Then Return ""
            Try
                Return _Identity.User.Value
            Catch ex As NotImplementedException
                Return _Identity.Token.ToString()
            End Try
        End Get
    End Property

    Public ReadOnly Property LoginType() As Global.NorleVik.Login
        Get
            _CheckDisposed()
            Return If(_Identity Is Nothing, Global.NorleVik.Login.Default, Global.NorleVik.Login.WindowsNT)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As CultureInfo
        Get
            _CheckDisposed()
            If Index < 0 OrElse Index >= _Languages.Count Then Throw New Exception.Argument.OutOfRange(0, 0, 0)
            Return _Languages(Index)
        End Get
    End Property

    ''' <summary>
    ''' 0 while logged off, 1 for an account, 2 for an administrator.
    ''' </summary>
    Public ReadOnly Property Level() As Integer
        Get
            _CheckDisposed()
            If _Principal Is Nothing Then Return 0
            Return If(_Principal.IsInRole(WindowsBuiltInRole.Administrator), 2, 1)
        End Get
    End Property

    ''' <summary>
    ''' Registers the role PermissionId under Key; a Key already registered keeps its first role
    ''' and gives False.
    ''' </summary>
    Public Function Add(ByVal Key As String, ByVal PermissionId As String) As Boolean
        _CheckDisposed()
        If _Roles.ContainsKey(Key) Then Return False
        _Roles.Add(Key, PermissionId)
        RaiseEvent PermissionChanged()
        Return True
    End Function

    Public Function Grant(ByVal Key As String) As Boolean
        _CheckDisposed()
        If Not _Roles.ContainsKey(Key) Then Throw New Exception.Key.NotFound(0, 0, 0)
        If _Principal Is Nothing Then Return False
        Return _Principal.IsInRole(_Roles(Key))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _IsDisposed = True
        _Identity = Nothing
        _Principal = Nothing
        _Languages.Clear()
        _Roles.Clear()
    End Sub

    Private Sub _CheckDisposed()
        If _IsDisposed Then Throw New Exception.ObjectDisposed(0, 0, 0)
    End Sub

    Private Sub _RaiseAll()
        RaiseEvent UserChanged()
        RaiseEvent LanguageChanged()
        RaiseEvent PermissionChanged()
    End Sub
End Class
