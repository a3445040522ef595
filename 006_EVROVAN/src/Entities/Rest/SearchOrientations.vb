Namespace Entities.Rest
<System.Serializable()> _
Public NotInheritable Class SearchOrientations

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Transform the given EVROVAN.Entities.SearchOrientation as a String
  ''' with an accepted value for a SearchResults REST Query request.
  ''' </summary>
  ''' <param name="order">The EVROVAN.Entities.SearchOrientation to transform as a String</param>
  ''' <returns>A String with an accepted value for a SearchResults REST Query request</returns>
  Public Shared Function FromEntityOrientation(order As EVROVAN.Entities.SearchOrientation) As String
    Select Case order
      Case entities.SearchOrientation.Horizontal
        Return Horizontal

      Case entities.SearchOrientation.Vertical
        Return Vertical

      ' Any value other than Horizontal or Vertical is sent as "all", so an unmatched value drops
      ' the orientation filter instead of failing.
      Case Else
        Return All
    End Select
  End Function


  ''' <summary>
  ''' These strings are sent as they are and must match the service's values exactly.
  ''' </summary>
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
