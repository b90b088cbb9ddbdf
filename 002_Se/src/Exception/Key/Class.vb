Option Explicit On
Option Strict On
Option Infer On

Imports System.Runtime.Serialization

Namespace Exception.Key
	' Create the custom exception.
	<Serializable()> _
	Public Class Base
		Inherits Global.Se.Exception.Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' Global. is required here: inside Se.Exception.Key the bare name Base would mean this
			' class itself. Catch Key.Base catches every class in this namespace, and Catch
			' Se.Exception.Base catches them as well.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' All constructors here only forward their arguments. The numeric fields live in
			' Se.Exception.Base.
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' Forwards so that Se.Exception.Base restores the T, I, E and R entries.
			MyBase.New(info, context)
		End Sub 'New
	End Class


	' Create the custom exception.
	<Serializable()> _
	Public Class [Null]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' Base here resolves to Key.Base, not to Se.Exception.Base. TypeNameThis is "Null",
			' the same as for Argument.Null, because TypeName drops the namespace.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [OutOfRange]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' Shares its short name with Argument.OutOfRange. To tell the two apart, test the type
			' rather than TypeNameThis.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class
	' Create the custom exception.
	<Serializable()> _
	Public Class Illegal
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' SecurityAttributes throws Argument.Illegal, not this class, for its invalid
			' arguments.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [AlreadyExists]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' SecurityAttributes throws Exception.Access.AlreadyExists, which is a different class
			' from this one.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [NotFound]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' SecurityAttributes.New throws Exception.Argument.NotFound, which is a different
			' class from this one.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [DupName]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' Serialized and read back, this arrives as Se.Exception.Base with TypeNameThis
			' "DupName". At that point only the string identifies it, because a Catch of DupName
			' no longer matches.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub

		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

End Namespace

Namespace Exception.Argument

	' Create the custom exception.
	<Serializable()> _
	Public Class Base
		Inherits Global.Se.Exception.Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' Uses the same Global. qualification as Key.Base. The Key and Argument hierarchies
			' are siblings, so Catch Argument.Base does not catch Key exceptions.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' As in every class here, the inner exception is passed through unchanged and the
			' numbers are stored beside it.
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class


	' Create the custom exception.
	<Serializable()> _
	Public Class [Null]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' CreateRegistryKey throws this with the parameter name as Message: "base" when base
			' is Nothing, and "SubKey" when SubKey is Nothing or empty.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [Nothing]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' The brackets are required in this declaration because Nothing is a VB keyword.
			' TypeNameThis is "Nothing".
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [Length]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub

		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class
	' Create the custom exception.
	<Serializable()> _
	Public Class [OutOfRange]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' Base here is Argument.Base, so a Catch of Key.OutOfRange does not catch this class.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class
	' Create the custom exception.
	<Serializable()> _
	Public Class Illegal
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' SecurityAttributes throws this in three cases: with Message "InitialState" when an
			' initial owner or state is combined with OpenExisting, with Message "FileName" when
			' the target directory is missing, and with no message when the registry root is not
			' recognised.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [Combination]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [Type]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' Date.CompareTo throws this with the name of the unsupported argument type as Message.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class [NotFound]
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' SecurityAttributes.New throws this for a name that Add never registered.
			MyBase.New(ErrNumber, iError, eReason)
		End Sub

		' You can create as many custom constructors as you need.
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, ErrNumber, iError, eReason)
		End Sub

		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException, ErrNumber, iError, eReason)
		End Sub


		' The serialization constructor calls the
		' base class serialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub 'New
	End Class

End Namespace
