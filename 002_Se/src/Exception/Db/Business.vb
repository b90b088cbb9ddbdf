' Declares two serializable exception types, TimeOut and Offline, that add nothing but their type
' and pass every constructor argument straight to Base. Their three overloads are codes only,
' message plus codes, and message plus inner exception plus codes, with any omitted code
' defaulting to 0.
Imports Se.Exception.Access
Imports Se.Exception.Db

Namespace Exception.Db
	''' <summary>
	''' Base is looked up in the enclosing namespaces before the two imports. Whichever class the
	''' name resolves to must offer these three constructor shapes, because every constructor here
	''' forwards to it by position.
	''' </summary>
	<Serializable()> Public Class TimeOut
		Inherits Base
#Region "Constructors"
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
#End Region
	End Class
	<Serializable()> Public Class Offline
		Inherits Base
#Region "Constructors"
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
#End Region
	End Class
End Namespace
