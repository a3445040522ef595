' Defines the search request struct, with each property written under the member name in its
' attribute and Filters nesting a SearchFilters struct. LanguageID, Limit, Offset, ThumbnailSize
' and DetailLevel are plain Integers that cannot be Nothing. They are therefore always written, as
' 0 when never assigned.
Imports CookComputing.XmlRpc

Namespace XmlRpc

    ''' <summary>
    ''' Request for offer of search
    ''' </summary>
    <Serializable()> _
    <XmlRpcMissingMapping(MappingAction.Ignore)> _
    Public Class SearchRequest

        ''' <summary>
        ''' MappingAction.Ignore on this class leaves any member set to Nothing out of the struct, so
        ''' an unset string, nullable ID or Filters is not sent.
        ''' </summary>
        <XmlRpcMember("language_id")> _
        Public Property LanguageID As Integer

        <XmlRpcMember("words")> _
        Public Property Words As String

        <XmlRpcMember("creator_id")> _
        Public Property CreatorID As Integer?

        <XmlRpcMember("cat1_id")> _
        Public Property Category1ID As Integer?

        <XmlRpcMember("cat2_id")> _
        Public Property Category2ID As Integer?

        ''' <summary>
        ''' Unlike the other IDs, this one is a String, so it is sent as an XML-RPC string rather
        ''' than an integer.
        ''' </summary>
        <XmlRpcMember("gallery_id")> _
        Public Property GalleryID As String

        <XmlRpcMember("color_name")> _
        Public Property ColorName As String

        <XmlRpcMember("country_id")> _
        Public Property CountryID As Integer?

        <XmlRpcMember("media_id")> _
        Public Property MediaID As Integer?

        <XmlRpcMember("model_id")> _
        Public Property ModelID As Integer?

        <XmlRpcMember("serie_id")> _
        Public Property SerieID As Integer?

        <XmlRpcMember("similia_id")> _
        Public Property SimiliaID As Integer?

        ''' <summary>
        ''' The nested struct applies its own Ignore mapping, so only the filter members it keeps
        ''' appear inside this member.
        ''' </summary>
        <XmlRpcMember("filters")> _
        Public Property Filters As SearchFilters

        <XmlRpcMember("order")> _
        Public Property Order As String

        ''' <summary>
        ''' Limit and Offset are always sent. A caller that assigns neither sends 0 for both.
        ''' </summary>
        <XmlRpcMember("limit")> _
        Public Property Limit As Integer

        <XmlRpcMember("offset")> _
        Public Property Offset As Integer

        <XmlRpcMember("thumbnail_size")> _
        Public Property ThumbnailSize As Integer

        <XmlRpcMember("detail_level")> _
        Public Property DetailLevel As Integer

    End Class

End Namespace
