Namespace Entities.Rest
<System.Serializable()> _
Public NotInheritable Class SearchThumbnailSize

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Pixel sizes sent in the query.
  ''' </summary>
  Public Shared ReadOnly Property Size30 As Integer
    Get
      Return 30
    End Get
  End Property

  Public Shared ReadOnly Property Size110 As Integer
    Get
      Return 110
    End Get
  End Property

  Public Shared ReadOnly Property Size400 As Integer
    Get
      Return 400
    End Get
  End Property


  ''' <summary>
  ''' Transform the given EVROVAN.Entities.SearchThumbnailSize as a Integer value
  ''' with an accepted value for a SearchResults REST Query request.
  ''' </summary>
  ''' <param name="size">The EVROVAN.Entities.SearchThumbnailSize to transform as a Integer</param>
  ''' <returns>A Integer with an accepted value for a SearchResults REST Query request</returns>
  Public Shared Function FromEntitySize(size As EVROVAN.Entities.SearchThumbnailSize) As Integer

    ' Size30 and Size110 map directly; any other value falls back to 400. Gallery sizes use 160
    ' instead of 30, so the two classes are not interchangeable.
    Select Case size
      Case EVROVAN.Entities.SearchThumbnailSize.Size30
        Return Size30

      Case EVROVAN.Entities.SearchThumbnailSize.Size110
        Return Size110

      Case Else
        Return Size400

    End Select

  End Function


End Class
End Namespace
