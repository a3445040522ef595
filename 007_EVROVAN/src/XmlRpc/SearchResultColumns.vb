' Maps a caller's choice of result columns, given as a combined flags value of
' Entities.SearchResultsColumns, to the column-name strings the search response understands.
' FromEntityColumns tests one flag at a time in a fixed sequence and appends the matching name
' from one of the shared read-only properties below, so those properties are the single place the
' names are spelled. Nothing is instantiated and no state is kept, so calls need no setup and no
' particular order.
Namespace XmlRpc
''' <summary>
''' When using the API with a GET instruction, some response can provide more information about the pictures. 
''' Those informations are included in several columns on the response. This class allows to create a list
''' of columns that we want to include.
''' Note: this class just gives names to response columns, you can use it in a standard string array or list
''' </summary>
<Serializable()>
Public NotInheritable Class SearchResultColumns

    ''' <summary>
    ''' Private so the class is only used through its shared members; no instance is ever needed.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates a string array with the proper names of colmuns for searching with the REST API from a List of EVROVAN.Entities.SearchResultsColumns.
    ''' This is useful to limit the size of the REST response.
    ''' </summary>
    ''' <remarks>You do not need to call this method if you use the ISearch interface, you already have ready to use properties.</remarks>
    Public Shared Function FromEntityColumns(ByVal order As EVROVAN.Entities.SearchResultsColumns) As String()
        ' Builds the array by testing order against one flag at a time, so output order follows
        ' the sequence of these tests, not the numeric values of the flags. For example, order =
        ' Id Or Title gives {"nb_results", "id", "title"} because Id is tested before Title.
        Dim list As List(Of String)

        list = New List(Of String)
        ' nb_results goes in first whatever order holds, so an order with no flags set still
        ' yields the one-element array {"nb_results"} rather than an empty one.
        list.Add(NbResults) ' always add it

        ' Each test masks order with one flag and keeps the name only when the masked result is
        ' positive. A flag absent from order masks to zero and is skipped, and because each flag
        ' is tested once and each property returns a distinct literal, no name is added twice.
        If (order And Entities.SearchResultsColumns.AffiliationLink) > 0 Then
            list.Add(AffiliationLink)
        End If

        If (order And Entities.SearchResultsColumns.AvailableForSubscription) > 0 Then
            list.Add(AvailableForSubscription)
        End If

        ' The conceptual category flags map to the cat2 names, and the representative category
        ' flags further down map to cat1, so the flag names and the column names do not line up by
        ' number.
        If (order And Entities.SearchResultsColumns.ConceptualCategory) > 0 Then
            list.Add(Cat2)
        End If

        If (order And Entities.SearchResultsColumns.ConceptualCategoryHierarchy) > 0 Then
            list.Add(Cat2Hierarchy)
        End If

        If (order And Entities.SearchResultsColumns.CreationDate) > 0 Then
            list.Add(CreationDate)
        End If

        If (order And Entities.SearchResultsColumns.CreatorId) > 0 Then
            list.Add(CreatorId)
        End If

        If (order And Entities.SearchResultsColumns.CreatorName) > 0 Then
            list.Add(CreatorName)
        End If

        If (order And Entities.SearchResultsColumns.FlvUrl) > 0 Then
            list.Add(FlvUrl)
        End If

        If (order And Entities.SearchResultsColumns.Id) > 0 Then
            list.Add(Id)
        End If

        If (order And Entities.SearchResultsColumns.Keywords) > 0 Then
            list.Add(Keywords)
        End If

        If (order And Entities.SearchResultsColumns.Licenses) > 0 Then
            list.Add(Licenses)
        End If

        If (order And Entities.SearchResultsColumns.MediaTypeId) > 0 Then
            list.Add(MediaTypeId)
        End If

        ' The entity flags NumberDownloads and NumberViews map to the shorter nb_downloads and
        ' nb_views column names.
        If (order And Entities.SearchResultsColumns.NumberDownloads) > 0 Then
            list.Add(NbDownloads)
        End If

        If (order And Entities.SearchResultsColumns.NumberViews) > 0 Then
            list.Add(NbViews)
        End If

        If (order And Entities.SearchResultsColumns.RepresentiveCategory) > 0 Then
            list.Add(Cat1)
        End If

        If (order And Entities.SearchResultsColumns.RepresentiveCategoryHierarchy) > 0 Then
            list.Add(Cat1Hierarchy)
        End If

        ' Each sized thumbnail column is requested separately, so asking for the 110 px URL does
        ' not bring its width or height along.
        If (order And Entities.SearchResultsColumns.Thumbnail110Height) > 0 Then
            list.Add(Thumbnail110Height)
        End If

        If (order And Entities.SearchResultsColumns.Thumbnail110Url) > 0 Then
            list.Add(Thumbnail110Url)
        End If

        If (order And Entities.SearchResultsColumns.Thumbnail110Width) > 0 Then
            list.Add(Thumbnail110Width)
        End If

        If (order And Entities.SearchResultsColumns.Thumbnail30Height) > 0 Then
            list.Add(Thumbnail30Height)
        End If

        If (order And Entities.SearchResultsColumns.Thumbnail30Url) > 0 Then
            list.Add(Thumbnail30Url)
        End If

        If (order And Entities.SearchResultsColumns.Thumbnail30Width) > 0 Then
            list.Add(Thumbnail30Width)
        End If

        If (order And Entities.SearchResultsColumns.Thumbnail400Height) > 0 Then
            list.Add(Thumbnail400Height)
        End If

        If (order And Entities.SearchResultsColumns.Thumbnail400Url) > 0 Then
            list.Add(Thumbnail400Url)
        End If

        If (order And Entities.SearchResultsColumns.Thumbnail400Width) > 0 Then
            list.Add(Thumbnail400Width)
        End If

        ' The unsized thumbnail flags map to the plain thumbnail_* names, kept apart from the 30,
        ' 110 and 400 px variants tested above.
        If (order And Entities.SearchResultsColumns.ThumbnailHeight) > 0 Then
            list.Add(ThumbnailHeight)
        End If

        If (order And Entities.SearchResultsColumns.ThumbnailHtmlTag) > 0 Then
            list.Add(ThumbnailHtmlTag)
        End If

        If (order And Entities.SearchResultsColumns.ThumbnailUrl) > 0 Then
            list.Add(ThumbnailUrl)
        End If

        If (order And Entities.SearchResultsColumns.ThumbnailWidth) > 0 Then
            list.Add(ThumbnailWidth)
        End If

        If (order And Entities.SearchResultsColumns.Title) > 0 Then
            list.Add(Title)
        End If

        ' ToArray copies the collected names into the fixed string array that callers pass on as
        ' the column list.
        Return list.ToArray()

    End Function

#Region "Constants"

    ''' <summary>
    ''' The response column carrying the count of results; FromEntityColumns always puts it first.
    ''' </summary>
    Public Shared ReadOnly Property NbResults() As String
        Get
            Return "nb_results"
        End Get
    End Property



    ''' <summary>
    ''' Each property below returns a fixed literal. Changing one changes the name sent for that
    ''' column everywhere FromEntityColumns is used.
    ''' </summary>
    Public Shared ReadOnly Property Id() As String
        Get
            Return "id"
        End Get
    End Property


    Public Shared ReadOnly Property Title() As String
        Get
            Return "title"
        End Get
    End Property


    Public Shared ReadOnly Property CreatorName() As String
        Get
            Return "creator_name"
        End Get
    End Property


    Public Shared ReadOnly Property CreatorId() As String
        Get
            Return "creator_id"
        End Get
    End Property


    Public Shared ReadOnly Property ThumbnailUrl() As String
        Get
            Return "thumbnail_url"
        End Get
    End Property


    Public Shared ReadOnly Property ThumbnailHtmlTag() As String
        Get
            Return "thumbnail_html_tag"
        End Get
    End Property


    Public Shared ReadOnly Property ThumbnailWidth() As String
        Get
            Return "thumbnail_width"
        End Get
    End Property


    Public Shared ReadOnly Property ThumbnailHeight() As String
        Get
            Return "thumbnail_height"
        End Get
    End Property


    Public Shared ReadOnly Property AffiliationLink() As String
        Get
            Return "affiliation_link"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail30Url() As String
        Get
            Return "thumbnail_30_url"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail30Width() As String
        Get
            Return "thumbnail_30_width"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail30Height() As String
        Get
            Return "thumbnail_30_height"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail110Url() As String
        Get
            Return "thumbnail_110_url"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail110Width() As String
        Get
            Return "thumbnail_110_width"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail110Height() As String
        Get
            Return "thumbnail_110_height"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail400Url() As String
        Get
            Return "thumbnail_400_url"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail400Width() As String
        Get
            Return "thumbnail_400_width"
        End Get
    End Property


    Public Shared ReadOnly Property Thumbnail400Height() As String
        Get
            Return "thumbnail_400_height"
        End Get
    End Property


    Public Shared ReadOnly Property FlvUrl() As String
        Get
            Return "flv_url"
        End Get
    End Property


    Public Shared ReadOnly Property MediaTypeId() As String
        Get
            Return "media_type_id"
        End Get
    End Property


    ''' <summary>
    ''' Filled from the RepresentiveCategory flag; Cat1Hierarchy comes from
    ''' RepresentiveCategoryHierarchy.
    ''' </summary>
    Public Shared ReadOnly Property Cat1() As String
        Get
            Return "cat1"
        End Get
    End Property


    Public Shared ReadOnly Property Cat1Hierarchy() As String
        Get
            Return "cat1_hierarchy"
        End Get
    End Property


    ''' <summary>
    ''' Filled from the ConceptualCategory flag; Cat2Hierarchy comes from
    ''' ConceptualCategoryHierarchy.
    ''' </summary>
    Public Shared ReadOnly Property Cat2() As String
        Get
            Return "cat2"
        End Get
    End Property


    Public Shared ReadOnly Property Cat2Hierarchy() As String
        Get
            Return "cat2_hierarchy"
        End Get
    End Property


    ''' <summary>
    ''' nb_views and nb_downloads are also returned as sort keys by SearchResultsOrder, which uses
    ''' the same literals.
    ''' </summary>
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


    Public Shared ReadOnly Property CreationDate() As String
        Get
            Return "creation_date"
        End Get
    End Property


    Public Shared ReadOnly Property Keywords() As String
        Get
            Return "keywords"
        End Get
    End Property


    Public Shared ReadOnly Property Licenses() As String
        Get
            Return "licenses"
        End Get
    End Property


    ''' <summary>
    ''' Filled from the AvailableForSubscription flag, which FromEntityColumns tests second, right
    ''' after AffiliationLink, so it sits near the front of the array when requested.
    ''' </summary>
    Public Shared ReadOnly Property AvailableForSubscription() As String
        Get
            Return "available_for_subscription"
        End Get
    End Property

#End Region
End Class
End Namespace
