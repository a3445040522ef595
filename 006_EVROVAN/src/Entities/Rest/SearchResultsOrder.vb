Namespace Entities.Rest
<System.Serializable()> _
Public NotInheritable Class SearchResultsOrder

  Private Sub New()
  End Sub


  ''' <summary>
  ''' Transform the given EVROVAN.Entities.SearchResultOrder as a String
  ''' with an accepted value for a SearchResults REST Query request.
  ''' </summary>
  ''' <param name="order">The EVROVAN.Entities.SearchResultOrder to transform as a String</param>
  ''' <returns>A String with an accepted value for a SearchResults REST Query request</returns>
  Public Shared Function FromEntityOrder(order As EVROVAN.Entities.SearchResultsOrder) As String
    ' Maps the entity order to the service's sort value.
    Select Case order
      Case entities.SearchResultsOrder.Creation
        Return Creation

      Case entities.SearchResultsOrder.DownloadNumbers
        Return NbDownloads

      Case entities.SearchResultsOrder.Price
        Return Price1

      Case entities.SearchResultsOrder.Relevance
        Return Relevance

      ' Unlike the other mappers, the fallback here is "nb_views", not "all": any order not
      ' listed, including undefined values, sorts by views.
      Case Else
        Return NbViews
    End Select
  End Function


  Public Shared ReadOnly Property Relevance As String
    Get
      Return "relevance"
    End Get
  End Property

  Public Shared ReadOnly Property Price1 As String
    Get
      Return "price_1"
    End Get
  End Property

  Public Shared ReadOnly Property Creation As String
    Get
      Return "creation"
    End Get
  End Property

  ''' <summary>
  ''' Same text as the nb_views column name in SearchResultColumns, but used here as a sort key.
  ''' </summary>
  Public Shared ReadOnly Property NbViews As String
    Get
      Return "nb_views"
    End Get
  End Property

  Public Shared ReadOnly Property NbDownloads As String
    Get
      Return "nb_downloads"
    End Get
  End Property

End Class
End Namespace
