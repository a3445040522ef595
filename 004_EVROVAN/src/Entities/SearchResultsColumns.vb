Imports System
Namespace Entities
''' <summary>
''' Represents all result columns
''' </summary>
<Serializable(), _
Flags()> _
Public Enum SearchResultsColumns
    ''' <summary>
    ''' Select the Media Id column
    ''' </summary>
    Id = 1
    ''' <summary>
    ''' Select the Title column
    ''' </summary>
    Title = 2
    ''' <summary>
    ''' Select the Creator Name column
    ''' </summary>
    CreatorName = 4
    ''' <summary>
    ''' Select the Creator Id column
    ''' </summary>
    CreatorId = 8
    ''' <summary>
    ''' Select the Thumbnail Url column
    ''' </summary>
    ThumbnailUrl = 16
    ''' <summary>
    ''' Select the Thumbnail HTML Tag column
    ''' </summary>
    ThumbnailHtmlTag = 32
    ''' <summary>
    ''' Select the Thumbnail Width column
    ''' </summary>
    ThumbnailWidth = 64
    ''' <summary>
    ''' Select the Thumbnail Height column
    ''' </summary>
    ThumbnailHeight = 128
    ''' <summary>
    ''' Select the Affiliation Link column
    ''' </summary>
    AffiliationLink = 256
    ''' <summary>
    ''' Select the Thumbnail 30 Url column
    ''' </summary>
    Thumbnail30Url = 512
    ''' <summary>
    ''' Select the Thumbnail 30 Width column
    ''' </summary>
    Thumbnail30Width = 1024
    ''' <summary>
    ''' Select the Thumbnail 30 Height column
    ''' </summary>
    Thumbnail30Height = 2048
    ''' <summary>
    ''' Select the Thumbnail 110 Url column
    ''' </summary>
    Thumbnail110Url = 4096
    ''' <summary>
    ''' Select the Thumbnail 110 Width column
    ''' </summary>
    Thumbnail110Width = 8192
    ''' <summary>
    ''' Select the Thumbnail 110 Height column
    ''' </summary>
    Thumbnail110Height = 16384
    ''' <summary>
    ''' Select the Thumbnail 400 Url column
    ''' </summary>
    Thumbnail400Url = 32768
    ''' <summary>
    ''' Select the Thumbnail 400 Width column
    ''' </summary>
    Thumbnail400Width = 65536
    ''' <summary>
    ''' Select the Thumbnail 400 Height column
    ''' </summary>
    Thumbnail400Height = 131072
    ''' <summary>
    ''' Select the Flv Url column
    ''' </summary>
    FlvUrl = 262144
    ''' <summary>
    ''' Select the Media Type Id column
    ''' </summary>
    MediaTypeId = 524288
    ''' <summary>
    ''' Select the Representive Category column
    ''' </summary>
    RepresentiveCategory = 1048576
    ''' <summary>
    ''' Select the Representive Category Hierarchy column
    ''' </summary>
    RepresentiveCategoryHierarchy = 2097152
    ''' <summary>
    ''' Select the Conceptual Category column
    ''' </summary>
    ConceptualCategory = 4194304
    ''' <summary>
    ''' Select the Conceptual Category Hierarchy column
    ''' </summary>
    ConceptualCategoryHierarchy = 8388608
    ''' <summary>
    ''' Select the Number Views column
    ''' </summary>
    NumberViews = 16777216
    ''' <summary>
    ''' Select the Number Downloads column
    ''' </summary>
    NumberDownloads = 33554432
    ''' <summary>
    ''' Select the Creation Date column
    ''' </summary>
    CreationDate = 67108864
    ''' <summary>
    ''' Select the Keywords column
    ''' </summary>
    Keywords = 134217728
    ''' <summary>
    ''' Select the Licenses column
    ''' </summary>
    Licenses = 268435456
    ''' <summary>
    ''' Select the Available For Subscription column
    ''' </summary>
    AvailableForSubscription = 536870912
    ''' <summary>
    ''' Select all columns
    ''' </summary>
    All = Id Or Title Or CreatorName Or CreatorId _
    Or ThumbnailUrl Or ThumbnailHtmlTag Or ThumbnailWidth Or ThumbnailHeight _
    Or AffiliationLink _
    Or Thumbnail30Url Or Thumbnail30Width Or Thumbnail30Height _
    Or Thumbnail110Url Or Thumbnail110Width Or Thumbnail110Height _
    Or Thumbnail400Url Or Thumbnail400Width Or Thumbnail400Height _
    Or FlvUrl Or MediaTypeId Or RepresentiveCategory Or RepresentiveCategoryHierarchy _
    Or ConceptualCategory Or ConceptualCategoryHierarchy _
    Or NumberViews Or NumberDownloads Or CreationDate Or Keywords _
    Or Licenses Or AvailableForSubscription
    ''' <summary>
    ''' Represents the base Colums selection
    ''' </summary>
    Base = Id Or Title Or CreatorName Or CreatorId _
    Or ThumbnailUrl Or ThumbnailHtmlTag Or ThumbnailWidth Or ThumbnailHeight _
    Or AffiliationLink _
    Or Thumbnail110Url Or Thumbnail110Width Or Thumbnail110Height _
    Or FlvUrl Or MediaTypeId _
    Or CreationDate Or Keywords _
    Or &H40000000
End Enum
End Namespace
