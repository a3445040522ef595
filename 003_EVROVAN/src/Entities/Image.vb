Namespace Entities
''' <summary>
''' Represents Shutterstock and Telrolin System Image
''' </summary>
<Serializable>
Public Class Image
    ''' <summary>
    ''' Gets or Sets the Image Url
    ''' </summary>
    Public Property Url As String
    ''' <summary>
    ''' Gets or Sets the Html Image Tag
    ''' </summary>
    Public Property HtmlTag As String

    ''' <summary>
    ''' Gets or Sets the Image width
    ''' </summary>
    Public Property Width As Int32

    ''' <summary>
    ''' Gets or Sets the Image height
    ''' </summary>
    Public Property Height As Int32
End Class
End Namespace
