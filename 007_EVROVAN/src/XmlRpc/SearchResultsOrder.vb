Namespace XmlRpc
''' <summary>
''' When using the API with a GET instruction, you can specific the order of the search results with the order parameter. 
''' Values used by this parameter represent each sorting type. The relevance sorting is used by default.
''' </summary>
<Serializable()>
Public NotInheritable Class SearchResultsOrder

    ''' <summary>
    ''' Only shared members are exposed, so the private constructor keeps callers from creating
    ''' instances.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function FromEntityOrder(ByVal order As Entities.SearchResultsOrder) As String
        Select Case order
            Case Entities.SearchResultsOrder.Creation
                Return Creation
            Case Entities.SearchResultsOrder.DownloadNumbers
                Return NbDownloads
            Case Entities.SearchResultsOrder.Price
                Return Price1
            Case Entities.SearchResultsOrder.Relevance
                Return Relevance
            ' Any value not matched above maps to "nb_views", including NbViews itself and
            ' undefined enum values. A new enum member therefore sorts by views until it gets its
            ' own case.
            Case Else
                Return NbViews
        End Select
    End Function

    Public Shared ReadOnly Property Relevance() As String
        Get
            Return "relevance"
        End Get
    End Property

    Public Shared ReadOnly Property Price1() As String
        Get
            Return "price_1"
        End Get
    End Property

    Public Shared ReadOnly Property Creation() As String
        Get
            Return "creation"
        End Get
    End Property

    Public Shared ReadOnly Property NbViews() As String
        Get
            Return "nb_views"
        End Get
    End Property

    Public Shared ReadOnly Property NbDownloads() As String
        Get
            Return "nb_downloads"
        End Get
    End Property

End Class
End Namespace
