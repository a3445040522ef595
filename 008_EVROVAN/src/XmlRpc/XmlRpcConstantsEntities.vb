' Translates the entity enums SearchResultsAge and SearchOrientation into the string codes that
' search filters send as age and orientation. Each class has a private constructor and exposes its
' fixed codes as shared read-only properties. Its From function switches on the enum value and
' returns one of those properties.
Imports CookComputing.XmlRpc
Imports EVROVAN.Entities

Namespace XmlRpc

    <Serializable()>
    Public NotInheritable Class SearchAges

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Maps each of the six listed ages to its code; for example, SixMonths gives "6m". An enum
        ''' value matching no Case falls out of the Select, and the function then returns Nothing.
        ''' </summary>
        Public Shared Function FromEntityAge(order As SearchResultsAge) As String
            Select Case order
                Case SearchResultsAge.All
                    Return All
                Case SearchResultsAge.OneWeek
                    Return OneWeek
                Case SearchResultsAge.OneMonth
                    Return OneMonth
                Case SearchResultsAge.SixMonths
                    Return SixMonths
                Case SearchResultsAge.OneYear
                    Return OneYear
                Case SearchResultsAge.TwoYears
                    Return TwoYears
            End Select
        End Function

        ''' <summary>
        ''' Each period code is a count followed by a unit letter, "w", "m" or "y".
        ''' </summary>
        Public Shared ReadOnly Property OneWeek As String
            Get
                Return "1w"
            End Get
        End Property

        Public Shared ReadOnly Property OneMonth As String
            Get
                Return "1m"
            End Get
        End Property

        Public Shared ReadOnly Property SixMonths As String
            Get
                Return "6m"
            End Get
        End Property

        Public Shared ReadOnly Property OneYear As String
            Get
                Return "1y"
            End Get
        End Property

        Public Shared ReadOnly Property TwoYears As String
            Get
                Return "2y"
            End Get
        End Property

        ''' <summary>
        ''' The same "all" text is returned by SearchOrientations.All, so both filter fields share
        ''' one code for no restriction.
        ''' </summary>
        Public Shared ReadOnly Property All As String
            Get
                Return "all"
            End Get
        End Property

    End Class


    <Serializable()>
    Public NotInheritable Class SearchOrientations

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Maps All, Horizontal and Vertical to their lowercase codes. Any other enum value reaches
        ''' the end without a Return, giving Nothing.
        ''' </summary>
        Public Shared Function FromEntityOrientation(order As SearchOrientation) As String
            Select Case order
                Case SearchOrientation.All
                    Return All
                Case SearchOrientation.Horizontal
                    Return Horizontal
                Case SearchOrientation.Vertical
                    Return Vertical
            End Select
        End Function

        Public Shared ReadOnly Property Horizontal As String
            Get
                Return "horizontal"
            End Get
        End Property

        Public Shared ReadOnly Property Vertical As String
            Get
                Return "vertical"
            End Get
        End Property

        Public Shared ReadOnly Property All As String
            Get
                Return "all"
            End Get
        End Property

    End Class

End Namespace
