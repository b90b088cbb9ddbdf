Imports se.Data.Db
Imports se.Exception.Access

Namespace Exception.Db.Data

	''' <summary>
	''' Like TimeOut and Offline, this class inherits Se.Exception.Db.Base. A Catch for
	''' Se.Exception.Db.Base takes those two and every class here, while a Catch for this class does
	''' not take TimeOut or Offline. "Inherits Base" in the classes below binds here, not to
	''' Se.Exception.Db.Base, because the innermost namespace is searched first.
	''' </summary>
	<Serializable()> Public Class Base
		Inherits Se.Exception.Db.Base
		''' <summary>
		''' When every argument is omitted, all three codes reach the parent as 0, because Nothing
		''' for an Integer is 0. A code left out and a code passed as 0 therefore cannot be told
		''' apart afterwards.
		''' </summary>
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			' Each code is forwarded in its own position, so the parent receives ErrNumber, iError
			' and eReason in that order.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' A String as the first argument selects this overload over the codes-only one. For
		''' example, New("Read failed", 3, 7) sets ErrNumber to 3 and iError to 7, and leaves
		''' eReason at 0.
		''' </summary>
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			' Visual Basic ignores case in keywords and names, so MyBase.new binds to the same
			' parent constructor as MyBase.New.
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' innerException comes before the codes. So New(message, ex, 4) sets ErrNumber to 4 and
		''' leaves iError and eReason at 0.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			' The inner exception is handed to the parent beside the message, so code that walks
			' InnerException can reach the first cause from any class here.
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Null is not a keyword in Visual Basic .NET, so this name needs no brackets, unlike [Nothing]
	''' in Se.Exception.Access.Data.
	''' </summary>
	<Serializable()> Public Class Null
		Inherits Base

		''' <summary>
		''' Null adds no fields or members and differs from Base only by its type. Code tells it
		''' apart with a Catch clause rather than by reading a code.
		''' </summary>
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' Named arguments can skip earlier codes. For example, New("Missing value", eReason:=2)
		''' leaves ErrNumber and iError at 0 and sets eReason to 2.
		''' </summary>
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' To set only iError along with an inner exception, write New(message, ex, iError:=5). The
		''' positional call New(message, ex, 5) would set ErrNumber instead.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' This file imports Se.Exception.Access, not Se.Exception.Access.Data, so the same-named
	''' classes there are not in scope. OutOfRange binds to this class without qualification.
	''' </summary>
	<Serializable()> Public Class OutOfRange
		Inherits Base
		''' <summary>
		''' Like its sibling classes, OutOfRange only relays its arguments to Base, so all the state
		''' it carries is held by its ancestors.
		''' </summary>
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' The message and inner exception go to the parent unchanged in order, ahead of the three
		''' codes.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' NoMoreItems and TooManyItems both inherit Base directly, and neither derives from the other.
	''' Catching one never takes the other.
	''' </summary>
	<Serializable()> Public Class NoMoreItems
		Inherits Base
		''' <summary>
		''' Called with no arguments, this still reaches the parent's codes-only constructor, with
		''' all three codes set to 0.
		''' </summary>
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' When an inner exception is given, the codes must still be positional after it or be
		''' named.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class


	''' <summary>
	''' The three constructors of TooManyItems match those of Base parameter for parameter, so any
	''' call that compiles against Base also compiles here.
	''' </summary>
	<Serializable()> Public Class TooManyItems
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' With a message and no codes, all three codes reach the parent as 0.
		''' </summary>
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' A Catch for Base placed before a Catch for ConsistencyFault would take it first, because
	''' Catch clauses are tested in order. The narrower Catch must therefore come earlier.
	''' </summary>
	<Serializable()> Public Class ConsistencyFault
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' Passes the inner exception up so the failure that led to this one stays reachable.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' InvalidBlock holds nothing of its own. Any block detail must travel in the message or the
	''' three codes.
	''' </summary>
	<Serializable()> Public Class InvalidBlock
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' Same forwarding as the other classes: message, inner exception, then ErrNumber, iError
		''' and eReason.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class
	''' <summary>
	''' NegativeSeek runs no check of its own. The code that throws it decides when a seek is
	''' negative and which codes to pass.
	''' </summary>
	<Serializable()> Public Class NegativeSeek
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' With an inner exception, omitted codes still default to 0.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' NotUnique, like every class here, can be caught as Base or as Se.Exception.Db.Base.
	''' </summary>
	<Serializable()> Public Class NotUnique
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' The message and inner exception are forwarded with the codes, which keep their
		''' positional order.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Inside this namespace, Transaction means this class. Code elsewhere that also imports
	''' System.Transactions must qualify the name.
	''' </summary>
	<Serializable()> Public Class Transaction
		Inherits Base
		''' <summary>
		''' Inside this namespace, New Transaction() builds this exception, with all codes set to 0.
		''' </summary>
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			' As with each class here, the arguments go straight to Base with nothing checked or
			' changed.
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub

	End Class
End Namespace
