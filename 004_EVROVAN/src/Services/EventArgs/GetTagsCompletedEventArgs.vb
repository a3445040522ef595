Imports EVROVAN.Entities

Namespace Services.EventArgs
''' <summary>
''' Defines the event arguments for the GetTagsCompleted event.
''' </summary>
Public Class GetTagsCompletedEventArgs
    Inherits BaseCompletedEventArgs

    Public Property Tags As IEnumerable(Of Tag)
    ''' <summary>
    ''' Type and LanguageId keep the tag kind and the language with the results.
    ''' </summary>
    Public Property Type As TagType
    Public Property LanguageId As Integer

End Class
End Namespace
