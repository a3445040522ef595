' Flag set of media kinds; All is Photo Or Illustration Or Video, which is 7.
Namespace Entities
<Serializable(), Flags()>
    Public Enum SearchResultsContentType
        Photo = 1
        Illustration = 2
        Video = 4
        All = Photo Or _
                     Illustration Or _
                     Video

    End Enum
End Namespace
