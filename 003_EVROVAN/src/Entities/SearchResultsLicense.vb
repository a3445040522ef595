' Flag set of licenses with one bit each, from L at 1 to E at 64. All is the Or of all seven,
' which is 127.
Namespace Entities
<Serializable(), Flags()>
    Public Enum SearchResultsLicense
        L = 1
        XL = 2
        XXL = 4

        VHD1080 = 8
        VHD720 = 16
        X = 32
        E = 64
        All = L Or _
            XL Or _
            XXL Or _
            VHD1080 Or _
            VHD720 Or _
            X Or _
            E

    End Enum
End Namespace
