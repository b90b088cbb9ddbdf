Namespace Exception.Db

	''' <summary>
	''' Root of the database errors: TimeOut, Offline and Se.Exception.Db.Data.Base inherit it, so a
	''' Catch of this class takes all of them.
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
End Namespace
