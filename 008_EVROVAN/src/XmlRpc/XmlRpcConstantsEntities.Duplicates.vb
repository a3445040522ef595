Imports CookComputing.XmlRpc
Imports EVROVAN.Entities

Namespace XmlRpc


    ''' <summary>
    ''' Names of result columns. Each literal must match the service's key exactly, since a changed
    ''' letter names a different column.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class SearchResultColumns

        ''' <summary>
        ''' The constructor is private and every member is Shared, so no instance can ever be made;
        ''' the class only hands out key literals.
        ''' </summary>
        Private Sub New()

        End Sub

        Public Shared Function FromEntityColumns(order As SearchResultsColumns) As String()

        End Function

        ''' <summary>
        ''' NbViews and NbDownloads here name columns. SearchResultsOrder uses the same literals,
        ''' "nb_views" and "nb_downloads", to choose sort order.
        ''' </summary>
        Public Shared ReadOnly Property NbResults As String
            Get
                Return "nb_results"
            End Get
        End Property

        ''' <summary>
        ''' Every key here is written in lower case with underscores between words. Each getter
        ''' returns the same literal on every call, so callers can compare keys with = or
        ''' String.Equals.
        ''' </summary>
        Public Shared ReadOnly Property Id As String
            Get
                Return "id"
            End Get
        End Property

        Public Shared ReadOnly Property Title As String
            Get
                Return "title"
            End Get
        End Property

        ''' <summary>
        ''' Keys for one thing share a prefix, such as creator_ here and thumbnail_ below.
        ''' </summary>
        Public Shared ReadOnly Property CreatorName As String
            Get
                Return "creator_name"
            End Get
        End Property

        Public Shared ReadOnly Property CreatorId As String
            Get
                Return "creator_id"
            End Get
        End Property

        ''' <summary>
        ''' These four thumbnail keys carry no size. The sized sets further down put 30, 110 or 400
        ''' between thumbnail_ and the field name.
        ''' </summary>
        Public Shared ReadOnly Property ThumbnailUrl As String
            Get
                Return "thumbnail_url"
            End Get
        End Property

        Public Shared ReadOnly Property ThumbnailHtmlTag As String
            Get
                Return "thumbnail_html_tag"
            End Get
        End Property

        Public Shared ReadOnly Property ThumbnailWidth As String
            Get
                Return "thumbnail_width"
            End Get
        End Property

        Public Shared ReadOnly Property ThumbnailHeight As String
            Get
                Return "thumbnail_height"
            End Get
        End Property

        Public Shared ReadOnly Property AffiliationLink As String
            Get
                Return "affiliation_link"
            End Get
        End Property

        ''' <summary>
        ''' The sized thumbnail columns follow the 30, 110 and 400 sizes defined in
        ''' SearchThumbnailSize.
        ''' </summary>
        Public Shared ReadOnly Property Thumbnail30Url As String
            Get
                ' Each size has the same three fields, url, width and height, in the shape
                ' thumbnail_<size>_<field>. A new size needs all three keys in that shape and a
                ' matching number in SearchThumbnailSize.
                Return "thumbnail_30_url"
            End Get
        End Property

        Public Shared ReadOnly Property Thumbnail30Width As String
            Get
                Return "thumbnail_30_width"
            End Get
        End Property

        Public Shared ReadOnly Property Thumbnail30Height As String
            Get
                Return "thumbnail_30_height"
            End Get
        End Property

        Public Shared ReadOnly Property Thumbnail110Url As String
            Get
                Return "thumbnail_110_url"
            End Get
        End Property

        Public Shared ReadOnly Property Thumbnail110Width As String
            Get
                Return "thumbnail_110_width"
            End Get
        End Property

        Public Shared ReadOnly Property Thumbnail110Height As String
            Get
                Return "thumbnail_110_height"
            End Get
        End Property

        Public Shared ReadOnly Property Thumbnail400Url As String
            Get
                Return "thumbnail_400_url"
            End Get
        End Property

        Public Shared ReadOnly Property Thumbnail400Width As String
            Get
                Return "thumbnail_400_width"
            End Get
        End Property

        Public Shared ReadOnly Property Thumbnail400Height As String
            Get
                Return "thumbnail_400_height"
            End Get
        End Property

        Public Shared ReadOnly Property FlvUrl As String
            Get
                Return "flv_url"
            End Get
        End Property

        Public Shared ReadOnly Property MediaTypeId As String
            Get
                Return "media_type_id"
            End Get
        End Property

        ''' <summary>
        ''' Each category key has a companion key with _hierarchy appended; the reply has a separate
        ''' field for each.
        ''' </summary>
        Public Shared ReadOnly Property Cat1 As String
            Get
                Return "cat1"
            End Get
        End Property

        Public Shared ReadOnly Property Cat1Hierarchy As String
            Get
                Return "cat1_hierarchy"
            End Get
        End Property

        Public Shared ReadOnly Property Cat2 As String
            Get
                Return "cat2"
            End Get
        End Property

        Public Shared ReadOnly Property Cat2Hierarchy As String
            Get
                Return "cat2_hierarchy"
            End Get
        End Property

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

        Public Shared ReadOnly Property CreationDate As String
            Get
                Return "creation_date"
            End Get
        End Property

        Public Shared ReadOnly Property Keywords As String
            Get
                Return "keywords"
            End Get
        End Property

        ''' <summary>
        ''' Callers reach this key through the property name Licenses. Only the returned literal
        ''' goes to the service, so the literal's spelling is what must match the key, not the
        ''' property's.
        ''' </summary>
        Public Shared ReadOnly Property Licenses As String
            Get
                Return "licences"
            End Get
        End Property

        Public Shared ReadOnly Property AvailableForSubscription As String
            Get
                Return "availabe_for_subscription"
            End Get
        End Property

    End Class


    ''' <summary>
    ''' This class has the same name as EVROVAN.Entities.SearchResultsOrder. Inside it, the bare
    ''' name resolves to this class, so the enum must be written fully qualified.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class SearchResultsOrder

        ''' <summary>
        ''' Private, as in SearchResultColumns, so only the Shared members below can be reached.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' An order not listed returns Nothing. NbViews, for example, returns "nb_views".
        ''' </summary>
        Public Shared Function FromEntityOrder(order As EVROVAN.Entities.SearchResultsOrder) As String
            ' Each Case returns one of the Shared properties below rather than a literal of its
            ' own. The text sent for an order therefore lives only in those getters.
            Select Case order
                Case EVROVAN.Entities.SearchResultsOrder.Relevance
                    Return Relevance
                Case EVROVAN.Entities.SearchResultsOrder.Price1
                    Return Price1
                Case EVROVAN.Entities.SearchResultsOrder.Creation
                    Return Creation
                Case EVROVAN.Entities.SearchResultsOrder.NbViews
                    Return NbViews
                Case EVROVAN.Entities.SearchResultsOrder.NbDownloads
                    Return NbDownloads
            End Select
        End Function

        ''' <summary>
        ''' relevance, price1 and creation have no counterpart among the column keys. The other two
        ''' order keys reuse column literals.
        ''' </summary>
        Public Shared ReadOnly Property Relevance As String
            Get
                Return "relevance"
            End Get
        End Property

        Public Shared ReadOnly Property Price1 As String
            Get
                Return "price1"
            End Get
        End Property

        Public Shared ReadOnly Property Creation As String
            Get
                Return "creation"
            End Get
        End Property

        ''' <summary>
        ''' This is the same literal as SearchResultColumns.NbViews, but in a separate property.
        ''' Editing one leaves the other unchanged, so a change to the service key must be made in
        ''' both places; the same holds for NbDownloads.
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


    ''' <summary>
    ''' This class has the same name clash as SearchResultsOrder, so the entity type is written
    ''' fully qualified here too.
    ''' </summary>
    <Serializable()>
    Public NotInheritable Class SearchThumbnailSize

        ''' <summary>
        ''' Private again; FromEntitySize and the three sizes are all reached without an instance.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' The return type is Integer, so a size not listed yields 0 rather than Nothing. Size110,
        ''' for example, yields 110.
        ''' </summary>
        Public Shared Function FromEntitySize(size As EVROVAN.Entities.SearchThumbnailSize) As Integer
            ' As in FromEntityOrder, each Case returns a Shared property below. Size400, for
            ' example, goes back to the caller as the plain number 400.
            Select Case size
                Case EVROVAN.Entities.SearchThumbnailSize.Size30
                    Return Size30
                Case EVROVAN.Entities.SearchThumbnailSize.Size110
                    Return Size110
                Case EVROVAN.Entities.SearchThumbnailSize.Size400
                    Return Size400
            End Select
        End Function

        ''' <summary>
        ''' Unlike the other mappings in this file, these values are Integers rather than strings.
        ''' </summary>
        Public Shared ReadOnly Property Size30 As Integer
            Get
                ' A size added here needs its own thumbnail_<size>_url, _width and _height keys in
                ' SearchResultColumns before its data can be read back.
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

    End Class

End Namespace
