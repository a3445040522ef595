Imports System
Namespace Entities
''' <summary>
''' Represents a media license type
''' </summary>
<Serializable(), _
Flags()> _
Public Enum SearchResultsLicense
    ''' <summary>
    ''' Select L license
    ''' </summary>
    L = 1
    ''' <summary>
    ''' Select XL license
    ''' </summary>
    XL = 2
    ''' <summary>
    ''' Select XXL license
    ''' </summary>
    XXL = 4
    ''' <summary>
    ''' Select VHD HD1080 license
    ''' </summary>
    VHD1080 = 8
    ''' <summary>
    ''' Select VHD HD720 license
    ''' </summary>
    VHD720 = 16
    ''' <summary>
    ''' Select X license
    ''' </summary>
    X = 32
    ''' <summary>
    ''' Select E license
    ''' </summary>
    E = 64
    ''' <summary>
    ''' Represents all available licence
    ''' </summary>
    All = L Or XL Or XXL Or VHD1080 Or VHD720 Or X Or E
End Enum
End Namespace
