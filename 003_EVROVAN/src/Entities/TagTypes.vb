' Turns a TagType into the text code held by the matching shared property, so GetTypeString and
' direct property reads give the same code.
Namespace Entities

    <Serializable()> _
    Public NotInheritable Class TagTypes
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Only Used and Searched are mapped; any other value, such as an undefined integer cast to
        ''' TagType, throws InvalidOperationException.
        ''' </summary>
        Public Shared Function GetTypeString(type As TagType) As String
            Select Case type
                Case TagType.Used
                    Return Used
                Case TagType.Searched
                    Return Searched
                Case Else
                    Throw New InvalidOperationException("Invalid type")
            End Select
        End Function

        Public Shared ReadOnly Property Used As String
            Get
                Return "USE"
            End Get
        End Property

        Public Shared ReadOnly Property Searched As String
            Get
                Return "SEARCH"
            End Get
        End Property
    End Class

End Namespace
