' Extends User with the member's language, credit count, credit value and currency.
Namespace Entities

    <Serializable()> _
    Public Class UserData
        Inherits User

        Public Property Language As Language
        Public Property NumberOfCredits As Double
        Public Property CreditValue As Double
        Public Property Currency As Currency
    End Class

End Namespace
