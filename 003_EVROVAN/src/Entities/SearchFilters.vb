Namespace Entities
''' <summary>
''' Represents Image Search Filters
''' </summary>
<Serializable>
Public Class SearchFilters

    Public Sub New()
        ContentType = SearchResultsContentType.All
        Licenses = SearchResultsLicense.All
        Orientation = SearchOrientation.All
        Age = SearchResultsAge.All
        VideoDuration = SearchVideoDuration.All
        MaxXSPrice = SearchXSPrice.All
    End Sub


    ''' <summary>
    ''' Gets or Sets one or both types: photo and/or illustration or both
    ''' </summary>
    ''' <remarks>
    ''' Represents Shutterstock Content Type
    ''' </remarks>
    Public Property ContentType As SearchResultsContentType

    ''' <summary>
    ''' Indicates if offensive content is included
    ''' </summary>
    ''' <remarks>
    ''' Represents Telrolin and Shutterstock Search Offensive
    ''' </remarks>
    Public Property Offensive As Boolean

    ''' <summary>
    ''' Isolated attributes prevent items from being excluded due to objectionable items elsewhere in the scene. For example, in an image depicting an ecosystem, the isolated muskrat won’t be left out of the search results because of the hawk looming ominously in the background.
    ''' </summary>
    ''' <remarks>
    ''' Represents Shutterstock Isolated Content
    ''' </remarks>
    Public Property IsolatedContents As Boolean
	''' <summary>
	''' Panoramic images are the images in the panoramic size range from our upload resolution/sizes page, combining two image files for a wide image view at an extreme aspect ratio. If a photo is of extreme aspect ratio, but can’t be stitched together, the file won’t be categorized as a panoramic image.
	''' </summary>
    Public Property PanoramicImages As Boolean
	''' <summary>
	''' Represents all available licenses
	''' </summary>
    Public Property Licenses As SearchResultsLicense
	''' <summary>
	''' Represents Shutterstock Orientation
	''' </summary>
    Public Property Orientation As SearchOrientation
	''' <summary>
	''' Represents Media Age
	''' </summary>
    Public Property Age As SearchResultsAge
    Public Property VideoDuration As SearchVideoDuration
    Public Property MaxXSPrice As SearchXSPrice
    Public Property MaxXPrice As Integer?
End Class
End Namespace
