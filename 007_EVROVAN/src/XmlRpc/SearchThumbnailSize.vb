Namespace XmlRpc
''' <summary>
''' This API method allows to search pictures by keywords and return image thumbnails information.
''' By default, the size of thumbnails is 110 x 110 pixels. You can use the thumbnail_size parameter to get thumbnails on other sizes:
''' <list type="bullet">
'''   <item>0 = 30 x 30 px</item>
'''   <item>1 = 110 x 110 px (default)</item>
'''   <item>2 = 400 x 400 px</item>
''' </list>
''' </summary>
<Serializable()>
Public NotInheritable Class SearchThumbnailSize

    Private Sub New()
    End Sub


    ''' <summary>
    ''' Returns the thumbnail edge in pixels (30, 110 or 400), not a 0 to 2 index.
    ''' </summary>
    Public Shared Function FromEntitySize(ByVal size As Entities.SearchThumbnailSize) As Integer
        Select Case size
            Case EVROVAN.Entities.SearchThumbnailSize.Size30
                Return SearchThumbnailSize.Size30
            Case EVROVAN.Entities.SearchThumbnailSize.Size110
                Return SearchThumbnailSize.Size110
            ' Size400 and any other value, defined or not, map to 400.
            Case Else
                Return Size400
        End Select
    End Function

    Public Shared ReadOnly Property Size30() As Integer
        Get
            Return 30
        End Get
    End Property

    Public Shared ReadOnly Property Size110() As Integer
        Get
            Return 110
        End Get
    End Property

    Public Shared ReadOnly Property Size400() As Integer
        Get
            Return 400
        End Get
    End Property

End Class
End Namespace
