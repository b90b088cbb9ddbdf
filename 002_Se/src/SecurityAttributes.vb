' Registers raw security descriptor bytes under names and wraps each in a SECURITY_ATTRIBUTES
' block in unmanaged memory. It then uses one such block to create Win32 mutexes, events, registry
' keys and files with that security. Add builds the block and stores its address in a shared name
' table. The constructor looks a name up and keeps that address, which lp hands to each native
' create call, so Add for a name must run before New for it. The Create methods either wrap the
' native handle in the matching managed type or reopen the object through the managed API, and
' CreateRsa reads an XML RSA key back out of the registered bytes.
Imports System.Security, System.Security.AccessControl, System.Threading, System.Runtime.InteropServices, Microsoft.Win32.SafeHandles, System.IO, Microsoft.Win32

Public Structure SecurityAttributes
	' Interop Class als Variable zum Kapseln nicht mgl, da ggf. Pointer benötigt
	Private _Value As IntPtr

	''' <summary>
	''' Shared map from trimmed, lower-cased name to the address of that name's block, created by
	''' the first Add; a repeated Add under the same name replaces the stored address.
	''' </summary>
	Private Shared _Items As Hashtable
	''' <summary>
	''' _MemPtr is the current 64 KiB unmanaged block and _MemBot the offset of its lowest used
	''' byte, so blocks are carved from the top downward; _MemBot starts at 0, so the first Add
	''' allocates.
	''' </summary>
	Private Shared _MemPtr As IntPtr
	Private Shared _MemBot As Long

	''' <summary>
	''' Reported by a successful create that opened an existing named object; the Create methods use
	''' it to tell a fresh object from an opened one.
	''' </summary>
	Private Const ERROR_ALREADY_EXISTS As Integer = 183
	Private Const INVALID_HANDLE_VALUE As Integer = -1

	Private Const EVENT_ALL_ACCESS As Integer = &H1F0003
	Private Const MUTEX_ALL_ACCESS As Integer = &H1F0001

	<DllImport("kernel32.dll", EntryPoint:="CreateEvent", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _CreateEvent( _
		ByVal lpSecurityAttributes As IntPtr, ByVal bManualReset As Boolean, ByVal bInitialState As Boolean, ByVal lpName As String) As SafeWaitHandle
	End Function

	<DllImport("kernel32.dll", EntryPoint:="OpenEvent", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _OpenEvent(ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Boolean, ByVal lpName As String) As SafeWaitHandle
	End Function

	<DllImport("kernel32.dll", EntryPoint:="CreateMutex", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _CreateMutex( _
		ByVal lpSecurityAttributes As IntPtr, ByVal bInitialOwner As Boolean, ByVal lpName As String) As SafeWaitHandle
	End Function

	<DllImport("kernel32.dll", EntryPoint:="OpenMutex", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _OpenMutex( _
		ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Boolean, ByVal lpName As String) As SafeWaitHandle
	End Function

	<DllImport("advapi32.dll", EntryPoint:="RegCreateKeyEx", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _RegCreateKeyEx(ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal Reserved As Integer, ByVal lpClass As String, ByVal dwOptions As Integer, ByVal samDesired As Integer, ByVal lpSecurityAttributes As IntPtr, ByRef phkResult As IntPtr, ByRef lpdwDisposition As Integer) As Integer
	End Function

	<DllImport("advapi32.dll", EntryPoint:="RegCloseKey", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _RegCloseKey(ByVal hKey As IntPtr) As Integer
	End Function

	<DllImport("kernel32.dll", EntryPoint:="CreateFile", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _CreateFile( _
		ByVal lpFileName As String, _
		ByVal dwDesiredAccess As Integer, _
		ByVal dwShareMode As Integer, _
		ByVal lpSecurityAttributes As IntPtr, _
		ByVal dwCreationDisposition As Integer, _
		ByVal dwFlagsAndAttributes As Integer, _
		ByVal hTemplateFile As Integer) As SafeFileHandle
	End Function

	<DllImport("kernel32.dll", EntryPoint:="SetEndOfFile", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _SetEndOfFile(ByVal hHandle As SafeFileHandle) As Boolean
	End Function

	<DllImport("kernel32.dll", EntryPoint:="SetFilePointerEx", CharSet:=CharSet.Unicode, SetLastError:=True)> _
	Private Shared Function _SetFilePointerEx(ByVal hHandle As SafeFileHandle, ByVal lDistanceToMove As Long, ByRef lpNewFilePointer As Long, ByVal dwMoveMethod As Integer) As Boolean
	End Function

	' Flags for CreateFile - "CreationDisposition"
	Private Const CREATE_NEW As Integer = 1
	Private Const FILE_BEGIN As Integer = 0

	Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
	Private Const GENERIC_WRITE As Integer = &H40000000
	Private Const GENERIC_READ As Integer = &H80000000

	' ----disposition (CreationDisposition)
	Public Enum Disposition
		CreateNew = 1
		CreateAlways = 2
		OpenExisting = 3
	End Enum

	'----kernel-object namespace
	Public Enum KernelObject
		[Global] = 0
		[Local] = 1
		[Session] = 2
	End Enum

	Public Shared Sub Add(ByVal name As String, ByVal SecurityDescriptor As ObjectSecurity)
		Add(name, SecurityDescriptor.GetSecurityDescriptorBinaryForm)
	End Sub

	''' <summary>
	''' Packs each integer into 4 bytes in BitConverter's machine order, so 3 integers give a
	''' 12-byte array that is registered as the descriptor; Marshal.SizeOf(c) is the size of an
	''' Integer, 4.
	''' </summary>
	Public Shared Sub Add(ByVal name As String, ByVal i() As Integer)
		Dim c As Integer = Marshal.SizeOf(c) * i.Length

		Dim b(c - 1) As Byte

		For j As Integer = 0 To i.Length - 1
			Dim ByteAry() As Byte = BitConverter.GetBytes(i(j))
			For jj As Integer = 0 To 3
				b(j * 4 + jj) = ByteAry(jj)
			Next
		Next

		Add(name, b)
	End Sub

	' Setzt eine SecurityDescriptor voraus, da sonst das Handle NULL ist
	Public Shared Sub Add(ByVal name As String, ByVal SecurityDescriptor() As Byte)
		If (_Items Is Nothing) Then _Items = New Hashtable

		Dim pMem As IntPtr

		If (IntPtr.Size = 4) Then
			' The 32-bit header is 12 bytes, and the total is rounded up to a multiple of 8: a
			' 20-byte descriptor gives 20+12+7=39, And -8 = 32.
			Dim structLen As Integer = (SecurityDescriptor.Length + 12 + 7) And -8 '8-Byte Byteboundary

			' The three integers are the header fields nLength, lpSecurityDescriptor and
			' bInheritHandle, with inheritance left off.
			Dim data(2) As Integer
			data(0) = 12 'Nur diese koennen verschiedene Werte haben
			data(1) = 0
			data(2) = 0

			' When the space left below _MemBot is too small, a fresh 64 KiB block is taken and
			' carving restarts at its top; earlier blocks are not freed, since registered
			' addresses may point into them.
			If (structLen > _MemBot) Then
				_MemPtr = Marshal.AllocHGlobal(65536)
				_MemBot = 65536
			End If
			_MemBot -= structLen

			' Example: a first Add of a 32-byte block sets _MemBot to 65504, so the block sits at
			' _MemPtr+65504 and its descriptor bytes at +12.
			pMem = New IntPtr(_MemPtr.ToInt32 + _MemBot)

			' lpSecurityDescriptor points directly behind the header, where the descriptor bytes
			' are copied next.
			data(1) = pMem.ToInt32 + data(0)

			Marshal.Copy(data, 0, pMem, data.Length)
			Marshal.Copy(SecurityDescriptor, 0, New IntPtr(pMem.ToInt32 + 12), SecurityDescriptor.Length)
		ElseIf (IntPtr.Size = 8) Then
			' On 64-bit the header is 24 bytes: the 4-byte length padded to 8, the 8-byte pointer,
			' and the 4-byte inherit flag padded to 8, with one Long per slot and nLength in the
			' low half of the first.
			Dim structLen As Integer = (SecurityDescriptor.Length + 24 + 7) And -8 '8-Byte Byteboundary

			Dim data(2) As Long
			data(0) = 24 'Nur diese koennen verschiedene Werte haben
			data(1) = 0
			data(2) = 0

			If (structLen > _MemBot) Then
				_MemPtr = Marshal.AllocHGlobal(65536)
				_MemBot = 65536
			End If
			_MemBot -= structLen

			pMem = New IntPtr(_MemPtr.ToInt64 + _MemBot)

			data(1) = pMem.ToInt64 + data(0)

			Marshal.Copy(data, 0, pMem, data.Length)
			Marshal.Copy(SecurityDescriptor, 0, New IntPtr(pMem.ToInt64 + 24), SecurityDescriptor.Length)
		Else
			' A header layout exists only for 4- and 8-byte pointers.
			Throw New Exception.Unexpected
		End If

		' The key is normalised exactly as New normalises its lookup, so " Foo " and "foo" name
		' the same entry.
		_Items(name.Trim.ToLower) = pMem
	End Sub

	''' <summary>
	''' Address of the block selected by New, passed as lpSecurityAttributes to each native create
	''' call.
	''' </summary>
	Public ReadOnly Property lp() As IntPtr
		Get
			Return _Value
		End Get
	End Property

	''' <summary>
	''' Prefixes a kernel object name with the enum member's name: Local, "Obj", ".x" gives
	''' "Local\Obj.x".
	''' </summary>
	Public Shared Function [Namespace](ByVal eTyp As KernelObject, ByVal Name As String, Optional ByVal Extension As String = "") As String
		Return [Enum].GetName(eTyp.GetType, eTyp) & "\" & Name & Extension
	End Function

	''' <summary>
	''' The address is copied at construction, so a later Add under the same name does not change
	''' this instance.
	''' </summary>
	Public Sub New(ByVal name As String)
		If _Items IsNot Nothing AndAlso _Items.ContainsKey(name.Trim.ToLower) Then
		Else
			Throw New Exception.Argument.NotFound
		End If
		_Value = CType(_Items(name.Trim.ToLower), IntPtr)
	End Sub

	Public Function CreateMutex(ByVal Name As String, ByVal CreationDisposition As Disposition, Optional ByVal InitialOwner As Boolean = False) As System.Threading.Mutex
		' Opening an existing mutex cannot also take ownership, so that combination is refused
		' before any native call.
		If InitialOwner And CreationDisposition = Disposition.OpenExisting Then Throw New Exception.Argument.Illegal("InitialState")

		Dim sh As SafeWaitHandle

		If CreationDisposition = Disposition.OpenExisting Then
			sh = _OpenMutex(MUTEX_ALL_ACCESS, False, Name)
		Else
			sh = _CreateMutex(lp, InitialOwner, Name)
		End If
		' Read right after the native call, before anything can overwrite it; it is needed both
		' for a failed call and for spotting an existing object.
		Dim iApiError As Integer = Marshal.GetLastWin32Error

		If sh.IsInvalid Then
			Throw New Exception.Api(iApiError)
		ElseIf iApiError = ERROR_ALREADY_EXISTS AndAlso (InitialOwner Or CreationDisposition = Disposition.CreateNew) Then
			sh.Close()
			Throw New Exception.Access.AlreadyExists(iApiError)
		End If

		' The managed Mutex serves only as a wrapper: its own unnamed handle is closed and
		' replaced by the native one, which it then releases on Dispose.
		Dim m As New System.Threading.Mutex(InitialOwner)
		m.SafeWaitHandle.Close()
		m.SafeWaitHandle = sh

		Return m
	End Function

	''' <summary>
	''' Same flow as CreateMutex with bManualReset False; with CreateAlways an existing event is
	''' opened and InitialState does not change it.
	''' </summary>
	Public Function CreateAutoResetEvent(ByVal Name As String, ByVal CreationDisposition As Disposition, Optional ByVal InitialState As Boolean = False) As System.Threading.AutoResetEvent
		If InitialState And CreationDisposition = Disposition.OpenExisting Then Throw New Exception.Argument.Illegal("InitialState")

		Dim sh As SafeWaitHandle

		If CreationDisposition = Disposition.OpenExisting Then
			sh = _OpenEvent(EVENT_ALL_ACCESS, False, Name)
		Else
			sh = _CreateEvent(lp, False, InitialState, Name)
		End If

		Dim iApiError As Integer = Marshal.GetLastWin32Error

		If sh.IsInvalid Then
			Throw New Exception.Api(iApiError)
		ElseIf iApiError = ERROR_ALREADY_EXISTS AndAlso CreationDisposition = Disposition.CreateNew Then
			sh.Close()
			Throw New Exception.Access.AlreadyExists(iApiError)
		End If

		Dim m As New System.Threading.AutoResetEvent(InitialState)
		m.SafeWaitHandle.Close()
		m.SafeWaitHandle = sh

		Return m
	End Function

	''' <summary>
	''' Same as CreateAutoResetEvent, except that bManualReset is True and the wrapper is a
	''' ManualResetEvent.
	''' </summary>
	Public Function CreateManualResetEvent(ByVal Name As String, ByVal CreationDisposition As Disposition, Optional ByVal InitialState As Boolean = False) As System.Threading.ManualResetEvent
		If InitialState And CreationDisposition = Disposition.OpenExisting Then Throw New Exception.Argument.Illegal("InitialState")

		Dim sh As SafeWaitHandle

		If CreationDisposition = Disposition.OpenExisting Then
			sh = _OpenEvent(EVENT_ALL_ACCESS, False, Name)
		Else
			sh = _CreateEvent(lp, True, InitialState, Name)
		End If
		Dim iApiError As Integer = Marshal.GetLastWin32Error

		If sh.IsInvalid Then
			Throw New Exception.Api(iApiError)
		ElseIf iApiError = ERROR_ALREADY_EXISTS AndAlso CreationDisposition = Disposition.CreateNew Then
			sh.Close()
			Throw New Exception.Access.AlreadyExists(iApiError)
		End If

		Dim m As New System.Threading.ManualResetEvent(InitialState)
		m.SafeWaitHandle.Close()
		m.SafeWaitHandle = sh

		Return m
	End Function

	Public Function CreateRegistryKey(ByVal base As Microsoft.Win32.RegistryKey, ByVal SubKey As String, Optional ByVal [Option] As Integer = 0, Optional ByVal [Class] As String = "") As Microsoft.Win32.RegistryKey
		If base Is Nothing Then Throw New Exception.Argument.Null("base")
		If SubKey Is Nothing OrElse SubKey.Length = 0 Then Throw New Exception.Argument.Null("SubKey")

		Dim ret As Integer
		Dim hKEY As IntPtr

		Dim s As String = base.Name
		Dim iSep As Integer = s.IndexOf("\")
		' The hive is the part of base.Name before the first backslash: for
		' HKEY_CURRENT_USER\Software it is HKEY_CURRENT_USER, and sPath becomes Software\ plus
		' SubKey.
		Dim sRoot As String = If(iSep < 0, s, s.Substring(0, iSep))
		Select Case sRoot.ToUpper
			' These hex literals are negative Integers, so on 64-bit the IntPtr is sign-extended,
			' matching the predefined hive handles.
			Case "HKEY_CLASSES_ROOT" : hKEY = New System.IntPtr(&H80000000)
			Case "HKEY_CURRENT_USER" : hKEY = New System.IntPtr(&H80000001)
			Case "HKEY_LOCAL_MACHINE" : hKEY = New System.IntPtr(&H80000002)
			Case "HKEY_USERS" : hKEY = New System.IntPtr(&H80000003)
			Case "HKEY_PERFORMANCE_DATA" : hKEY = New System.IntPtr(&H80000004)
			Case "HKEY_CURRENT_CONFIG" : hKEY = New System.IntPtr(&H80000005)
			Case "HKEY_DYN_DATA" : hKEY = New System.IntPtr(&H80000006)
			Case Else
				Throw New Exception.Argument.Illegal
		End Select

		Dim dwDisposition As Integer
		Dim sPath As String = If(iSep < 0, SubKey, s.Substring(iSep + 1) & "\" & SubKey)
		' hKEY is both the parent and, by reference, the result; on success it holds the new key's
		' handle, closed at once because the key is reopened through base below. The security
		' attributes only take effect when the key is created.
		ret = _RegCreateKeyEx(hKEY, sPath, 0, Nothing, [Option], &HF003F, lp, hKEY, dwDisposition)
		If ret = 0 Then
			_RegCloseKey(hKEY)
		Else
			Throw New Exception.Api("RegCreateKeyEx", ret)
		End If

		' Disposition 2 raises AlreadyExists, so only a key made by this call is returned.
		If dwDisposition = 2 Then Throw New Exception.Access.AlreadyExists

		Return base.OpenSubKey(SubKey, True)
	End Function

	Public Function CreateEmptyFile(ByVal FileName As String, ByVal FileSize As Long) As System.IO.FileInfo
		Dim f As New System.IO.FileInfo(FileName)
		Dim sh As SafeFileHandle = Nothing
		Dim Position As Long

		' A missing parent directory is reported as an illegal FileName before any native call.
		If Not f.Directory.Exists Then Throw New Exception.Argument.Illegal("FileName")

		Try
			' CREATE_NEW fails on an existing file, share mode 0 keeps it exclusive while open,
			' and the descriptor behind lp becomes the new file's security.
			sh = _CreateFile(f.FullName, GENERIC_READ Or GENERIC_WRITE, 0, lp, CREATE_NEW, FILE_ATTRIBUTE_NORMAL, 0)

			If sh.IsInvalid Then
				Throw New Exception.Api("CreateFile", Err.LastDllError)
			ElseIf Not _SetFilePointerEx(sh, FileSize, Position, FILE_BEGIN) Then
				Throw New Exception.Api("SetFilePointerEx", Err.LastDllError)
			ElseIf Not _SetEndOfFile(sh) Then
				Throw New Exception.Api("SetEndOfFile", Err.LastDllError)
			End If
		Finally
			' Runs on success and after each throw above; sh is Nothing only if _CreateFile itself
			' threw.
			If sh IsNot Nothing Then sh.Close()
		End Try

		Return f
	End Function

	Public Function CreateRsa() As System.Security.Cryptography.RSACryptoServiceProvider
		' lpSecurityDescriptor sits at offset IntPtr.Size in the header, so this is the address of
		' the bytes registered by Add.
		Dim p As IntPtr = Marshal.ReadIntPtr(_Value, IntPtr.Size)
		' The registered bytes must start with a 32-bit length l and hold l bytes of UTF-8 XML
		' from offset 8: with l = 100, 108 bytes are copied and bytes 8 to 107 are decoded.
		Dim l As Integer = Marshal.ReadInt32(p)
		Dim b(l + 7) As Byte
		'size des arrays in bytes
		Marshal.Copy(p, b, 0, l + 8)
		Dim r As New System.Security.Cryptography.RSACryptoServiceProvider
		r.FromXmlString(System.Text.Encoding.UTF8.GetString(b, 8, l))
		Return r
	End Function

End Structure
