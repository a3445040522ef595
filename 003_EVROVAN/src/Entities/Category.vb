Namespace Entities
''' <summary>
''' Represents Shutterstock and Telrolin Categories
''' </summary>
<Serializable>
Public Class Category
Inherits EntityBase(Of Int32)
    ''' <summary>
    ''' Gets or Sets the Number of SubCategories
    ''' </summary>
    Public Property NumberOfSubCategory As Integer
End Class
End Namespace
