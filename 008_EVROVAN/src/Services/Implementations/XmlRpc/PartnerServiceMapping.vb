Imports System.Net
Imports AutoMapper
Imports CookComputing.XmlRpc
Imports EVROVAN.Entities
Imports EVROVAN.Extensions
Imports EVROVAN.XmlRpc

Namespace Services.Implementations.XmlRpc
    ''' <summary>
    ''' Holds the AutoMapper configuration that turns XML-RPC response structs into entity objects,
    ''' and turns search request entities into the parameter objects sent to the service.
    ''' DefineMapping registers everything on the static Mapper, so the maps are process-wide and
    ''' shared by all callers. Converters for arrays and nested values call Mapper.Map at conversion
    ''' time, and that links the maps: a Media conversion reaches the Category, License and
    ''' LicenseDetail maps. The user-statistics map hands each member to the Tuple to
    ''' UserAdvancedStatsData map. Struct keys are read either by direct index or through
    ''' GetValueOrDefault and similar helpers with a stated fallback such as -1 or Nothing.
    ''' </summary>
    Friend NotInheritable Class PartnerServiceMapping
        ''' <summary>
        ''' The private constructor prevents instances; the class is used only through
        ''' DefineMapping.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Registers every map on the static AutoMapper Mapper. This must run before any Mapper.Map
        ''' call for these types. The converters inside call Mapper.Map lazily, so the order of
        ''' CreateMap calls within this method does not matter.
        ''' </summary>
        Friend Shared Sub DefineMapping()

            ' A missing "nb_sub_categories" gives -1, so callers can tell "unknown" from 0. Name
            ' is HTML-decoded, so "Food &amp; Drink" becomes "Food & Drink". "name" and "id" are
            ' required; a missing one fails the mapping.
            Mapper.CreateMap(Of XmlRpcStruct, Category)().ForMember(Function(x) x.SubCategoriesCount, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("nb_sub_categories", -1))) _
                                                         .ForMember(Function(x) x.Name, Sub(x) x.MapFrom(Function(a) WebUtility.HtmlDecode(a("name").ToString()))) _
                                                         .ForMember(Function(x) x.Id, Sub(x) x.MapFrom(Function(a) CType(a("id"), Integer)))
            ' Tag reads both keys by direct index with no fallback, unlike the optional count on
            ' Category. Name goes through ToString only, so HTML entities such as "&amp;" stay
            ' encoded here, while Category names are decoded. Popularity goes through the Visual
            ' Basic CType from Object, which accepts a boxed number or a numeric string, so both
            ' 12 and "12" give 12.
            Mapper.CreateMap(Of XmlRpcStruct, Tag)().ForMember(Function(x) x.Popularity, Sub(x) x.MapFrom(Function(a) CType(a("popularity"), Integer))) _
                                                    .ForMember(Function(x) x.Name, Sub(x) x.MapFrom(Function(a) a("name").ToString()))
            ' Select is lazy, so each struct is mapped only when the sequence is enumerated, and
            ' again on every further enumeration. A malformed element fails at that point, not
            ' here.
            Mapper.CreateMap(Of XmlRpcStruct(), IEnumerable(Of Tag))().ConvertUsing(Function(structs) structs.Select(Function(x) Mapper.Map(Of XmlRpcStruct, Tag)(x)))

            ' For this map, "nb_media", "name" and "id" are required. The id is kept as a string.
            Mapper.CreateMap(Of XmlRpcStruct, Gallery)().ForMember(Function(x) x.Thumbnail, Sub(x) x.ResolveUsing(Function(a)
                                                                                                                     ' Thumbnail starts as Nothing and is replaced only
                                                                                                                     ' inside the url check below. The member therefore
                                                                                                                     ' ends up either as a fully read Image or as
                                                                                                                     ' Nothing, never as an Image built from only some of
                                                                                                                     ' the keys.
                                                                                                                     Dim thumbnail As Image = Nothing
                                                                                                                     ' A Thumbnail is built only when "thumbnail_url" is
                                                                                                                     ' present, and then the html tag, height and width
                                                                                                                     ' keys are required too. Without the url, Thumbnail
                                                                                                                     ' is Nothing.
                                                                                                                     If a.ContainsKey("thumbnail_url") Then
                                                                                                                         ' CInt on an Object value accepts integers, doubles
                                                                                                                         ' and numeric strings. Fractional values are rounded
                                                                                                                         ' to the nearest even integer, so a height of 2.5
                                                                                                                         ' gives 2 and 3.5 gives 4. The four keys are read in
                                                                                                                         ' the order shown, and a failure on any of them
                                                                                                                         ' propagates out of the Mapper.Map call for the
                                                                                                                         ' whole Gallery.
                                                                                                                         thumbnail = New Image() With {
                                                                                                                             .Url = a("thumbnail_url").ToString(),
                                                                                                                             .HtmlTag = a("thumbnail_html_tag").ToString(),
                                                                                                                             .Height = CInt(a("thumbnail_height")),
                                                                                                                             .Width = CInt(a("thumbnail_width"))}
                                                                                                                     End If
                                                                                                                     ' Returning Nothing from a ResolveUsing lambda makes
                                                                                                                     ' AutoMapper assign Nothing to Thumbnail, so callers
                                                                                                                     ' must check it before reading Url, Height or Width.
                                                                                                                     Return thumbnail
                                                                                                                 End Function)) _
                                                        .ForMember(Function(x) x.Type, Sub(x) x.ResolveUsing(Function(a)
                                                                                                                ' The state is compared as text, so both an integer
                                                                                                                ' 0 and the string "0" count as Unpublished. A
                                                                                                                ' missing state, or any value other than 0 or 1,
                                                                                                                ' gives Unknown.
                                                                                                                If a.ContainsKey("state") Then
                                                                                                                    ' ToString turns an integer or string state into
                                                                                                                    ' text before matching. The comparison against the
                                                                                                                    ' two literals is exact, so a boolean True ("True"),
                                                                                                                    ' "01" or " 1" all fall through to Unknown.
                                                                                                                    Select Case a("state").ToString()
                                                                                                                        Case "0"
                                                                                                                            ' Unpublished is returned from inside the Select,
                                                                                                                            ' which skips the Unknown fallback at the end of the
                                                                                                                            ' lambda.
                                                                                                                            Return GalleryType.Unpublished
                                                                                                                        Case "1"
                                                                                                                            ' Likewise, Published returns immediately, for
                                                                                                                            ' example for an XML-RPC int 1 or the string "1".
                                                                                                                            Return GalleryType.Published
                                                                                                                    End Select
                                                                                                                End If
                                                                                                                ' This line runs when the key is absent, or when the
                                                                                                                ' Select matched neither case, because the Select
                                                                                                                ' has no Case Else. For example, state 2 lands here
                                                                                                                ' and gives Unknown.
                                                                                                                Return GalleryType.Unknown
                                                                                                            End Function)) _
                                                        .ForMember(Function(x) x.MediaCount, Sub(x) x.MapFrom(Function(a) CType(a("nb_media"), Integer))) _
                                                        .ForMember(Function(x) x.Name, Sub(x) x.MapFrom(Function(a) a("name").ToString())) _
                                                        .ForMember(Function(x) x.Id, Sub(x) x.MapFrom(Function(a) a("id").ToString()))
            ' Galleries use the same lazy Select pattern as tags. The returned sequence holds no
            ' Gallery objects until it is enumerated, and each enumeration runs the XmlRpcStruct
            ' to Gallery map again and builds new Gallery instances. Callers that need stable
            ' instances, for example to edit them, must materialize the sequence with ToList
            ' first.
            Mapper.CreateMap(Of XmlRpcStruct(), IEnumerable(Of Gallery))().ConvertUsing(Function(structs) structs.Select(Function(x) Mapper.Map(Of XmlRpcStruct, Gallery)(x)))

            ' Color reads the same two keys by direct index as Country below. It is used directly,
            ' and also through the keyed-struct converter at the end of this method, where each
            ' value under a string key becomes one Color.
            Mapper.CreateMap(Of XmlRpcStruct, Color)().ForMember(Function(x) x.Name, Sub(x) x.MapFrom(Function(a) a("name").ToString())) _
                                                      .ForMember(Function(x) x.Id, Sub(x) x.MapFrom(Function(a) CType(a("id"), Integer)))
            ' Country mirrors Color. Name goes through ToString with no HTML decoding, and id goes
            ' through CType from Object, which takes a number or a numeric string.
            Mapper.CreateMap(Of XmlRpcStruct, Country)().ForMember(Function(x) x.Name, Sub(x) x.MapFrom(Function(a) a("name").ToString())) _
                                                        .ForMember(Function(x) x.Id, Sub(x) x.MapFrom(Function(a) CType(a("id"), Integer)))
            ' Countries arrive as an array of structs and are mapped by position, keeping the
            ' array order. Colors and categories at the end of this method are read instead from a
            ' struct keyed by string. As with tags and galleries, mapping happens only when the
            ' sequence is enumerated.
            Mapper.CreateMap(Of XmlRpcStruct(), IEnumerable(Of Country))().ConvertUsing(Function(structs) structs.Select(Function(x) Mapper.Map(Of XmlRpcStruct, Country)(x)))

            ' Identifiers, words, offset and maximum are copied as they are. Thumbnail size and
            ' result order are translated by the FromEntity helpers. DetailLevel is reduced to 0
            ' or 1: 0 stays 0 and any other value, negatives included, becomes 1. For example, 3
            ' becomes 1.
            Mapper.CreateMap(Of SearchRequest, SearchParameters)().ForMember(Function(x) x.Filters, Sub(x) x.MapFrom(Function(a) a.Filters)) _
                                                                  .ForMember(Function(x) x.Words, Sub(x) x.MapFrom(Function(a) a.Words)) _
                                                                  .ForMember(Function(x) x.ThumbSize, Sub(x) x.MapFrom(Function(a) SearchThumbnailSize.FromEntitySize(a.ThumbnailSize))) _
                                                                  .ForMember(Function(x) x.SimilarId, Sub(x) x.MapFrom(Function(a) a.SimiliaId)) _
                                                                  .ForMember(Function(x) x.SerieId, Sub(x) x.MapFrom(Function(a) a.SerieId)) _
                                                                  .ForMember(Function(x) x.ResultsOrder, Sub(x) x.MapFrom(Function(a) SearchResultsOrder.FromEntityOrder(a.ResultsOrderCriteria))) _
                                                                  .ForMember(Function(x) x.ResultsOffset, Sub(x) x.MapFrom(Function(a) a.Offset)) _
                                                                  .ForMember(Function(x) x.ModelId, Sub(x) x.MapFrom(Function(a) a.ModelId)) _
                                                                  .ForMember(Function(x) x.MediaId, Sub(x) x.MapFrom(Function(a) a.MediaId)) _
                                                                  .ForMember(Function(x) x.ResultsMax, Sub(x) x.MapFrom(Function(a) a.MaximumResult)) _
                                                                  .ForMember(Function(x) x.LanguageId, Sub(x) x.MapFrom(Function(a) a.LanguageID)) _
                                                                  .ForMember(Function(x) x.GalleryId, Sub(x) x.MapFrom(Function(a) a.GalleryId)) _
                                                                  .ForMember(Function(x) x.DetailLevel, Sub(x) x.MapFrom(Function(a) If(a.DetailLevel = 0, 0, 1))) _
                                                                  .ForMember(Function(x) x.ContributorId, Sub(x) x.MapFrom(Function(a) a.CreatorId)) _
                                                                  .ForMember(Function(x) x.CountryId, Sub(x) x.MapFrom(Function(a) a.CountryId)) _
                                                                  .ForMember(Function(x) x.ColorName, Sub(x) x.MapFrom(Function(a) a.ColorName)) _
                                                                  .ForMember(Function(x) x.ConceptualCategoryId, Sub(x) x.MapFrom(Function(a) a.ConceptualCategoryId)) _
                                                                  .ForMember(Function(x) x.RepresentativeCategoryId, Sub(x) x.MapFrom(Function(a) a.RepresentativeCategoryId))
            ' A per-type flag is 1 only when ContentType equals that single type. The "<>
            ' ContentType.All" test ensures All sets only ContentTypeAll to 1 and all four
            ' per-type flags to 0. Exactly one of the five flags is therefore 1 for each of the
            ' five named values.
            Mapper.CreateMap(Of SearchFilters, SearchFilterParameters)().ForMember(Function(x) x.ContentTypeVector, Sub(x) x.MapFrom(Function(a) If(a.ContentType = ContentType.Vector And a.ContentType <> ContentType.All, 1, 0))) _
                                                                        .ForMember(Function(x) x.ContentTypeVideo, Sub(x) x.MapFrom(Function(a) If(a.ContentType = ContentType.Video And a.ContentType <> ContentType.All, 1, 0))) _
                                                                        .ForMember(Function(x) x.ContentTypePhoto, Sub(x) x.MapFrom(Function(a) If(a.ContentType = ContentType.Photo And a.ContentType <> ContentType.All, 1, 0))) _
                                                                        .ForMember(Function(x) x.ContentTypeIllustration, Sub(x) x.MapFrom(Function(a) If(a.ContentType = ContentType.Illustration And a.ContentType <> ContentType.All, 1, 0))) _
                                                                        .ForMember(Function(x) x.ContentTypeAll, Sub(x) x.MapFrom(Function(a) If(a.ContentType = ContentType.All, 1, 0))) _
                                                                        .ForMember(Function(x) x.AgeLevels, Sub(x) x.MapFrom(Function(a) SearchAges.FromEntityAge(a.Age)))

            ' Registering this converter before the Media map below is allowed. The lambda looks
            ' up the XmlRpcStruct to Media map only when a conversion runs.
            Mapper.CreateMap(Of XmlRpcStruct(), IEnumerable(Of Media))().ConvertUsing(Function(structs) structs.Select(Function(x) Mapper.Map(Of XmlRpcStruct, Media)(x)))

            ' Each optional member wraps its fallback as CType(Nothing, Object) so that If() has
            ' type Object. With a bare Nothing, the null would be converted to the other branch's
            ' type: CreationDate would become DateTime.MinValue instead of null, and a missing
            ' hierarchy would still be typed as a sequence.
            Mapper.CreateMap(Of XmlRpcStruct, Media)().ForMember(Function(x) x.AffiliationLink, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("affiliation_link", Nothing))) _
                                                      .ForMember(Function(x) x.CreationDate, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("creation_date"), a.GetDateTime("creation_date", DateTime.MinValue), CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.ViewsCount, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of Integer?)("nb_views", Nothing))) _
                                                      .ForMember(Function(x) x.Category1Hierarchy, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("cat1_hierarchy"), CType(a("cat1_hierarchy"), Object()).Select(Function(b) Mapper.Map(Of XmlRpcStruct, Category)(CType(b, XmlRpcStruct))), CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.Category1, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("cat1"), Mapper.Map(Of XmlRpcStruct, Category)(CType(a("cat1"), XmlRpcStruct)), CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.Category2Hierarchy, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("cat2_hierarchy"), CType(a("cat2_hierarchy"), Object()).Select(Function(b) Mapper.Map(Of XmlRpcStruct, Category)(CType(b, XmlRpcStruct))), CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.Category2, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("cat2"), Mapper.Map(Of XmlRpcStruct, Category)(CType(a("cat2"), XmlRpcStruct)), CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.MediaTypeId, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of Integer?)("media_type_id", Nothing))) _
                                                      .ForMember(Function(x) x.Thumbnail400, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("thumbnail_400_html_tag") Or a.ContainsKey("thumbnail_400_url"), New Image() With { _
                                                                                                                                                                    .Height = a.GetValueOrDefault("thumbnail_400_height", -1), _
                                                                                                                                                                    .Width = a.GetValueOrDefault("thumbnail_400_width", -1), _
                                                                                                                                                                    .HtmlTag = a.GetValueOrDefault(Of String)("thumbnail_400_html_tag", Nothing), _
                                                                                                                                                                    .Url = a.GetValueOrDefault(Of String)("thumbnail_400_url", Nothing)}, CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.Thumbnail110, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("thumbnail_110_html_tag") Or a.ContainsKey("thumbnail_110_url"), New Image() With { _
                                                                                                                                                                    .Height = a.GetValueOrDefault("thumbnail_110_height", -1), _
                                                                                                                                                                    .Width = a.GetValueOrDefault("thumbnail_110_width", -1), _
                                                                                                                                                                    .HtmlTag = a.GetValueOrDefault(Of String)("thumbnail_110_html_tag", Nothing), _
                                                                                                                                                                    .Url = a.GetValueOrDefault(Of String)("thumbnail_110_url", Nothing)}, CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.Thumbnail30, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("thumbnail_30_html_tag") Or a.ContainsKey("thumbnail_30_url"), New Image() With { _
                                                                                                                                                                    .Height = a.GetValueOrDefault("thumbnail_30_height", -1), _
                                                                                                                                                                    .Width = a.GetValueOrDefault("thumbnail_30_width", -1), _
                                                                                                                                                                    .HtmlTag = a.GetValueOrDefault(Of String)("thumbnail_30_html_tag", Nothing), _
                                                                                                                                                                    .Url = a.GetValueOrDefault(Of String)("thumbnail_30_url", Nothing)}, CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.Thumbnail, Sub(x) x.ResolveUsing(Function(a) If(a.ContainsKey("thumbnail_html_tag") Or a.ContainsKey("thumbnail_url"), New Image() With { _
                                                                                                                                                                    .Height = a.GetValueOrDefault("thumbnail_height", -1), _
                                                                                                                                                                    .Width = a.GetValueOrDefault("thumbnail_width", -1), _
                                                                                                                                                                    .HtmlTag = a.GetValueOrDefault(Of String)("thumbnail_html_tag", Nothing), _
                                                                                                                                                                    .Url = a.GetValueOrDefault(Of String)("thumbnail_url", Nothing)}, CType(Nothing, Object)))) _
                                                      .ForMember(Function(x) x.Title, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("title", ""))) _
                                                      .ForMember(Function(x) x.Rights, Sub(x) x.ResolveUsing(Function(a)
                                                                                                               ' A missing "licenses" key gives Nothing, while an
                                                                                                               ' empty array gives an empty list. Each array
                                                                                                               ' element must be a struct or the cast fails.
                                                                                                               If a.ContainsKey("licenses") Then
                                                                                                                   ' ToList is needed so the Detail assignments below
                                                                                                                   ' stay on the returned objects. A lazy Select would
                                                                                                                   ' build new License objects on every enumeration,
                                                                                                                   ' and the details attached here would be lost.
                                                                                                                   Dim licenses = CType(a("licenses"), Object()).Select(Function(b) Mapper.Map(Of XmlRpcStruct, License)(CType(b, XmlRpcStruct))).ToList()
                                                                                                                   ' The details are optional as a whole. Without this
                                                                                                                   ' key every license keeps the Detail its own map
                                                                                                                   ' left, and the License map does not set Detail.
                                                                                                                   If a.ContainsKey("licenses_details") Then
                                                                                                                       ' The details value must be a struct whose keys are
                                                                                                                       ' license names and whose values are structs. For
                                                                                                                       ' example, an entry under "standard" attaches to the
                                                                                                                       ' license whose Name is "standard".
                                                                                                                       Dim details = CType(a("licenses_details"), XmlRpcStruct)
                                                                                                                       ' This loop iterates the materialized list, so each
                                                                                                                       ' license here is the same object that will be
                                                                                                                       ' returned and assigned to Rights.
                                                                                                                       For Each license In licenses
                                                                                                                           ' A license is matched to its detail by Name. A
                                                                                                                           ' license with no entry in "licenses_details" keeps
                                                                                                                           ' its Detail unset.
                                                                                                                           If details.ContainsKey(license.Name) Then
                                                                                                                               ' The LicenseDetail map turns a missing ratio,
                                                                                                                               ' width, height or dpi into null. A details entry
                                                                                                                               ' that is not a struct fails this cast, and with it
                                                                                                                               ' the whole Media mapping.
                                                                                                                               Dim detail = Mapper.Map(Of XmlRpcStruct, LicenseDetail)(CType(details(license.Name), XmlRpcStruct))
                                                                                                                               ' Setting Detail changes the list element in place.
                                                                                                                               ' The change is kept only because the list was built
                                                                                                                               ' with ToList above.
                                                                                                                               license.Detail = detail
                                                                                                                           End If
                                                                                                                       Next
                                                                                                                   End If
                                                                                                                   ' The List is returned as Rights. With licenses but
                                                                                                                   ' no details, it still holds mapped License objects
                                                                                                                   ' with Detail unset; for example, a license struct
                                                                                                                   ' with no "price" gives Price -1.
                                                                                                                   Return licenses
                                                                                                               End If
                                                                                                               ' This line is reached only when "licenses" is
                                                                                                               ' absent, so Rights is Nothing rather than an empty
                                                                                                               ' list.
                                                                                                               Return Nothing
                                                                                                           End Function)) _
                                                      .ForMember(Function(x) x.Keywords, Sub(x) x.ResolveUsing(Function(a)
                                                                                                                 ' A missing key is kept distinct from an empty
                                                                                                                 ' value. A missing "keywords" gives Nothing, while
                                                                                                                 ' an empty string gives a one-element array holding
                                                                                                                 ' "", because Split on "" returns one empty entry.
                                                                                                                 If a.ContainsKey("keywords") Then
                                                                                                                     ' The service sends keywords in two shapes: an array
                                                                                                                     ' of structs with a "name" member, or one string
                                                                                                                     ' separated by semicolons. OfType(Of String) drops
                                                                                                                     ' names that are missing or not strings.
                                                                                                                     If TypeOf a("keywords") Is XmlRpcStruct() Then
                                                                                                                         ' The whole value is cast as a struct array. The
                                                                                                                         ' TypeOf check above has already confirmed that the
                                                                                                                         ' value is an XmlRpcStruct array.
                                                                                                                         Dim keywordStructs = CType(a("keywords"), XmlRpcStruct())
                                                                                                                         ' Indexing each struct by "name" is deferred:
                                                                                                                         ' nothing is read until the returned sequence is
                                                                                                                         ' enumerated.
                                                                                                                         Dim names = keywordStructs.Select(Function(b) b("name"))
                                                                                                                         ' The result is a lazy sequence, not an array, and
                                                                                                                         ' the selection runs again on every enumeration. For
                                                                                                                         ' example, structs whose names are "sea", 5 and
                                                                                                                         ' "sun" yield "sea" and "sun".
                                                                                                                         Return names.OfType(Of String)()
                                                                                                                     End If
                                                                                                                     ' Split keeps empty entries, so "sea;;sun;" yields
                                                                                                                     ' "sea", "", "sun", "". No trimming is done around
                                                                                                                     ' the separators.
                                                                                                                     Return a("keywords").ToString().Split(";"c)
                                                                                                                 End If
                                                                                                                 ' With no "keywords" key, Keywords is Nothing rather
                                                                                                                 ' than an empty sequence, so callers can tell an
                                                                                                                 ' absent list from an empty one.
                                                                                                                 Return Nothing
                                                                                                             End Function)) _
                                                      .ForMember(Function(x) x.Id, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of Integer?)("id", Nothing))) _
                                                      .ForMember(Function(x) x.DownloadsCount, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of Integer?)("nb_downloads", Nothing))) _
                                                      .ForMember(Function(x) x.Creator, Sub(x) x.ResolveUsing(Function(a)
                                                                                                                ' Creator is set only when "creator_id" is present.
                                                                                                                ' Convert.ToInt32 accepts either a number or a
                                                                                                                ' numeric string. "creator_name" is optional, and
                                                                                                                ' without it Name is left unset.
                                                                                                                If a.ContainsKey("creator_id") Then
                                                                                                                    ' Both branches build a new User with the same Id
                                                                                                                    ' conversion. Only the presence of "creator_name"
                                                                                                                    ' decides whether Name is also set.
                                                                                                                    If a.ContainsKey("creator_name") Then
                                                                                                                        ' Convert.ToInt32 rounds a fractional double to the
                                                                                                                        ' nearest even integer and throws on a non-numeric
                                                                                                                        ' string such as "abc". ToString on the name gives
                                                                                                                        ' text for any non-null value, so a numeric name 42
                                                                                                                        ' becomes "42".
                                                                                                                        Return New User() With {.Id = Convert.ToInt32(a("creator_id")), .Name = a("creator_name").ToString()}
                                                                                                                    End If
                                                                                                                    ' Name keeps whatever default the User type gives
                                                                                                                    ' it, because this initializer assigns only Id.
                                                                                                                    Return New User() With {.Id = Convert.ToInt32(a("creator_id"))}
                                                                                                                End If
                                                                                                                ' Without "creator_id" there is no creator at all,
                                                                                                                ' even if "creator_name" is present; the name alone
                                                                                                                ' is ignored.
                                                                                                                Return Nothing
                                                                                                            End Function))
            ' A missing price gives -1, so a free licence priced 0 stays distinct from an unknown
            ' price.
            Mapper.CreateMap(Of XmlRpcStruct, License)().ForMember(Function(x) x.Price, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("price", -1))) _
                                                        .ForMember(Function(x) x.Name, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("name", Nothing)))
            ' A missing ratio, width, height or dpi gives null, not 0.
            Mapper.CreateMap(Of XmlRpcStruct, LicenseDetail)().ForMember(Function(x) x.Ratio, Sub(x) x.MapFrom(Function(a) a.GetNullableDouble("ratio", Nothing))) _
                                                              .ForMember(Function(x) x.Phrase, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("phrase", Nothing))) _
                                                              .ForMember(Function(x) x.Width, Sub(x) x.MapFrom(Function(a) a.GetNullableDouble("width", Nothing))) _
                                                              .ForMember(Function(x) x.Height, Sub(x) x.MapFrom(Function(a) a.GetNullableDouble("height", Nothing))) _
                                                              .ForMember(Function(x) x.Dpi, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of Integer?)("dpi", Nothing)))
            ' A missing width or height gives -1. A missing url or abbreviation gives Nothing.
            Mapper.CreateMap(Of XmlRpcStruct, Image)().ForMember(Function(x) x.UrlAbbr, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("display_abbr", Nothing))) _
                                                      .ForMember(Function(x) x.Url, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("url", Nothing))) _
                                                      .ForMember(Function(x) x.Width, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("width", -1))) _
                                                      .ForMember(Function(x) x.Height, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("height", -1)))
            ' Currency.Id is taken from "currency_symbol". Missing strings become "" and a missing
            ' language id becomes 0. The 0.0 defaults read credit value and credit count as
            ' Double.
            Mapper.CreateMap(Of XmlRpcStruct, Pack)().ForMember(Function(x) x.Currency, Sub(x) x.ResolveUsing(Function(a) New Currency() With {.Id = a.GetValueOrDefault("currency_symbol", ""), .Name = a.GetValueOrDefault("currency_name", "")})) _
                                                     .ForMember(Function(x) x.Language, Sub(x) x.ResolveUsing(Function(a) New Language() With {.Id = a.GetValueOrDefault("language_id", 0), .Name = a.GetValueOrDefault("language_name", "")})) _
                                                     .ForMember(Function(x) x.CreditValue, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("credit_value", 0.0))) _
                                                     .ForMember(Function(x) x.DefaultCreditNumber, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("nb_credits", 0.0)))
            ' Here a missing "id" gives -1. The ranking and monthly count keys are read directly
            ' and converted with CType.
            Mapper.CreateMap(Of XmlRpcStruct, Gallery)().ForMember(Function(x) x.Id, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("id", -1))) _
                                                        .ForMember(Function(x) x.RankingByRelativeStats, Sub(x) x.MapFrom(Function(a) CType(a("ranking_relative"), Integer))) _
                                                        .ForMember(Function(x) x.RankingByAbsoluteStats, Sub(x) x.MapFrom(Function(a) CType(a("ranking_absolute"), Integer))) _
                                                        .ForMember(Function(x) x.PhotoCountLastMonth, Sub(x) x.MapFrom(Function(a) CType(a("nb_media_uploaded"), Integer))) _
                                                        .ForMember(Function(x) x.SoldPhotoCountLastMonth, Sub(x) x.MapFrom(Function(a) CType(a("nb_media_sold"), Integer))) _
                                                        .ForMember(Function(x) x.PurchasedPhotoCountLastMonth, Sub(x) x.MapFrom(Function(a) CType(a("nb_media_purchased"), Integer))) _
                                                        .ForMember(Function(x) x.AcceptedPhotoCountLastMonth, Sub(x) x.MapFrom(Function(a) CType(a("nb_media_accepted"), Integer)))

            ' Item2 selects which statistics are filled. For All, each member is mapped from its
            ' own nested struct under a "member_*" key. For a single type, the whole struct is
            ' passed through to that one member and the other members stay Nothing. Item3, the
            ' time range, is carried into each nested mapping unchanged. ToBeGenerated is False
            ' when "to_be_generated" is absent.
            Mapper.CreateMap(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStats)() _
                .ForMember(Function(x) x.ViewedPhotos, Sub(x) x.ResolveUsing(Function(a)
                                                                              ' Item2 is the requested statistics type and decides
                                                                              ' which source struct, if any, feeds this member.
                                                                              ' Item1 is the response struct and Item3 is the time
                                                                              ' range.
                                                                              Select Case a.Item2
                                                                                  ' An All response nests each statistic under its own
                                                                                  ' key. A new tuple is therefore built around the
                                                                                  ' nested struct, with Item2 still All and Item3
                                                                                  ' unchanged, so the nested mapping also sees All as
                                                                                  ' its type.
                                                                                  Case UserStatsType.All
                                                                                      ' Under All, "member_viewed_photos" must hold a
                                                                                      ' struct, otherwise the cast fails. The same rule
                                                                                      ' applies to the other three "member_*" keys below.
                                                                                      Return Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(New Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange)(CType(a.Item1("member_viewed_photos"), XmlRpcStruct), a.Item2, a.Item3))
                                                                                  ' A request for ViewedPhotos alone expects its data
                                                                                  ' at the top level of the response, with no
                                                                                  ' "member_viewed_photos" wrapper.
                                                                                  Case UserStatsType.ViewedPhotos
                                                                                      ' The original tuple is passed unchanged, so the
                                                                                      ' data map reads keys from the top-level struct and
                                                                                      ' sees ViewedPhotos as the type.
                                                                                      Return Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(a)
                                                                                  ' Any other requested type leaves ViewedPhotos as
                                                                                  ' Nothing. For example, a BoughtPhotos request fills
                                                                                  ' only BoughtPhotos.
                                                                                  Case Else
                                                                                      Return Nothing
                                                                              End Select
                                                                          End Function)) _
                .ForMember(Function(x) x.EarnedCredits, Sub(x) x.ResolveUsing(Function(a)
                                                                               ' This uses the same dispatch on Item2 as
                                                                               ' ViewedPhotos, with the same tuple shape. Only the
                                                                               ' nested key and the matching single type differ.
                                                                               Select Case a.Item2
                                                                                   ' Under All, the nested struct comes from
                                                                                   ' "member_earned_credits", and the data map still
                                                                                   ' receives All as Item2.
                                                                                   Case UserStatsType.All
                                                                                       Return Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(New Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange)(CType(a.Item1("member_earned_credits"), XmlRpcStruct), a.Item2, a.Item3))
                                                                                   ' A request for EarnedCredits alone maps the whole
                                                                                   ' top-level struct.
                                                                                   Case UserStatsType.EarnedCredits
                                                                                       ' The tuple is passed through as is, so Item3
                                                                                       ' reaches the data map untouched.
                                                                                       Return Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(a)
                                                                                   ' This branch gives the same Nothing as Case Else.
                                                                                   ' Only All and EarnedCredits fill this member.
                                                                                   Case UserStatsType.ViewedPhotos, UserStatsType.BoughtPhotos
                                                                                       Return Nothing
                                                                                   ' DownloadedPhotos, and any value not listed above,
                                                                                   ' lands here and gives Nothing.
                                                                                   Case Else
                                                                                       Return Nothing
                                                                               End Select
                                                                           End Function)) _
                .ForMember(Function(x) x.DownloadedPhotos, Sub(x) x.ResolveUsing(Function(a)
                                                                                  ' DownloadedPhotos follows the same pattern. Under
                                                                                  ' All it reads the struct nested under
                                                                                  ' "member_downloaded_photos", for its own type it
                                                                                  ' reads the whole struct, and otherwise it gives
                                                                                  ' Nothing.
                                                                                  Select Case a.Item2
                                                                                      Case UserStatsType.All
                                                                                          ' The tuple is rebuilt because Tuple is immutable.
                                                                                          ' Item1 is swapped for the nested struct, while
                                                                                          ' Item2 and Item3 are copied over.
                                                                                          Return Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(New Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange)(CType(a.Item1("member_downloaded_photos"), XmlRpcStruct), a.Item2, a.Item3))
                                                                                      Case UserStatsType.DownloadedPhotos
                                                                                          ' Here Item2 equals DownloadedPhotos, so the data
                                                                                          ' map receives that type together with the top-level
                                                                                          ' struct.
                                                                                          Return Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(a)
                                                                                      Case UserStatsType.ViewedPhotos
                                                                                          ' A ViewedPhotos request leaves this member Nothing,
                                                                                          ' the same value that Case Else returns.
                                                                                          Return Nothing
                                                                                      Case Else
                                                                                          ' EarnedCredits and BoughtPhotos requests reach this
                                                                                          ' line.
                                                                                          Return Nothing
                                                                                  End Select
                                                                              End Function)) _
                .ForMember(Function(x) x.BoughtPhotos, Sub(x) x.ResolveUsing(Function(a)
                                                                              ' BoughtPhotos completes the four statistics
                                                                              ' members. With All, each of the four reads its own
                                                                              ' nested key, so a single All response fills all
                                                                              ' four at once.
                                                                              Select Case a.Item2
                                                                                  Case UserStatsType.All
                                                                                      ' The struct nested under "member_bought_photos"
                                                                                      ' becomes Item1 of a fresh tuple. The data map can
                                                                                      ' still tell this case apart through Item2, which
                                                                                      ' stays All.
                                                                                      Return Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(New Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange)(CType(a.Item1("member_bought_photos"), XmlRpcStruct), a.Item2, a.Item3))
                                                                                  Case UserStatsType.BoughtPhotos
                                                                                      ' Only a BoughtPhotos request maps the top-level
                                                                                      ' struct into this member.
                                                                                      Return Mapper.Map(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(a)
                                                                                  Case UserStatsType.ViewedPhotos, UserStatsType.DownloadedPhotos
                                                                                      ' ViewedPhotos and DownloadedPhotos requests return
                                                                                      ' the same Nothing as Case Else. An EarnedCredits
                                                                                      ' request falls to Case Else, because it is not
                                                                                      ' listed here.
                                                                                      Return Nothing
                                                                                  Case Else
                                                                                      Return Nothing
                                                                              End Select
                                                                          End Function)) _
                .ForMember(Function(x) x.ToBeGenerated, Sub(x) x.ResolveUsing(Function(a) If(Not a.Item1.ContainsKey("to_be_generated"), False, a.Item1.GetValueOrDefault("to_be_generated", False))))

            ' The struct's values are nested category structs keyed by string. Non-string keys are
            ' skipped. The order is whatever the key enumeration gives, with no sorting.
            Mapper.CreateMap(Of XmlRpcStruct, IEnumerable(Of Category))().ConvertUsing(Function(struct) struct.Keys.OfType(Of String)().Select(Function(i) Mapper.Map(Of XmlRpcStruct, Category)(CType(struct(i), XmlRpcStruct))))
            ' Colors are read the same way as categories: one nested struct per string key, in key
            ' enumeration order, mapped lazily.
            Mapper.CreateMap(Of XmlRpcStruct, IEnumerable(Of Color))().ConvertUsing(Function(struct) struct.Keys.OfType(Of String)().Select(Function(i) Mapper.Map(Of XmlRpcStruct, Color)(CType(struct(i), XmlRpcStruct))))
        End Sub

        Private Class XmlStructToEnumerableDetailsConverter
            Implements ITypeConverter(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), IEnumerable(Of UserAdvancedStatsDetail))

            Public Function Convert(context As ResolutionContext) As IEnumerable(Of UserAdvancedStatsDetail) Implements ITypeConverter(Of Tuple(Of XmlRpcStruct, UserStatsType, UserStatsTimeRange), IEnumerable(Of UserAdvancedStatsDetail)).Convert
            End Function
        End Class
    End Class
End Namespace
