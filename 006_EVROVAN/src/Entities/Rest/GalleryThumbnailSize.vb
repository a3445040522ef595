' Maps the entity gallery thumbnail size to the integer size sent in REST requests. The class
' holds only shared read-only values, and its private constructor keeps it from being
' instantiated.
Namespace Entities.Rest
<System.Serializable()> _
Public NotInheritable Class GalleryThumbnailSize

  Private Sub New()
  End Sub


  Public Shared Function FromEntitySize(size As EVROVAN.Entities.GalleryThumbnailSize) As Integer
    Select Case size
      Case entities.GalleryThumbnailSize.Size160
        Return Size160

      Case entities.GalleryThumbnailSize.Size110
        Return Size110

      Case Else
        ' Every value other than Size160 and Size110, including undefined ones, gives 400.
        Return Size400
    End Select
  End Function


  Public Shared ReadOnly Property Size160 As Integer
    Get
      Return 160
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
