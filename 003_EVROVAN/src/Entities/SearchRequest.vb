Namespace Entities

    ''' <summary>
    ''' Nullable ids let an unset filter be Nothing rather than 0.
    ''' </summary>
    <Serializable()> _
    Public Class SearchRequest
        ''' <summary>
        ''' Each new request starts with English US as the language, 32 as MaximumResult, Size110
        ''' thumbnails and Base detail, so callers only set what differs; Offset is not set here and
        ''' stays 0.
        ''' </summary>
        Public Sub New()
            LanguageID = Languages.EnglishUS
            MaximumResult = 32
            ThumbnailSize = SearchThumbnailSize.Size110
            DetailLevel = SearchDetailLevel.Base
        End Sub

        Public Property LanguageID As Integer
        Public Property Words As String
        Public Property CreatorId As Integer?
        Public Property RepresentativeCategoryId As Integer?
        Public Property ConceptualCategoryId As Integer?
        ''' <summary>
        ''' GalleryId is a String rather than Integer?, so an unset gallery filter is Nothing
        ''' without a nullable wrapper.
        ''' </summary>
        Public Property GalleryId As String
        Public Property ColorName As String
        Public Property CountryId As Integer?
        Public Property MediaId As Integer?
        Public Property ModelId As Integer?
        Public Property SerieId As Integer?
        Public Property SimiliaId As Integer?
        ''' <summary>
        ''' The constructor does not set this, so it holds the default value of SearchResultsOrder
        ''' until assigned.
        ''' </summary>
        Public Property ResultsOrderCriteria As SearchResultsOrder
        ''' <summary>
        ''' MaximumResult and Offset are plain Integer, so both read 0 unless assigned.
        ''' </summary>
        Public Property MaximumResult As Integer
        Public Property Offset As Integer
        Public Property ThumbnailSize As SearchThumbnailSize
        Public Property DetailLevel As SearchDetailLevel
        ''' <summary>
        ''' Left Nothing after construction, like Words and ColorName.
        ''' </summary>
        Public Property Filters As SearchFilters
    End Class

End Namespace
