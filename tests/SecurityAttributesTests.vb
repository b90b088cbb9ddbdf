Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Se.SecurityAttributes

''' <summary>Runs SecurityAttributes through the Win32 stand-in of stubs/win32.</summary>
Public Class SecurityAttributesTests
    Private Shared Function Unique(ByVal prefix As String) As String
        ' "N" formats the GUID as 32 hex digits with no dashes, so names differ between tests and
        ' runs.
        Return prefix & Guid.NewGuid().ToString("N")
    End Function

    Private Shared Function Registered() As Se.SecurityAttributes
        ' Several tests call this, so the same name is added more than once. The lookup uses the
        ' trimmed lower-case form, so "  test DESCRIPTOR " finds "Test Descriptor".
        Se.SecurityAttributes.Add("Test Descriptor", {1, 2, 3})
        Return New Se.SecurityAttributes("  test DESCRIPTOR ")
    End Function

    <Fact>
    Public Sub DescriptorsAreFoundByTrimmedLowerCaseName()
        ' Add takes raw bytes as well as a MutexSecurity object, and both lookups ignore case and
        ' outer spaces.
        Se.SecurityAttributes.Add("Bytes", New Byte() {1, 0, 4, 128})
        Se.SecurityAttributes.Add("Mutex Security", New MutexSecurity())
        Assert.NotEqual(IntPtr.Zero, New Se.SecurityAttributes(" BYTES").lp)
        Assert.NotEqual(IntPtr.Zero, New Se.SecurityAttributes("mutex security ").lp)
        Assert.NotEqual(IntPtr.Zero, Registered().lp)
        Assert.Throws(Of Se.Exception.Argument.NotFound)(Function() New Se.SecurityAttributes("never added"))
        ' Namespace builds prefix, name and an optional suffix: Global, "App" and ".lck" give
        ' "Global\App.lck".
        Assert.Equal("Global\App.lck", Se.SecurityAttributes.Namespace(KernelObject.Global, "App", ".lck"))
        Assert.Equal("Local\App", Se.SecurityAttributes.Namespace(KernelObject.Local, "App"))
    End Sub

    <Fact>
    Public Sub NamedMutex()
        Dim sa As Se.SecurityAttributes = Registered()
        Dim name As String = Unique("Local\mutex")
        ' CreateNew fails on an existing name, and CreateAlways fails there only when the third
        ' argument is True. OpenExisting succeeds only on an existing name and rejects True as an
        ' illegal argument.
        Assert.NotNull(sa.CreateMutex(name, Disposition.CreateNew))
        Assert.Throws(Of Se.Exception.Access.AlreadyExists)(Function() sa.CreateMutex(name, Disposition.CreateNew))
        Assert.Throws(Of Se.Exception.Access.AlreadyExists)(Function() sa.CreateMutex(name, Disposition.CreateAlways, True))
        Assert.NotNull(sa.CreateMutex(name, Disposition.CreateAlways))
        Assert.NotNull(sa.CreateMutex(name, Disposition.OpenExisting))
        ' Assert.Throws returns the exception, so its ErrNumber can be compared directly.
        Assert.Equal(2, Assert.Throws(Of Se.Exception.Api)(Function() sa.CreateMutex(Unique("none"), Disposition.OpenExisting)).ErrNumber)
        Assert.Throws(Of Se.Exception.Argument.Illegal)(Function() sa.CreateMutex(name, Disposition.OpenExisting, True))
    End Sub

    <Fact>
    Public Sub NamedEvents()
        ' Built without a descriptor name. Events follow the same disposition rules as the mutex.
        Dim sa As New Se.SecurityAttributes()
        Dim auto As String = Unique("auto")
        Dim manual As String = Unique("manual")
        Assert.NotNull(sa.CreateAutoResetEvent(auto, Disposition.CreateNew, True))
        Assert.NotNull(sa.CreateManualResetEvent(manual, Disposition.CreateNew))
        Assert.Throws(Of Se.Exception.Access.AlreadyExists)(Function() sa.CreateAutoResetEvent(auto, Disposition.CreateNew))
        Assert.Throws(Of Se.Exception.Access.AlreadyExists)(Function() sa.CreateManualResetEvent(manual, Disposition.CreateNew))
        Assert.NotNull(sa.CreateAutoResetEvent(auto, Disposition.OpenExisting))
        Assert.NotNull(sa.CreateManualResetEvent(manual, Disposition.CreateAlways))
        Assert.Equal(2, Assert.Throws(Of Se.Exception.Api)(Function() sa.CreateManualResetEvent(Unique("none"), Disposition.OpenExisting)).ErrNumber)
        Assert.Throws(Of Se.Exception.Argument.Illegal)(Function() sa.CreateAutoResetEvent(auto, Disposition.OpenExisting, True))
        ' A name taken by a mutex is no event.
        Dim taken As String = Unique("taken")
        sa.CreateMutex(taken, Disposition.CreateNew)
        ' A name held by a mutex cannot be taken by an event even with CreateAlways.
        Assert.Equal(6, Assert.Throws(Of Se.Exception.Api)(Function() sa.CreateAutoResetEvent(taken, Disposition.CreateAlways)).ErrNumber)
    End Sub

    <Fact>
    Public Sub EmptyFileOfTheAskedSize()
        Dim sa As Se.SecurityAttributes = Registered()
        Dim file As String = Path.Combine(Path.GetTempPath(), Unique("empty"))
        Try
            ' Both the returned object and the file on disk report 12345 bytes.
            Assert.Equal(12345L, sa.CreateEmptyFile(file, 12345).Length)
            Assert.Equal(12345L, New FileInfo(file).Length)
            ' Creating over an existing file is an Api error. A missing folder is rejected as an
            ' illegal argument before any Api error.
            Assert.Equal(80, Assert.Throws(Of Se.Exception.Api)(Function() sa.CreateEmptyFile(file, 1)).ErrNumber)
            Assert.Throws(Of Se.Exception.Argument.Illegal)(Function() sa.CreateEmptyFile(Path.Combine(Path.GetTempPath(), Unique("no folder"), "f"), 1))
        Finally
            ' The file is deleted even when an assertion fails.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub RegistryKeyIsCreatedOnce()
        Dim sa As Se.SecurityAttributes = Registered()
        Dim name As String = Unique("SeTest")
        Try
            ' The nested path, parent key included, is made in one call. Using closes the key
            ' before it is read back.
            Using key As RegistryKey = sa.CreateRegistryKey(Registry.CurrentUser, name & "\Sub Key")
                key.SetValue("v", 7)
            End Using
            Assert.Equal(7, Registry.CurrentUser.OpenSubKey(name & "\Sub Key").GetValue("v"))
            Assert.Throws(Of Se.Exception.Access.AlreadyExists)(Function() sa.CreateRegistryKey(Registry.CurrentUser, name & "\Sub Key"))
            Using parent As RegistryKey = Registry.CurrentUser.OpenSubKey(name, True)
                Assert.NotNull(sa.CreateRegistryKey(parent, "Second"))
            End Using
            ' Registry key names ignore case, so "second" finds "Second".
            Assert.NotNull(Registry.CurrentUser.OpenSubKey(name & "\second"))
            ' A null parent or an empty name both raise Argument.Null.
            Assert.Throws(Of Se.Exception.Argument.Null)(Function() sa.CreateRegistryKey(Nothing, name))
            Assert.Throws(Of Se.Exception.Argument.Null)(Function() sa.CreateRegistryKey(Registry.CurrentUser, ""))
        Finally
            ' With False, DeleteSubKeyTree does not throw if the key is absent.
            Registry.CurrentUser.DeleteSubKeyTree(name, False)
        End Try
    End Sub

    <Fact>
    Public Sub RsaFromTheRegisteredBlock()
        Dim rsa As New RSACryptoServiceProvider(512)
        Dim xml As Byte() = Text.Encoding.UTF8.GetBytes(rsa.ToXmlString(True))
        ' The upper bound xml.Length + 7 gives xml.Length + 8 bytes. The length goes in bytes 0 to
        ' 3, bytes 4 to 7 stay zero, and the UTF-8 XML starts at 8; 600 XML bytes make a 608-byte
        ' block.
        Dim block(xml.Length + 7) As Byte
        BitConverter.GetBytes(xml.Length).CopyTo(block, 0)
        xml.CopyTo(block, 8)
        Se.SecurityAttributes.Add("rsa", block)
        ' Comparing XML with private parts shows the full key comes back from the block.
        Assert.Equal(rsa.ToXmlString(True), New Se.SecurityAttributes("RSA").CreateRsa().ToXmlString(True))
    End Sub
End Class
