Namespace Exception.Access

	''' <summary>
	''' Root of the access errors, and of Se.Exception.Access.Data.Base. Inside this namespace the bare
	''' name Base means this class, so the root is written with Global.
	''' </summary>
	<Serializable()> Public Class Base
		Inherits Global.Se.Exception.Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Job.List and Job.TimeList throw this when a job added to them still belongs to another list.
	''' </summary>
	<Serializable()> Public Class AlreadyInProgress
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Job.List.Change throws this for a job that does not belong to the list.
	''' </summary>
	<Serializable()> Public Class NotFound
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' SecurityAttributes throws this when a named object or registry key to be created new exists
	''' already; for kernel objects ErrNumber holds the Win32 code 183.
	''' </summary>
	<Serializable()> Public Class AlreadyExists
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class
End Namespace
