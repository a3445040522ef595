Namespace Entities
''' <summary>
''' Adds account details to the inherited User fields. The credit counts and credit value are
''' Double, not Integer, so fractional amounts survive; compare them with care.
''' </summary>
<Serializable()> _
Public Class UserData
    Inherits User

#Region "Properties"

    ''' <summary>
    ''' Gets or sets the users last name.
    ''' </summary>
    Public Property LastName As String

    ''' <summary>
    ''' Gets or sets the users language.
    ''' </summary>
    Public Property Language As Language

    ''' <summary>
    ''' Gets or sets the users number of credits.
    ''' </summary>
    Public Property NumberOfCredits As Double

    ''' <summary>
    '''  Gets or sets the users number of credits localized.
    ''' </summary>
    Public Property NumberOfCreditsLocalized As Double

    ''' <summary>
    ''' Gets or sets the users credit value.
    ''' </summary>
    Public Property CreditValue As Double

    ''' <summary>
    ''' Gets or sets the users currency.
    ''' </summary>
    Public Property Currency As Currency

    ''' <summary>
    ''' Gets or sets if the user has a subscription.
    ''' </summary>
    Public Property HasSubscription As Boolean

    ''' <summary>
    ''' Gets or sets the users preferred video format.
    ''' </summary>
    Public Property PreferredVideoFormat As String

#End Region

End Class
End Namespace
