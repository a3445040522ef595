Namespace Entities
''' <summary>
''' Represents Telrolin and Vectorstock Data
''' </summary>
<Serializable>
Public Class TelrolinData
#Region "Advanced Search"
#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of TelrolinData
    ''' </summary>
    Public Sub New()
        _Languages = New List(Of Language)()
    End Sub
#End Region
#Region "Member Variables"

#End Region
#End Region
#Region "Public Properties"
    ''' <summary>
    ''' Gets or Sets the Number of Medias
    ''' </summary>
    Public Property NumberOfMedia As Integer

    Private _Languages As List(Of Language)

    ''' <summary>
    ''' Gets or Sets the Supported Language
    ''' </summary>
    Public Property Languages As IEnumerable(Of Language)
        Get
            ' Returns the empty list the constructor makes until the Friend setter has run.
            Return _Languages
        End Get
        Friend Set(value As IEnumerable(Of Language))
            ' ToList copies the sequence, so later changes to the caller's source do not show
            ' here. Passing Nothing throws ArgumentNullException.
            _Languages = value.ToList
        End Set
    End Property
#End Region

End Class
End Namespace
