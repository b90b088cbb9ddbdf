Option Explicit On
Option Strict On
Option Infer On

Imports System.Runtime.Serialization

Namespace Exception

	''' <summary>
	''' Root of every exception in these files. It carries three integers, ErrNumber, iError and
	''' eReason, all defaulting to 0, plus the short runtime class name. Inside Namespace
	''' Se.Exception the bare word Exception means this namespace, so System.Exception has to be
	''' written in full.
	''' </summary>
	<Serializable()>
	Public Class [Base]
		Inherits System.Exception

		''' <summary>
		''' Holds the short name from TypeName, without its namespace, so Key.Null and Argument.Null
		''' both store "Null". After deserialization it holds the name of the class that was
		''' serialized.
		''' </summary>
		Private _sTypeNameThis As String
		Private _iError As Integer
		Private _ErrNumber As Integer
		Private _eReason As Integer


		''' <summary>
		''' Every parameter is optional, so this overload is also the parameterless constructor.
		''' Arguments are taken in the order ErrNumber, iError, eReason: New Api(5) sets ErrNumber
		''' to 5 and leaves the other two at 0.
		''' </summary>
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			_sTypeNameThis = TypeName(Me)
			_iError = iError
			_ErrNumber = ErrNumber
			_eReason = eReason
		End Sub

		''' <summary>
		''' A String as first argument selects this overload. New Api("RegCreateKeyEx", 2) stores
		''' the text as Message and 2 as ErrNumber.
		''' </summary>
		Public Sub New(ByVal message As String, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message)
			_sTypeNameThis = TypeName(Me)
			_iError = iError
			_ErrNumber = ErrNumber
			_eReason = eReason
		End Sub

		''' <summary>
		''' The inner exception is kept as InnerException. The three numbers are set separately and
		''' are not taken from it.
		''' </summary>
		Public Sub New(ByVal message As String, ByVal innerException As System.Exception, Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			MyBase.New(message, innerException)
			_sTypeNameThis = TypeName(Me)
			_iError = iError
			_ErrNumber = ErrNumber
			_eReason = eReason
		End Sub


		' Deserialization constructor.
		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' The base state (message, stack trace, inner exception) is restored first, and the
			' fields below then overwrite the defaults.
			MyBase.New(info, context)
			' Placeholder only. It is replaced by the stored "T" entry whenever that entry can be
			' read.
			_sTypeNameThis = TypeName(Me)
			' These keys must match those written in GetObjectData. A missing or mistyped entry
			' stops the reads at that point: fields not yet read keep 0, the type name stays as
			' set above, and no error reaches the caller.
			Try
				_iError = CInt(info.GetValue("I", _iError.GetType))
				_ErrNumber = CInt(info.GetValue("E", _ErrNumber.GetType))
				' This restores the name of the class that was serialized, not of the class being
				' built. After GetObjectData the class being built is always Base.
				_sTypeNameThis = CStr(info.GetValue("T", "".GetType))
				_eReason = CInt(info.GetValue("R", _eReason.GetType))
			Catch ex As System.Exception
			End Try
		End Sub 'New


		''' <summary>
		''' Use this rather than GetType to learn which class was thrown once an instance has passed
		''' through serialization.
		''' </summary>
		Public ReadOnly Property TypeNameThis() As String
			Get
				Return _sTypeNameThis
			End Get
		End Property

		''' <summary>
		''' The three numeric properties stay writable after construction, so a handler can change
		''' them before rethrowing.
		''' </summary>
		Public Property iError() As Integer
			Get
				Return _iError
			End Get
			Set(ByVal Value As Integer)
				_iError = Value
			End Set
		End Property

		Public Property ErrNumber() As Integer
			Get
				Return _ErrNumber
			End Get
			Set(ByVal Value As Integer)
				_ErrNumber = Value
			End Set
		End Property

		Public Property eReason() As Integer
			Get
				Return _eReason
			End Get
			Set(ByVal Value As Integer)
				_eReason = Value
			End Set
		End Property

		''' <summary>
		''' No subclass overrides this, so every exception in these files is serialized the same
		''' way.
		''' </summary>
		Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			' In the GetObjectData method, 
			' serialize all of your custom fields.
			Dim b As New Base(0, 0, 0)
			' Deserialization is redirected to Base. A serialized Key.NotFound comes back as
			' Se.Exception.Base with TypeNameThis "NotFound", so a Catch on the subclass no longer
			' matches it. The instance b exists only to supply that type.
			info.SetType(b.GetType)
			' AddValue with an explicit type calls GetType on the value, so _sTypeNameThis must
			' never be Nothing. Every constructor assigns it from TypeName, which returns a
			' string.
			info.AddValue("T", _sTypeNameThis, _sTypeNameThis.GetType)
			info.AddValue("I", _iError)
			info.AddValue("E", _ErrNumber)
			info.AddValue("R", _eReason)

			' Called after the custom entries, so the base entries are added to the same info
			' object.
			MyBase.GetObjectData(info, context)
		End Sub


	End Class

	' Create the custom exception.
	<Serializable()> _
	Public Class NotYetImplemented
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' This class adds no state and differs from Base only in type. Put its Catch before
			' any Catch of Base.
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
	Public Class Unexpected
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' SecurityAttributes.Add throws this, with all three numbers 0, when IntPtr.Size is
			' neither 4 nor 8.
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
	Public Class ShutdownInProgress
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
    Public Class [ObjectDisposed]
        Inherits Base

        ' Create various constructors.
        ' This constructor has no parameters. 
        Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
            ' This is a separate class from System.ObjectDisposedException. Inside this namespace
            ' the bare name ObjectDisposed means this class, and a Catch of the system type does
            ' not catch it.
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
	Public Class RevisionMismatch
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
	Public Class [Syntax]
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
	Public Class InfinityOrNAN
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
	Public Class Api
		Inherits Base

		' Create various constructors.
		' This constructor has no parameters. 
		Public Sub New(Optional ByVal ErrNumber As Integer = 0, Optional ByVal iError As Integer = 0, Optional ByVal eReason As Integer = 0)
			' SecurityAttributes puts the Win32 error code into ErrNumber. It uses New Api(code)
			' when a handle is invalid, and New Api(functionName, code) for the file and registry
			' calls.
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
