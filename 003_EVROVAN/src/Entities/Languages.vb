' Maps each supported language name to a fixed Int32 code through shared read-only properties, so
' callers compare codes without creating an instance.
Namespace Entities
''' <summary>
''' Represents Telrolin supported Language
''' </summary>
<Serializable>
Public NotInheritable Class Languages

	''' <summary>
	''' The codes are not enum members, so any Int32 can still be passed where one of these is
	''' expected.
	''' </summary>
	Public Shared ReadOnly Property French As Int32
		Get
			Return 1
		End Get
	End Property

	Public Shared ReadOnly Property EnglishUS As Int32
		Get
			Return 2
		End Get
	End Property

	Public Shared ReadOnly Property EnglishUK As Int32
		Get
			Return 3
		End Get
	End Property

	Public Shared ReadOnly Property German As Int32
		Get
			Return 4
		End Get
	End Property

	Public Shared ReadOnly Property Spanish As Int32
		Get
			Return 5
		End Get
	End Property

	Public Shared ReadOnly Property Italian As Int32
		Get
			Return 6
		End Get
	End Property

	Public Shared ReadOnly Property PortuguesePT As Int32
		Get
			Return 7
		End Get
	End Property

	Public Shared ReadOnly Property PortugueseBR As Int32
		Get
			Return 8
		End Get
	End Property

	''' <summary>
	''' The codes are not contiguous: after 8 they skip to 14 here and 12 for Polish.
	''' </summary>
	Public Shared ReadOnly Property Japanese As Int32
		Get
			Return 14
		End Get
	End Property

	Public Shared ReadOnly Property Polish As Int32
		Get
			Return 12
		End Get
	End Property
End Class
End Namespace
