Imports EVROVAN.Entities 

Namespace Entities
''' <summary>
''' Represents Shutterstock and Telrolin Media
''' </summary>
<Serializable>
Public Class Media
Inherits EntityBase(Of Int32)
    ''' <summary>
    ''' Gets or Sets Creator link containing Username and Copyright Name
    ''' </summary>
    Public Property Creator As User
    ''' <summary>
    ''' Gets or Sets the Thumbnail Url
    ''' </summary>
    Public Property Thumbnail As Image
    ''' <summary>
    ''' Gets or Sets Thumbnail Url of 30 pixels width
    ''' </summary>
    Public Property Thumbnail30 As Image
    ''' <summary>
    ''' Gets or Sets Thumbnail Url of 110 pixels width
    ''' </summary>
    Public Property Thumbnail110 As Image
    ''' <summary>
    ''' Gets or Sets Thumbnail Url of 400 pixels width
    ''' </summary>
    Public Property Thumbnail400 As Image
    ''' <summary>
    ''' Gets or Sets the available Licenses
    ''' </summary>
    Public Property Licenses As IEnumerable(Of License)
    ''' <summary>
    ''' Gets or Sets the Number of Visits
    ''' </summary>
    Public Property Views As Nullable(Of Int32)
    ''' <summary>
    ''' Gets or Sets the Number of Downloads. Only Admin and Media Buyer is supported
    ''' </summary>
    Public Property Downloads As Nullable(Of Int32)

    ''' <summary>
    ''' Gets or Sets a list of searchkeywords for the media
    ''' </summary>
    Public Property Keywords As IEnumerable(Of String)

    ''' <summary>
    ''' Gets or Sets the Conceptual Category
    ''' </summary>
    Public Property ConceptualCategory As Category

    ''' <summary>
    ''' Gets or Sets the Conceptual Sub-Categories
    ''' </summary>
    Public Property ConceptualSubCategories As IEnumerable(Of Category)

    ''' <summary>
    ''' Gets or Sets the Representative Category
    ''' </summary>
    Public Property RepresentativeCategory As Category

    ''' <summary>
    ''' Gets or Sets the Representative Sub-Categories
    ''' </summary>
    Public Property RepresentativeSubCategories As IEnumerable(Of Category)

    ''' <summary>
    ''' Gets or Sets the Media Type (Illustration, Photo, Vector, etc...)
    ''' </summary>
    Public Property MediaTypeId As Nullable(Of Int32)

    ''' <summary>
    ''' Gets or Sets the creation date
    ''' </summary>
    Public Property CreationDate As Nullable(Of DateTime)

    ''' <summary>
    ''' Gets or Sets Image Association Link
    ''' </summary>
    Public Property AffiliationLink As String

    Public Property Country As Country
    Public Property Width As Nullable(Of Int32)
    Public Property Height As Nullable(Of Int32)
    Public Property HasReleases As Nullable(Of Boolean)
    Public Property AvailableForSubscription As Nullable(Of Boolean)
End Class
End Namespace
