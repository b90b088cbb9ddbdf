' Defines a family of serializable exception types that differ from each other only by type: Base
' adds nothing to Se.Exception.Access.Base, and every other class here derives from Base and adds
' nothing either. Each constructor passes its arguments on unchanged, so the message, the inner
' exception and the three integer codes all travel up to Se.Exception.Access.Base, and no state is
' kept in this file. Callers choose which class to throw. A handler can catch Base to take every
' one of these types, or catch a single class to take only that case.
Imports se.Data.Db, se.Exception.Db

Namespace Exception.Access.Data

	''' <summary>
	''' The classes below say Inherits Base, and the compiler resolves that to this class because
	''' types in the enclosing namespace take precedence over imported ones. The parent is therefore
	''' named with its fuller path to reach the other Base. Every derived constructor calls these
	''' three overloads by position, so changing a signature here breaks all of them.
	''' </summary>
	<Serializable()> Public Class Base
		Inherits Se.Exception.Access.Base

		''' <summary>
		''' Optional Integer parameters defaulted to Nothing take the value 0. A caller that leaves
		''' out a code and a caller that passes 0 explicitly therefore build exceptions with the
		''' same codes.
		''' </summary>
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' A String first argument selects this overload rather than the code-only one. The message
		''' goes up together with the codes, and any code left out arrives as 0.
		''' </summary>
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' The inner exception is handed up unchanged for the parent to keep. The argument order is
		''' message, inner exception, then ErrNumber, iError and eReason, matching the parent
		''' overload.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Has no fields or logic of its own, so only its type sets it apart. A Catch for Null takes
	''' just this class, while a Catch for Base takes it along with every sibling in this file.
	''' </summary>
	<Serializable()> Public Class Null
		Inherits Base

		''' <summary>
		''' Here MyBase is the Base class above, which forwards in turn to Se.Exception.Access.Base.
		''' The codes pass through two constructors without change.
		''' </summary>
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' The square brackets escape the keyword Nothing so it can be used as a type name. Code that
	''' refers to this class must also write [Nothing], and it stays a separate type from Null, so a
	''' Catch for one never takes the other.
	''' </summary>
	<Serializable()> Public Class [Nothing]
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class
	''' <summary>
	''' Catch clauses are tried in order and the first match wins. A Catch for Base placed before a
	''' Catch for Length would therefore take every Length exception, and the Length clause would
	''' never run.
	''' </summary>
	<Serializable()> Public Class Length
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Sits directly under Base, like every sibling here. Only a Catch for OutOfRange, for Base, or
	''' for one of Base's ancestors takes it.
	''' </summary>
	<Serializable()> Public Class OutOfRange
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Holds no count or position. Any detail about why a further item was unavailable has to
	''' travel in the message or in the three integer codes.
	''' </summary>
	<Serializable()> Public Class NoMoreItems
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class


	''' <summary>
	''' Same forwarding as NoMoreItems, yet a separate type. A handler that must treat both alike
	''' has to catch each one or catch Base.
	''' </summary>
	<Serializable()> Public Class TooManyItems
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Records no details about the failed check. The message overloads are the only place to put a
	''' readable explanation, because the code-only overload leaves the message to whatever the
	''' parent supplies.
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
		''' Suits rethrowing from inside a Catch block: the caught exception goes in as
		''' innerException, so it is passed up for the parent to keep instead of being lost.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Carries no expected or found value. Callers that need them must put them into the message or
	''' into the integer codes, for example ErrNumber and iError.
	''' </summary>
	<Serializable()> Public Class RevisionMismatch
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Identical to its siblings apart from blank lines. A code-only throw such as New Crc(3) sets
	''' ErrNumber to 3 and leaves iError and eReason at 0.
	''' </summary>
	<Serializable()> Public Class Crc
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub


		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub


		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Serialize and Deserialize are distinct types, so a Catch for one never takes the other. Only
	''' a Catch for Base or a wider type takes both.
	''' </summary>
	<Serializable()> Public Class Serialize
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		''' <summary>
		''' Named arguments let a caller skip the earlier codes. For example, New Serialize("text",
		''' eReason:=2) gives ErrNumber 0, iError 0 and eReason 2.
		''' </summary>
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Same three overloads as Serialize. Keeping the pairs in step matters, because callers
	''' switching between the two types expect identical constructor shapes.
	''' </summary>
	<Serializable()> Public Class Deserialize
		Inherits Base

		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' A positional code-only call fills the codes from the left. New InvalidID(1, 2) sets
	''' ErrNumber to 1 and iError to 2, and eReason stays 0.
	''' </summary>
	<Serializable()> Public Class InvalidID
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' No block data is stored. Like the other classes, it lets handlers branch on the type alone,
	''' with the codes as the only machine-readable detail.
	''' </summary>
	<Serializable()> Public Class InvalidBlock
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class
	''' <summary>
	''' Adds no check of its own. The condition it reports is decided by whoever throws it, and the
	''' class only carries the message and codes up to the parent.
	''' </summary>
	<Serializable()> Public Class NegativeSeek
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Carries no key or duplicate value. If a handler needs to know what clashed, the thrower must
	''' put it in the message.
	''' </summary>
	<Serializable()> Public Class NotUnique
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' IoPending and IoIncomplete are siblings, not parent and child. A Catch for one never takes
	''' the other, and neither appears in handlers written only for the other.
	''' </summary>
	<Serializable()> Public Class IoPending
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Follows the same pattern, so any change to the parent's constructor list has to be repeated
	''' here and in every sibling.
	''' </summary>
	<Serializable()> Public Class IoIncomplete
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class

	''' <summary>
	''' Inside this namespace an unqualified Transaction means this exception class. Code here that
	''' needs another type of the same name must qualify that type fully.
	''' </summary>
	<Serializable()> Public Class Transaction
		Inherits Base
		Public Sub New(Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.new(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = Nothing, Optional ByVal iError As Integer = Nothing, Optional ByVal eReason As Integer = Nothing)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub
	End Class
End Namespace
