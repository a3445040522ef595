Namespace Entities
''' <summary>
''' Represents Shutterstock and Telrolin license details object
''' </summary>
<Serializable>
Public Class LicenseDetail

    ''' <summary>
    ''' Gets or Set the Width
    ''' </summary>
    Public Property Width As Nullable(Of Double)
    ''' <summary>
    ''' Gets or Set the Height
    ''' </summary>
    Public Property Height As Nullable(Of Double)

    ''' <summary>
    ''' Gets or Set the dpi
    ''' </summary>
    Public Property Dpi As Nullable(Of Int32)

    ''' <summary>
    ''' Gets or Set the shutterstock license phrase
    ''' </summary>
    Public Property Phrase As String

    ''' <summary>
    ''' Gets or Set the Vectorstock license abbreviation
    ''' </summary>
    Public Property DisplayAbbreviation As String

    Public Property DisplayAbbreviationLocal As String

    ''' <summary>
    ''' Gets or Set the Width/Height ratio
    ''' </summary>
    Public Property Ratio As Nullable(Of Double)

End Class
End Namespace
