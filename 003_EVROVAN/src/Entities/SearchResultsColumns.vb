' Bit flags that name the columns a search result can carry. Each named column is its own power of
' two, from Id at 1 up to AvailableForSubscription at 536870912 (2^29), so columns combine with Or
' and are tested with And. IPartnerService.GetSearchResults takes one such combination and
' defaults it to Base.
Namespace Entities
<Serializable(), Flags()> _
Public Enum SearchResultsColumns
    Id = 1
    Title = 2
    CreatorName = 4
    CreatorId = 8
    ThumbnailUrl = 16
    ThumbnailHtmlTag = 32
    ThumbnailWidth = 64
    ThumbnailHeight = 128
    AffiliationLink = 256

    Thumbnail30Url = 512
    Thumbnail30Width = 1024
    Thumbnail30Height = 2048
    Thumbnail110Url = 4096
    Thumbnail110Width = 8192
    Thumbnail110Height = 16384
    Thumbnail400Url = 32768
    Thumbnail400Width = 65536
    Thumbnail400Height = 131072

    FlvUrl = 262144
    MediaTypeId = 524288
    RepresentiveCategory = 1048576
    RepresentiveCategoryHierarchy = 2097152
    ConceptualCategory = 4194304
    ConceptualCategoryHierarchy = 8388608
    NumberViews = 16777216
    NumberDownloads = 33554432
    CreationDate = 67108864
    Keywords = 134217728
    Licenses = 268435456
    AvailableForSubscription = 536870912

    ''' <summary>
    ''' All is 2^30 − 1, the Or of the thirty single-column bits from 1 through 536870912.
    ''' </summary>
    All = 1073741823
    ''' <summary>
    ''' Base is the common columns plus the unnamed bit 1073741824 (2^30), for a total of
    ''' 1275884031. That extra bit lies outside All, so (Base And All) is not equal to Base.
    ''' </summary>
    Base = _
        Id Or
        Title Or
        CreatorName Or
        CreatorId Or
        ThumbnailUrl Or
        ThumbnailHtmlTag Or
        ThumbnailWidth Or
        ThumbnailHeight Or
        AffiliationLink Or
        Thumbnail110Url Or
        Thumbnail110Width Or
        Thumbnail110Height Or
        FlvUrl Or
        MediaTypeId Or
        CreationDate Or
        Keywords Or
        1073741824
End Enum
End Namespace
