' Describes the filter struct nested in a search request, with each property written under the
' wire member name in its attribute. Content types, offensive content, isolated and panoramic
' images and licence levels are Integer flags. Orientation and Age take the string codes produced
' by SearchOrientations and SearchAges.
Imports CookComputing.XmlRpc

Namespace XmlRpc

    ''' <summary>
    ''' With Ignore mapping, an Orientation or Age left as Nothing is not sent. The Integer flags
    ''' always serialize, as 0 when unset.
    ''' </summary>
    <Serializable()> _
    <XmlRpcMissingMapping(MappingAction.Ignore)> _
    Public Class SearchFilters

        ''' <summary>
        ''' Each content type has its own key, so several types can be flagged in one request.
        ''' </summary>
        <XmlRpcMember("content_type:photo")> _
        Public Property ContentTypePhoto As Integer

        <XmlRpcMember("content_type:illustration")> _
        Public Property ContentTypeIllustration As Integer

        <XmlRpcMember("content_type:vector")> _
        Public Property ContentTypeVector As Integer

        <XmlRpcMember("content_type:video")> _
        Public Property ContentTypeVideo As Integer

        <XmlRpcMember("content_type:all")> _
        Public Property ContentTypeAll As Integer

        <XmlRpcMember("offensive:2")> _
        Public Property Offensive As Integer

        ''' <summary>
        ''' The member name is sent exactly as written, including the space before the colon.
        ''' </summary>
        <XmlRpcMember("isolated :on")> _
        Public Property IsolatedContents As Integer

        <XmlRpcMember("panoramic:on")> _
        Public Property PanoramicImages As Integer

        <XmlRpcMember("license_L:on")> _
        Public Property LicenseL As Integer

        <XmlRpcMember("license_XL:on")> _
        Public Property LicenseXL As Integer

        <XmlRpcMember("license_XXL:on")> _
        Public Property LicenseXXL As Integer

        <XmlRpcMember("license_V_HD1080:on")> _
        Public Property LicenseVHD1080 As Integer

        <XmlRpcMember("license_V_HD720:on")> _
        Public Property LicenseVHD720 As Integer

        <XmlRpcMember("license_X:on")> _
        Public Property LicenseX As Integer

        <XmlRpcMember("licence_E:on")> _
        Public Property LicenseE As Integer

        ''' <summary>
        ''' Expected to hold a SearchOrientations code such as "horizontal". FromEntityOrientation
        ''' returns Nothing for an unlisted enum value, and in that case the member is dropped.
        ''' </summary>
        <XmlRpcMember("orientation")> _
        Public Property Orientation As String

        ''' <summary>
        ''' Expected to hold a SearchAges code such as "6m", produced by FromEntityAge.
        ''' </summary>
        <XmlRpcMember("age")> _
        Public Property Age As String

    End Class

End Namespace
