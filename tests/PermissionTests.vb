Imports System.Globalization
Imports System.Threading

Public Class PermissionTests
    ''' <summary>The primary group of the account running the tests.</summary>
    Private Shared Function OwnGroup() As String
        ' "id -gn" prints the name of the primary group, and Trim drops the trailing newline.
        Using p As Process = Process.Start(New ProcessStartInfo("id", "-gn") With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Return p.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    ''' <summary>Creates the class as a COM client does, with de-DE as the UI culture.</summary>
    Private Shared Function Create() As Object
        ' The culture is set before creation. The test then expects "deu" at indices 0 and 1.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-DE")
        ' p is an Object created by ProgID, so its members are bound late, as a COM client would
        ' call them.
        Return CreateObject("NorleVik.Permission")
    End Function

    <Fact>
    Public Sub ComClientSeesTheAccount()
        Dim p As Object = Create()
        Assert.Equal(Environment.UserName, p.Name)
        Assert.EndsWith(Environment.UserName, CStr(p.Account))
        Assert.NotEqual("", CStr(p.AccountId))
        Assert.Equal(NorleVik.Login.WindowsNT, CType(p.LoginType, NorleVik.Login))
        ' The expected Level is 2 for root and 1 for any other account.
        Assert.Equal(If(Environment.UserName = "root", 2, 1), CInt(p.Level))
        Assert.Equal("deu", p.ThreeLetterISOLanguageName(0))
        Assert.Equal("deu", p.ThreeLetterISOLanguageName(1))
        ' Index 2 gives Nothing rather than an error.
        Assert.Null(p.ThreeLetterISOLanguageName(2))
        p.Close()
    End Sub

    <Fact>
    Public Sub LogOffAndOnRaiseTheEvents()
        Dim p As New NorleVik.Permission
        Dim seen As New List(Of String)
        AddHandler p.UserChanged, Sub() seen.Add("User")
        AddHandler p.LanguageChanged, Sub() seen.Add("Language")
        AddHandler p.PermissionChanged, Sub() seen.Add("Permission")
        p.OnLogOff()
        ' Log-off raises User, Language, Permission in that order. It clears the account fields to
        ' "" and the level to 0, and log-on raises the same three again, making six.
        Assert.Equal({"User", "Language", "Permission"}, seen)
        Assert.Equal({"", "", ""}, {p.Account, p.Name, p.AccountId})
        Assert.Equal(NorleVik.Login.Default, p.LoginType)
        Assert.Equal(0, p.Level)
        Assert.Null(p.ThreeLetterISOLanguageName(0))
        p.OnLogOn()
        Assert.Equal(6, seen.Count)
        Assert.Equal(Environment.UserName, p.Name)
    End Sub

    <Fact>
    Public Sub GrantFollowsTheGroups()
        Dim p As Object = Create()
        ' Add is true for a new name and false for an existing name, even with another group.
        ' Grant is true only for the group the account is in, throws for an unknown name, and is
        ' false after log-off.
        Assert.True(p.Add("own", OwnGroup()))
        Assert.True(p.Add("other", "no-such-group-here"))
        Assert.False(p.Add("own", "no-such-group-here"))
        Assert.True(p.Grant("own"))
        Assert.False(p.Grant("other"))
        Assert.Throws(Of Se.Exception.Key.NotFound)(Function() p.Grant("unknown"))
        p.OnLogOff()
        Assert.False(p.Grant("own"))
    End Sub

    <Fact>
    Public Sub CallsAfterCloseFail()
        Dim p As New NorleVik.Permission
        p.Close()
        Assert.Throws(Of Se.Exception.ObjectDisposed)(Function() p.Account)
        Assert.Throws(Of Se.Exception.ObjectDisposed)(Sub() p.OnLogOn())
        ' After Close, Account and OnLogOn throw, while ThreeLetterISOLanguageName still returns
        ' Nothing.
        Assert.Null(p.ThreeLetterISOLanguageName(0))
    End Sub
End Class
