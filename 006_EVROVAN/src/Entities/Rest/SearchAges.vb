' Converts the entity search age enumeration into the short text codes a search REST request
' takes. FromEntityAge picks one of six shared read-only codes, and the private constructor keeps
' the class from being instantiated.
Namespace Entities.Rest
<System.Serializable()> _
Public NotInheritable Class SearchAges

  Private Sub New()
  End Sub


  Public Shared Function FromEntityAge(order As EVROVAN.Entities.SearchResultsAge) As String
    Select Case order
      Case entities.SearchResultsAge.OneMonth
        Return OneMonth

      Case entities.SearchResultsAge.OneWeek
        Return OneWeek

      Case entities.SearchResultsAge.OneYear
        Return OneYear

      Case entities.SearchResultsAge.SixMonths
        Return SixMonths

      Case entities.SearchResultsAge.TwoYears
        Return TwoYears

      ' Any value not matched above, including undefined ones, falls to "all", so the method never
      ' returns Nothing.
      Case Else
        Return All
    End Select
  End Function


  ''' <summary>
  ''' The codes from OneWeek to TwoYears pair a count with a letter, such as "6m" for SixMonths.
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

  Public Shared ReadOnly Property All As String
    Get
      Return "all"
    End Get
  End Property

End Class
End Namespace
