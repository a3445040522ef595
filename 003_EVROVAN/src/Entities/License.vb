Namespace Entities
''' <summary>
''' Represents Shutterstock and Telrolin license
''' </summary>
<Serializable>
Public Class License

    ''' <summary>
    ''' Gets or Sets the license name
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    ''' Gets or Sets the license price in cents
    ''' </summary>
    Public Property Price As Int32

    ''' <summary>
    ''' Gets or Sets the license detail
    ''' </summary>
    Public Property Detail As LicenseDetail
End Class
End Namespace
