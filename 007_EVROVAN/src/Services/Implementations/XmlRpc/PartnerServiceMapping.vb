Imports AutoMapper
Imports CookComputing.XmlRpc
Imports EVROVAN.Extensions

Namespace Services.Implementations.XmlRpc
    ''' <summary>
    ''' Holds only shared AutoMapper configuration. The private constructor keeps it from being
    ''' instantiated.
    ''' </summary>
    Friend NotInheritable Class PartnerServiceMapping

        ''' <summary>
        ''' DefineMapping is Shared and writes only to the static Mapper, so no instance of this
        ''' class is ever needed. The nested converter is the one type here that AutoMapper creates
        ''' instances of, through ConvertUsing.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Registers every map on the static Mapper, so call it once, before any Mapper.Map on
        ''' these types. Resolvers call Mapper.Map only when a mapping runs, so the maps they use
        ''' just need to exist by then. Their order within this method does not matter.
        ''' </summary>
        Friend Shared Sub DefineMapping()


            'Category
            Mapper.CreateMap(Of XmlRpcStruct, Entities.Category)() _
                  .ForMember(Function(a) a.Id, Sub(x) x.MapFrom(Function(a) CInt(a("id")))) _
                  .ForMember(Function(a) a.Name, Sub(x) x.MapFrom(Function(a) Net.WebUtility.HtmlDecode(a("name").ToString))) _
                  .ForMember(Function(a) a.NumberOfSubCategory, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("nb_sub_categories", -1)))


            ' This reply is a struct keyed by strings, not an array. The keys are discarded, and
            ' each value must be an XmlRpcStruct or the CType throws. The query is deferred, so
            ' every enumeration maps the entries again and yields new Category objects.
            Mapper.CreateMap(Of XmlRpcStruct, IEnumerable(Of Entities.Category))().ConvertUsing(Function([struct]) From key In [struct].Keys.OfType(Of String)() Select Mapper.Map(Of XmlRpcStruct, Entities.Category)(CType([struct](key), XmlRpcStruct)))

            'Tag
            Mapper.CreateMap(Of XmlRpcStruct, Entities.Tag)() _
              .ForMember(Function(a) a.Name, Sub(x) x.MapFrom(Function(a) a("name").ToString())) _
              .ForMember(Function(a) a.Popularity, Sub(x) x.MapFrom(Function(a) CInt(a("popularity"))))

            ' The query is deferred, so each enumeration maps the array again and returns fresh
            ' Tag objects.
            Mapper.CreateMap(Of XmlRpcStruct(), IEnumerable(Of Entities.Tag))() _
                 .ConvertUsing(Function(structs) From [struct] In structs Select Mapper.Map(Of XmlRpcStruct, Entities.Tag)([struct]))

            'Galleries
            Mapper.CreateMap(Of XmlRpcStruct, Entities.Gallery)() _
                 .ForMember(Function(a) a.Id, Sub(x) x.MapFrom(Function(a) a("id").ToString())) _
                 .ForMember(Function(a) a.Name, Sub(x) x.MapFrom(Function(a) a("name").ToString())) _
                 .ForMember(Function(a) a.NumberOfImages, Sub(x) x.MapFrom(Function(a) CType(a("nb_media"), Integer))) _
                 .ForMember(Function(a) a.Type, Sub(x) x.ResolveUsing(Function(a)
                                                                          ' The state is compared as text after ToString, so a
                                                                          ' numeric 0 and the string "0" both match. A missing
                                                                          ' key or any other value gives Unknown.
                                                                          If (a.ContainsKey("state")) Then
                                                                              ' ToString turns whatever type the reply used for
                                                                              ' state into text before it is compared. For
                                                                              ' example, an integer 1 becomes "1" and yields
                                                                              ' Lightbox, while the text "01" matches neither
                                                                              ' branch.
                                                                              Dim state As String = a("state").ToString()
                                                                              ' The comparison is exact text equality, so values
                                                                              ' with spaces or leading zeros, such as " 0" or
                                                                              ' "00", fall through to Unknown.
                                                                              If (state = "0") Then
                                                                                  Return Entities.GalleryType.Folder
                                                                              ElseIf (state = "1") Then
                                                                                  Return Entities.GalleryType.Lightbox
                                                                              End If
                                                                          End If
                                                                          ' This line is reached when state is absent or is
                                                                          ' any text other than "0" or "1", for example "2".
                                                                          ' So every mapped gallery gets a GalleryType value
                                                                          ' here and never Nothing.
                                                                          Return Entities.GalleryType.Unknown
                                                                      End Function)) _
                .ForMember(Function(a) a.Thumbnail, Sub(x) x.ResolveUsing(Function(a)
                                                                              ' Starting from Nothing means a gallery without
                                                                              ' thumbnail_url ends with Thumbnail set to Nothing.
                                                                              ' The Media thumbnails below differ: they also
                                                                              ' accept the HTML tag on its own.
                                                                              Dim thumbnail As Entities.Image = Nothing
                                                                              ' The four values are converted directly with
                                                                              ' ToString and CInt, with no defaults. The Media
                                                                              ' thumbnails further down differ, since they fall
                                                                              ' back to -1 and Nothing key by key.
                                                                              If (a.ContainsKey("thumbnail_url")) Then
                                                                                  ' Only thumbnail_url is checked for presence. The
                                                                                  ' tag, height and width keys are read without a
                                                                                  ' check and must come along with it.
                                                                                  thumbnail = New Entities.Image() With {.Url = a("thumbnail_url").ToString(), .HtmlTag = a("thumbnail_html_tag").ToString(), .Height = CInt(a("thumbnail_height")), .Width = CInt(a("thumbnail_width"))}
                                                                              End If
                                                                              ' The Image is built inline from the thumbnail_
                                                                              ' prefixed keys, not through the shared Image map,
                                                                              ' which reads url, width and height instead.
                                                                              Return thumbnail
                                                                          End Function))


            ' The query is deferred, so each enumeration creates new Gallery objects. Changes made
            ' to one enumeration's items are not seen by the next.
            Mapper.CreateMap(Of XmlRpcStruct(), IEnumerable(Of Entities.Gallery))() _
               .ConvertUsing(Function(structs) From [struct] In structs Select Mapper.Map(Of XmlRpcStruct, Entities.Gallery)([struct]))

            'Color
            Mapper.CreateMap(Of XmlRpcStruct, Entities.Color)() _
                 .ForMember(Function(a) a.Id, Sub(x) x.MapFrom(Function(a) CType(a("id"), Integer))) _
                 .ForMember(Function(a) a.Name, Sub(x) x.MapFrom(Function(a) a("name").ToString()))

            ' Same keyed-struct shape as categories. Every value must be an XmlRpcStruct, and the
            ' result is re-mapped on each enumeration.
            Mapper.CreateMap(Of XmlRpcStruct, IEnumerable(Of Entities.Color))() _
              .ConvertUsing(Function([struct]) From key In [struct].Keys.OfType(Of String)() Select Mapper.Map(Of XmlRpcStruct, Entities.Color)(CType([struct](key), XmlRpcStruct)))

            'Country
            Mapper.CreateMap(Of XmlRpcStruct, Entities.Country)() _
                 .ForMember(Function(a) a.Id, Sub(x) x.MapFrom(Function(a) CType(a("id"), Integer))) _
                 .ForMember(Function(a) a.Name, Sub(x) x.MapFrom(Function(a) a("name").ToString()))

            ' Unlike colours, countries arrive as an array of structs. The query is deferred and
            ' re-maps on each enumeration.
            Mapper.CreateMap(Of XmlRpcStruct(), IEnumerable(Of Entities.Country))() _
              .ConvertUsing(Function(structs) From [struct] In structs Select Mapper.Map(Of XmlRpcStruct, Entities.Country)([struct]))


            ' The representative category maps to Category1ID and the conceptual one to
            ' Category2ID. This matches cat1 and cat2 in the Media map below.
            Mapper.CreateMap(Of Entities.SearchRequest, EVROVAN.XmlRpc.SearchRequest)() _
                  .ForMember(Function(a) a.Category1ID, Sub(x) x.MapFrom(Function(a) a.RepresentativeCategoryId)) _
                  .ForMember(Function(a) a.Category2ID, Sub(x) x.MapFrom(Function(a) a.ConceptualCategoryId)) _
                  .ForMember(Function(a) a.ColorName, Sub(x) x.MapFrom(Function(a) a.ColorName)) _
                  .ForMember(Function(a) a.CountryID, Sub(x) x.MapFrom(Function(a) a.CountryId)) _
                  .ForMember(Function(a) a.CreatorID, Sub(x) x.MapFrom(Function(a) a.CreatorId)) _
                  .ForMember(Function(a) a.DetailLevel, Sub(x) x.MapFrom(Function(a) If(a.DetailLevel = 0, 0, 1))) _
                  .ForMember(Function(a) a.GalleryID, Sub(x) x.MapFrom(Function(a) a.GalleryId)) _
                  .ForMember(Function(a) a.LanguageID, Sub(x) x.MapFrom(Function(a) a.LanguageID)) _
                  .ForMember(Function(a) a.Limit, Sub(x) x.MapFrom(Function(a) a.MaximumResult)) _
                  .ForMember(Function(a) a.MediaID, Sub(x) x.MapFrom(Function(a) a.MediaId)) _
                  .ForMember(Function(a) a.ModelID, Sub(x) x.MapFrom(Function(a) a.ModelId)) _
                  .ForMember(Function(a) a.Offset, Sub(x) x.MapFrom(Function(a) a.Offset)) _
                  .ForMember(Function(a) a.Order, Sub(x) x.MapFrom(Function(a) EVROVAN.XmlRpc.SearchResultsOrder.FromEntityOrder(a.ResultsOrderCriteria))) _
                  .ForMember(Function(a) a.SerieID, Sub(x) x.MapFrom(Function(a) a.SerieId)) _
                  .ForMember(Function(a) a.SimiliaID, Sub(x) x.MapFrom(Function(a) a.SimiliaId)) _
                  .ForMember(Function(a) a.ThumbnailSize, Sub(x) x.MapFrom(Function(a) EVROVAN.XmlRpc.SearchThumbnailSize.FromEntitySize(a.ThumbnailSize))) _
                  .ForMember(Function(a) a.Words, Sub(x) x.MapFrom(Function(a) a.Words)) _
                  .ForMember(Function(a) a.Filters, Sub(x) x.MapFrom(Function(a) a.Filters))

            ' Each flag is set when ContentType holds that bit. 15, the sum of 1, 2, 4 and 8, sets
            ' only ContentTypeAll, and a combination such as 3 sets each of its flags.
            Mapper.CreateMap(Of Entities.SearchFilters, EVROVAN.XmlRpc.SearchFilters)() _
                .ForMember(Function(a) a.Age, Sub(x) x.MapFrom(Function(a) EVROVAN.XmlRpc.SearchAges.FromEntityAge(a.Age))) _
                .ForMember(Function(a) a.ContentTypeAll, Sub(x) x.MapFrom(Function(a) If(a.ContentType = 15, 1, 0))) _
                .ForMember(Function(a) a.ContentTypeIllustration, Sub(x) x.MapFrom(Function(a) If((a.ContentType And 2) = 2 And a.ContentType <> 15, 1, 0))) _
                .ForMember(Function(a) a.ContentTypePhoto, Sub(x) x.MapFrom(Function(a) If((a.ContentType And 1) = 1 And a.ContentType <> 15, 1, 0))) _
                .ForMember(Function(a) a.ContentTypeVector, Sub(x) x.MapFrom(Function(a) If((a.ContentType And 8) = 8 And a.ContentType <> 15, 1, 0))) _
                .ForMember(Function(a) a.ContentTypeVideo, Sub(x) x.MapFrom(Function(a) If((a.ContentType And 4) = 4 And a.ContentType <> 15, 1, 0))) _
                .ForMember(Function(a) a.Offensive, Sub(x) x.MapFrom(Function(a) If(a.Offensive, 1, 0))) _
                .ForMember(Function(a) a.IsolatedContents, Sub(x) x.MapFrom(Function(a) If(a.IsolatedContents, 1, 0))) _
                .ForMember(Function(a) a.PanoramicImages, Sub(x) x.MapFrom(Function(a) If(a.PanoramicImages, 1, 0))) _
                .ForMember(Function(a) a.Orientation, Sub(x) x.MapFrom(Function(a) EVROVAN.XmlRpc.SearchOrientations.FromEntityOrientation(a.Orientation))) _
                .ForMember(Function(a) a.LicenseL, Sub(x) x.MapFrom(Function(a) If(a.Licenses = Entities.SearchResultsLicense.L, 1, 0))) _
                .ForMember(Function(a) a.LicenseXL, Sub(x) x.MapFrom(Function(a) If(a.Licenses = Entities.SearchResultsLicense.XL, 1, 0))) _
                .ForMember(Function(a) a.LicenseXXL, Sub(x) x.MapFrom(Function(a) If(a.Licenses = Entities.SearchResultsLicense.XXL, 1, 0))) _
                .ForMember(Function(a) a.LicenseVHD1080, Sub(x) x.MapFrom(Function(a) If(a.Licenses = Entities.SearchResultsLicense.VHD1080, 1, 0))) _
                .ForMember(Function(a) a.LicenseVHD720, Sub(x) x.MapFrom(Function(a) If(a.Licenses = Entities.SearchResultsLicense.VHD720, 1, 0))) _
                .ForMember(Function(a) a.LicenseX, Sub(x) x.MapFrom(Function(a) If(a.Licenses = Entities.SearchResultsLicense.X, 1, 0))) _
                .ForMember(Function(a) a.LicenseE, Sub(x) x.MapFrom(Function(a) If(a.Licenses = Entities.SearchResultsLicense.E, 1, 0)))

            'Medias
            Mapper.CreateMap(Of XmlRpcStruct(), IEnumerable(Of Entities.Media))() _
               .ConvertUsing(Function(structs) From [struct] In structs Select Mapper.Map(Of XmlRpcStruct, Entities.Media)([struct]))

            ' Most Media fields are optional. An absent key gives Nothing, a Nothing-valued
            ' nullable, or the stated default instead of failing.
            Mapper.CreateMap(Of XmlRpcStruct, Entities.Media)() _
                   .ForMember(Function(a) a.Creator, Sub(x) x.ResolveUsing(Function(a)
                                                                               ' A creator is built only when creator_id is
                                                                               ' present. The name is optional, and its absence
                                                                               ' leaves Name unset.
                                                                               If (a.ContainsKey("creator_id")) Then
                                                                                   ' The name check is nested under the id check, so a
                                                                                   ' creator_name sent without creator_id is ignored
                                                                                   ' and Creator stays Nothing.
                                                                                   If (a.ContainsKey("creator_name")) Then
                                                                                       ' Convert.ToInt32 accepts the id as an integer, a
                                                                                       ' numeric string or a double. A fractional double is
                                                                                       ' rounded to the nearest even integer, so 2.5
                                                                                       ' becomes 2 and 3.5 becomes 4.
                                                                                       Return New Entities.User() With {.Id = Convert.ToInt32(a("creator_id")), .Name = a("creator_name").ToString()}
                                                                                   Else
                                                                                       ' Both branches build a new User for each mapped
                                                                                       ' Media. Two media by the same creator therefore get
                                                                                       ' two separate User objects with equal Ids, not one
                                                                                       ' shared instance.
                                                                                       Return New Entities.User() With {.Id = Convert.ToInt32(a("creator_id"))}
                                                                                   End If
                                                                               End If
                                                                               ' Nothing here means the Media has no creator at
                                                                               ' all. That is a different result from a creator
                                                                               ' whose name is missing, which is still a User with
                                                                               ' an Id.
                                                                               Return Nothing
                                                                           End Function)) _
                   .ForMember(Function(a) a.Downloads, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("nb_downloads", New Integer?))) _
                   .ForMember(Function(a) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("id", New Integer?))) _
                   .ForMember(Function(a) a.Keywords, Sub(x) x.ResolveUsing(Function(a)
                                                                                ' Keywords come either as an array of structs, where
                                                                                ' non-string "name" values are dropped by OfType, or
                                                                                ' as one ';'-separated string. For example,
                                                                                ' "sky;sea" gives two keywords. Split keeps empty
                                                                                ' entries, so "a;;b" gives three, one of them empty.
                                                                                If (a.ContainsKey("keywords")) Then
                                                                                    ' TypeOf checks the runtime array type, so this
                                                                                    ' branch runs only when the value really is an
                                                                                    ' XmlRpcStruct array. Any other value, including a
                                                                                    ' plain string, goes to the Split branch.
                                                                                    If TypeOf a("keywords") Is XmlRpcStruct() Then
                                                                                        ' This cast cannot fail once the TypeOf test above
                                                                                        ' has passed, since both name the same array type.
                                                                                        Dim keywordStructs As XmlRpcStruct() = CType(a("keywords"), XmlRpcStruct())
                                                                                        ' Reading "name" is part of a deferred query. Names
                                                                                        ' are read from the same struct array each time
                                                                                        ' Keywords is enumerated, not once while the Media
                                                                                        ' is mapped.
                                                                                        Dim names As IEnumerable(Of Object) = keywordStructs.Select(Function(b) b("name"))
                                                                                        ' OfType also drops Nothing, so a struct whose name
                                                                                        ' is Nothing adds no keyword. For example, names
                                                                                        ' "sky", 5 and "sea" give the two keywords sky and
                                                                                        ' sea.
                                                                                        Return names.OfType(Of String)()
                                                                                    Else
                                                                                        ' ToString lets non-string values into this branch
                                                                                        ' as well. A number such as 42 becomes the single
                                                                                        ' keyword "42".
                                                                                        Dim keywords As String = a("keywords").ToString()
                                                                                        ' Split returns a String array, which already is an
                                                                                        ' IEnumerable(Of String), so no further conversion
                                                                                        ' is needed. An empty string gives one empty
                                                                                        ' keyword, not an empty list.
                                                                                        Return keywords.Split(";"c)
                                                                                    End If
                                                                                End If
                                                                                ' Without a keywords key, Keywords is Nothing rather
                                                                                ' than an empty sequence, so callers must check for
                                                                                ' Nothing before enumerating it.
                                                                                Return Nothing
                                                                            End Function)) _
                   .ForMember(Function(a) a.Licenses, Sub(x) x.ResolveUsing(Function(a)
                                                                                If (a.ContainsKey("licenses")) Then
                                                                                    ' The cast to Object() also accepts an XmlRpcStruct
                                                                                    ' array, through array covariance. Each element is
                                                                                    ' then cast to XmlRpcStruct inside the Select.
                                                                                    ' Because ToList runs at once, an element that is
                                                                                    ' not a struct fails here, during mapping, and not
                                                                                    ' later.
                                                                                    Dim items As Object() = CType(a("licenses"), Object())
                                                                                    ' ToList is needed here. A deferred Select would
                                                                                    ' build new License objects on every enumeration,
                                                                                    ' and the Detail set below would be lost.
                                                                                    Dim licenses As List(Of Entities.License) = items.Select(Function(b) Mapper.Map(Of XmlRpcStruct, Entities.License)(CType(b, XmlRpcStruct))).ToList()
                                                                                    ' Details are matched to licenses by name. A license
                                                                                    ' with no entry under its name keeps Detail unset.
                                                                                    If (a.ContainsKey("licenses_details")) Then
                                                                                        ' licenses_details is read only when licenses is
                                                                                        ' present, so on its own it has no effect. Each
                                                                                        ' value used from it must be an XmlRpcStruct stored
                                                                                        ' under a license name.
                                                                                        Dim licenseDetails As XmlRpcStruct = CType(a("licenses_details"), XmlRpcStruct)
                                                                                        ' Iterating the materialised list updates the very
                                                                                        ' License objects that are returned below.
                                                                                        For Each license As Entities.License In licenses
                                                                                            ' The lookup key is the Name that the License map
                                                                                            ' read from the license's own "name" entry. A
                                                                                            ' license is matched only when that name also
                                                                                            ' appears as a key in licenses_details.
                                                                                            If (licenseDetails.ContainsKey(license.Name)) Then
                                                                                                ' The detail goes through the LicenseDetail map,
                                                                                                ' where every field has a default. A detail struct
                                                                                                ' that carries only some of its keys still maps.
                                                                                                Dim detail As Entities.LicenseDetail = Mapper.Map(Of XmlRpcStruct, Entities.LicenseDetail)(CType(licenseDetails(license.Name), XmlRpcStruct))
                                                                                                license.Detail = detail
                                                                                            End If
                                                                                        Next
                                                                                    End If
                                                                                    ' The List is returned as it is, so every
                                                                                    ' enumeration of Licenses yields the same objects,
                                                                                    ' with their Detail values intact.
                                                                                    Return licenses
                                                                                End If
                                                                                ' Without licenses the member is Nothing, and any
                                                                                ' licenses_details entry is ignored.
                                                                                Return Nothing
                                                                            End Function)) _
                   .ForMember(Function(a) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("title", ""))) _
                   .ForMember(Function(a) a.Thumbnail, Sub(x) x.ResolveUsing(Function(a)
                                                                                 ' An image is built when either the tag or the URL
                                                                                 ' is present. A missing dimension becomes -1, and a
                                                                                 ' missing tag or URL becomes Nothing.
                                                                                 If (a.ContainsKey("thumbnail_html_tag") Or a.ContainsKey("thumbnail_url")) Then
                                                                                     ' Or evaluates both ContainsKey calls, and either
                                                                                     ' key alone is enough. For example, a struct with
                                                                                     ' only thumbnail_url gives Url set, HtmlTag Nothing,
                                                                                     ' and Height and Width of -1.
                                                                                     Return New Entities.Image() With {.Height = a.GetValueOrDefault("thumbnail_height", -1), .Width = a.GetValueOrDefault("thumbnail_width", -1), .HtmlTag = a.GetValueOrDefault(Of String)("thumbnail_html_tag", Nothing), .Url = a.GetValueOrDefault(Of String)("thumbnail_url", Nothing)}
                                                                                 End If
                                                                                 ' Nothing means neither the tag nor the URL was
                                                                                 ' sent. The dimension keys alone never create an
                                                                                 ' Image.
                                                                                 Return Nothing
                                                                             End Function)) _
                   .ForMember(Function(a) a.Thumbnail30, Sub(x) x.ResolveUsing(Function(a)
                                                                                   ' Same rule as the main thumbnail, for the _30 keys.
                                                                                   If (a.ContainsKey("thumbnail_30_html_tag") Or a.ContainsKey("thumbnail_30_url")) Then
                                                                                       ' Each size reads only its own prefixed keys, so
                                                                                       ' Thumbnail30 can be set while another size is
                                                                                       ' Nothing, or the other way round.
                                                                                       Return New Entities.Image() With {.Height = a.GetValueOrDefault("thumbnail_30_height", -1), .Width = a.GetValueOrDefault("thumbnail_30_width", -1), .HtmlTag = a.GetValueOrDefault(Of String)("thumbnail_30_html_tag", Nothing), .Url = a.GetValueOrDefault(Of String)("thumbnail_30_url", Nothing)}
                                                                                   End If
                                                                                   Return Nothing
                                                                               End Function)) _
                   .ForMember(Function(a) a.Thumbnail110, Sub(x) x.ResolveUsing(Function(a)
                                                                                    ' Same rule as the main thumbnail, for the _110
                                                                                    ' keys.
                                                                                    If (a.ContainsKey("thumbnail_110_html_tag") Or a.ContainsKey("thumbnail_110_url")) Then
                                                                                        ' Every key is read with a default. A key name that
                                                                                        ' does not match the reply therefore gives -1 or
                                                                                        ' Nothing rather than an exception.
                                                                                        Return New Entities.Image() With {.Height = a.GetValueOrDefault("thumbnail_110_height", -1), .Width = a.GetValueOrDefault("thumbnail_110_width", -1), .HtmlTag = a.GetValueOrDefault(Of String)("thumbnail_110_html_tag", Nothing), .Url = a.GetValueOrDefault(Of String)("thumbnail_110_url", Nothing)}
                                                                                    End If
                                                                                    Return Nothing
                                                                                End Function)) _
                   .ForMember(Function(a) a.Thumbnail400, Sub(x) x.ResolveUsing(Function(a)
                                                                                    ' Same rule as the main thumbnail, for the _400
                                                                                    ' keys.
                                                                                    If (a.ContainsKey("thumbnail_400_html_tag") Or a.ContainsKey("thumbnail_400_url")) Then
                                                                                        ' None of the four thumbnail resolvers depends on
                                                                                        ' another, so their order in this chain does not
                                                                                        ' change the result.
                                                                                        Return New Entities.Image() With {.Height = a.GetValueOrDefault("thumbnail_400_height", -1), .Width = a.GetValueOrDefault("thumbnail_400_width", -1), .HtmlTag = a.GetValueOrDefault(Of String)("thumbnail_400_html_tag", Nothing), .Url = a.GetValueOrDefault(Of String)("thumbnail_400_url", Nothing)}
                                                                                    End If
                                                                                    Return Nothing
                                                                                End Function)) _
                   .ForMember(Function(a) a.MediaTypeId, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("media_type_id", New Integer?))) _
                   .ForMember(Function(a) a.ConceptualCategory, Sub(x) x.ResolveUsing(Function(a)
                                                                                          ' cat2 is the conceptual category, the counterpart
                                                                                          ' of Category2ID in the search request.
                                                                                          If (a.ContainsKey("cat2")) Then
                                                                                              ' cat2 must be an XmlRpcStruct. It goes through the
                                                                                              ' Category map, which reads id and name directly,
                                                                                              ' HTML-decodes the name and uses -1 for a missing
                                                                                              ' nb_sub_categories.
                                                                                              Return Mapper.Map(Of XmlRpcStruct, Entities.Category)(CType(a("cat2"), XmlRpcStruct))
                                                                                          End If
                                                                                          ' Without cat2 the conceptual category is Nothing,
                                                                                          ' whether or not cat2_hierarchy is present.
                                                                                          Return Nothing
                                                                                      End Function)) _
                   .ForMember(Function(a) a.ConceptualSubCategories, Sub(x) x.ResolveUsing(Function(a)
                                                                                               ' The hierarchy must be an array whose items are all
                                                                                               ' XmlRpcStructs. The Select is deferred, so each
                                                                                               ' enumeration creates new Category objects.
                                                                                               If (a.ContainsKey("cat2_hierarchy")) Then
                                                                                                   ' The cast to Object() also accepts an XmlRpcStruct
                                                                                                   ' array through array covariance. A value that is
                                                                                                   ' not an array makes it throw during mapping.
                                                                                                   Dim hierarchy As Object() = CType(a("cat2_hierarchy"), Object())
                                                                                                   ' Because the Select is deferred, a hierarchy item
                                                                                                   ' that is not an XmlRpcStruct throws only when the
                                                                                                   ' caller enumerates ConceptualSubCategories, not
                                                                                                   ' while the Media is being mapped.
                                                                                                   Return hierarchy.Select(Function(b) Mapper.Map(Of XmlRpcStruct, Entities.Category)(CType(b, XmlRpcStruct)))
                                                                                               End If
                                                                                               Return Nothing
                                                                                           End Function)) _
                   .ForMember(Function(a) a.RepresentativeCategory, Sub(x) x.ResolveUsing(Function(a)
                                                                                              ' cat1 is the representative category, the
                                                                                              ' counterpart of Category1ID in the search request.
                                                                                              If (a.ContainsKey("cat1")) Then
                                                                                                  ' cat1 goes through the same Category map as cat2,
                                                                                                  ' so both categories share the same name decoding
                                                                                                  ' and the -1 sub-category default.
                                                                                                  Return Mapper.Map(Of XmlRpcStruct, Entities.Category)(CType(a("cat1"), XmlRpcStruct))
                                                                                              End If
                                                                                              Return Nothing
                                                                                          End Function)) _
                   .ForMember(Function(a) a.RepresentativeSubCategories, Sub(x) x.ResolveUsing(Function(a)
                                                                                                   ' Same shape and deferred mapping as the conceptual
                                                                                                   ' hierarchy.
                                                                                                   If (a.ContainsKey("cat1_hierarchy")) Then
                                                                                                       Dim hierarchy As Object() = CType(a("cat1_hierarchy"), Object())
                                                                                                       ' Like the conceptual hierarchy, a bad item here
                                                                                                       ' surfaces only on enumeration. Each enumeration
                                                                                                       ' calls the Category map again for every item.
                                                                                                       Return hierarchy.Select(Function(b) Mapper.Map(Of XmlRpcStruct, Entities.Category)(CType(b, XmlRpcStruct)))
                                                                                                   End If
                                                                                                   Return Nothing
                                                                                               End Function)) _
                   .ForMember(Function(a) a.Views, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("nb_views", New Integer?))) _
                   .ForMember(Function(a) a.CreationDate, Sub(x) x.ResolveUsing(Function(a)
                                                                                    ' Presence is checked first so that an absent date
                                                                                    ' stays Nothing. A present key goes through
                                                                                    ' GetDateTime with Date.MinValue as its default.
                                                                                    If (a.ContainsKey("creation_date")) Then
                                                                                        ' The key check keeps an absent date as Nothing. How
                                                                                        ' a present value is read, and when it falls back to
                                                                                        ' Date.MinValue, is up to the GetDateTime extension.
                                                                                        Return a.GetDateTime("creation_date", Date.MinValue)
                                                                                    End If

                                                                                    Return Nothing
                                                                                End Function)) _
                   .ForMember(Function(a) a.AffiliationLink, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("affiliation_link", Nothing)))

            'License
            Mapper.CreateMap(Of XmlRpcStruct, Entities.License)() _
                   .ForMember(Function(a) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("name", Nothing))) _
                   .ForMember(Function(a) a.Price, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("price", -1)))

            'LicenseDetail
            Mapper.CreateMap(Of XmlRpcStruct, Entities.LicenseDetail)() _
                   .ForMember(Function(a) a.DisplayAbbreviation, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("display_abbr", Nothing))) _
                   .ForMember(Function(a) a.Dpi, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("dpi", New Integer?))) _
                   .ForMember(Function(a) a.Height, Sub(x) x.MapFrom(Function(a) a.GetNullableDouble("height", New Double?))) _
                   .ForMember(Function(a) a.Width, Sub(x) x.MapFrom(Function(a) a.GetNullableDouble("width", New Double?))) _
                   .ForMember(Function(a) a.Phrase, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("phrase", Nothing))) _
                   .ForMember(Function(a) a.Ratio, Sub(x) x.MapFrom(Function(a) a.GetNullableDouble("ratio", New Double?)))


            'Image
            Mapper.CreateMap(Of XmlRpcStruct, Entities.Image)() _
                  .ForMember(Function(a) a.Height, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("height", -1))) _
                  .ForMember(Function(a) a.Width, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("width", -1))) _
                  .ForMember(Function(a) a.Url, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault(Of String)("url", Nothing)))

            'UserData
            Mapper.CreateMap(Of XmlRpcStruct, Entities.UserData)() _
               .ForMember(Function(a) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("id", -1))) _
               .ForMember(Function(a) a.NumberOfCredits, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("nb_credits", 0.0))) _
               .ForMember(Function(a) a.CreditValue, Sub(x) x.MapFrom(Function(a) a.GetValueOrDefault("credit_value", 0.0))) _
               .ForMember(Function(a) a.Language, Sub(x) x.ResolveUsing(Function(a)
                                                                            ' A Language object is always created, even when
                                                                            ' both keys are absent, and then carries Id 0 and an
                                                                            ' empty Name.
                                                                            Return New Entities.Language() With {.Id = a.GetValueOrDefault("language_id", 0), .Name = a.GetValueOrDefault("language_name", "")}
                                                                        End Function)) _
               .ForMember(Function(a) a.Currency, Sub(x) x.ResolveUsing(Function(a)
                                                                            ' The currency symbol is stored as the Currency Id.
                                                                            ' Like Language, the object is always created, with
                                                                            ' empty strings when the keys are absent.
                                                                            Return New Entities.Currency() With {.Id = a.GetValueOrDefault("currency_symbol", ""), .Name = a.GetValueOrDefault("currency_name", "")}
                                                                        End Function))


            'StatsCommonty
            Mapper.CreateMap(Of XmlRpcStruct, Entities.UserStats)() _
               .ForMember(Function(a) a.MediaAccepted, Sub(x) x.MapFrom(Function(a) CInt(a("nb_media_accepted")))) _
               .ForMember(Function(a) a.MediaPurchased, Sub(x) x.MapFrom(Function(a) CInt(a("nb_media_purchased")))) _
               .ForMember(Function(a) a.MediaSold, Sub(x) x.MapFrom(Function(a) CInt(a("nb_media_sold")))) _
               .ForMember(Function(a) a.MediaUploaded, Sub(x) x.MapFrom(Function(a) CInt(a("nb_media_uploaded")))) _
               .ForMember(Function(a) a.RankingAbsolute, Sub(x) x.MapFrom(Function(a) CInt(a("ranking_absolute")))) _
               .ForMember(Function(a) a.RankingRelative, Sub(x) x.MapFrom(Function(a) CInt(a("ranking_relative"))))

            'AdvancedSats
            Mapper.CreateMap(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStats)() _
               .ForMember(Function(a) a.MemberBoughtPhotos, Sub(x) x.ResolveUsing(Function(a)
                                                                                      ' For All, the reply must contain
                                                                                      ' "member_bought_photos" as a struct. The time range
                                                                                      ' is passed on unchanged so the detail keys parse
                                                                                      ' the same way.
                                                                                      Select Case a.Item2
                                                                                          ' For All, a.Item1 is the whole reply, and each of
                                                                                          ' the four members picks its own sub-struct out of
                                                                                          ' it.
                                                                                          Case Entities.UserStatsType.All
                                                                                              ' Only Item1 is replaced in the new tuple. The
                                                                                              ' detail converter reads only Item1 and Item3, so
                                                                                              ' keeping All in Item2 does not change how the
                                                                                              ' sub-struct is parsed.
                                                                                              Return Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)(New Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange)(CType(a.Item1("member_bought_photos"), XmlRpcStruct), a.Item2, a.Item3))
                                                                                          ' For a single-type request the reply itself is the
                                                                                          ' data struct, so the tuple is mapped unchanged,
                                                                                          ' with no sub-struct lookup.
                                                                                          Case Entities.UserStatsType.MemberBoughtPhotos
                                                                                              Return Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)(a)
                                                                                          ' Any other type leaves this member Nothing. So for
                                                                                          ' a request that is not All, at most one of the four
                                                                                          ' members is set.
                                                                                          Case Else
                                                                                              Return Nothing
                                                                                      End Select
                                                                                  End Function)) _
               .ForMember(Function(a) a.MemberDownloadedPhotos, Sub(x) x.ResolveUsing(Function(a)
                                                                                          ' Same rule as bought photos, using the
                                                                                          ' "member_downloaded_photos" sub-struct.
                                                                                          Select Case a.Item2
                                                                                              Case Entities.UserStatsType.All
                                                                                                  Return Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)(New Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange)(CType(a.Item1("member_downloaded_photos"), XmlRpcStruct), a.Item2, a.Item3))
                                                                                              ' For this single type the whole reply is mapped
                                                                                              ' directly, as for bought photos.
                                                                                              Case Entities.UserStatsType.MemberDownloadedPhotos
                                                                                                  Return Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)(a)
                                                                                              Case Else
                                                                                                  Return Nothing
                                                                                          End Select
                                                                                      End Function)) _
               .ForMember(Function(a) a.MemberEarnedCredits, Sub(x) x.ResolveUsing(Function(a)
                                                                                       ' Same rule as bought photos, using the
                                                                                       ' "member_earned_credits" sub-struct.
                                                                                       Select Case a.Item2
                                                                                           ' Earned credits follow the same pattern. Only the
                                                                                           ' sub-struct key and the matching single type
                                                                                           ' differ.
                                                                                           Case Entities.UserStatsType.All
                                                                                               Return Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)(New Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange)(CType(a.Item1("member_earned_credits"), XmlRpcStruct), a.Item2, a.Item3))
                                                                                           Case Entities.UserStatsType.MemberEarnedCredits
                                                                                               Return Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)(a)
                                                                                           ' Under any type other than All or
                                                                                           ' MemberEarnedCredits, this member is Nothing.
                                                                                           Case Else
                                                                                               Return Nothing
                                                                                       End Select
                                                                                   End Function)) _
               .ForMember(Function(a) a.MemberViewedPhotos, Sub(x) x.ResolveUsing(Function(a)
                                                                                      ' Same rule as bought photos, using the
                                                                                      ' "member_viewed_photos" sub-struct.
                                                                                      Select Case a.Item2
                                                                                          Case Entities.UserStatsType.All
                                                                                              Return Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)(New Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange)(CType(a.Item1("member_viewed_photos"), XmlRpcStruct), a.Item2, a.Item3))
                                                                                          ' For MemberViewedPhotos the reply is mapped without
                                                                                          ' unwrapping, like the three members above.
                                                                                          Case Entities.UserStatsType.MemberViewedPhotos
                                                                                              Return Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)(a)
                                                                                          Case Else
                                                                                              Return Nothing
                                                                                      End Select
                                                                                  End Function))

            'UserStatsData
            Mapper.CreateMap(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), Entities.UserAdvancedStatsData)() _
                .ForMember(Function(a) a.ToBeGenerated, Sub(x) x.ResolveUsing(Function(a) If(a.Item1.ContainsKey("to_be_generated"), a.Item1.GetValueOrDefault("to_be_generated", False), False))) _
                .ForMember(Function(a) a.Details, Sub(x) x.ResolveUsing(Function(a) Mapper.Map(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), IEnumerable(Of Entities.UserAdvancedStatsDetail))(a)))


            'UserStatsDataDetails
            Mapper.CreateMap(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), IEnumerable(Of Entities.UserAdvancedStatsDetail))() _
                .ConvertUsing(Of XmlStructToEnumerableDetailsConverter)()
        End Sub


        ''' <summary>
        ''' Turns one statistics struct into detail records. Each key names a period in a form set
        ''' by the time range, and each value is the number for that period.
        ''' </summary>
        Private Class XmlStructToEnumerableDetailsConverter
            Implements ITypeConverter(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), IEnumerable(Of Entities.UserAdvancedStatsDetail))


            ''' <summary>
            ''' Never returns Nothing. A struct with no parsable keys gives an empty list.
            ''' </summary>
            Public Function Convert(context As ResolutionContext) As IEnumerable(Of Entities.UserAdvancedStatsDetail) Implements ITypeConverter(Of Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange), IEnumerable(Of Entities.UserAdvancedStatsDetail)).Convert
                ' AutoMapper passes the source tuple in as SourceValue, and the cast fails if the
                ' converter is reached with any other source type. Item2 is not read here, so
                ' parsing depends only on the struct and the time range.
                Dim stats As Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange) = CType(context.SourceValue, Tuple(Of XmlRpcStruct, Entities.UserStatsType, Entities.UserStatsTimeRange))
                ' The list starts empty. A struct with no keys, or a time range outside the five
                ' handled below, therefore yields an empty list.
                Dim ret As New List(Of Entities.UserAdvancedStatsDetail)

                ' Only string keys are considered. Results follow the struct's key enumeration,
                ' which is not sorted by period.
                For Each key As String In stats.Item1.Keys.OfType(Of String)()

                    ' The explicit Nothing matters. In Visual Basic a Dim without an initializer
                    ' inside a loop keeps its value from the previous iteration, so without it a
                    ' key that fails to parse would re-add the previous key's detail.
                    Dim detail As Entities.UserAdvancedStatsDetail = Nothing

                    ' A key that has too few parts or fails CInt is skipped without error. A time
                    ' range not listed below also produces no details.
                    Select Case stats.Item3
                        ' No date validation happens in this case. Each part is only converted
                        ' with CInt.
                        Case Entities.UserStatsTimeRange.Day
                            ' Day keys are split on '-' as year, month, day. A key with three
                            ' parts such as "Y-M-D" gives Year from part 0, Month from part 1 and
                            ' Day from part 2.
                            Dim keyParts() As String = key.Split("-"c)
                            ' Count > 2 needs at least three parts, and any parts after the third
                            ' are ignored. For example, "2020-05-17-x" still gives Year 2020,
                            ' Month 5 and Day 17.
                            If (keyParts.Count > 2) Then
                                ' The Try turns a CInt failure on any part, such as non-numeric or
                                ' out-of-range text, into a skipped key. Otherwise the exception
                                ' would abort the conversion of the whole struct.
                                Try
                                    ' The exception is thrown while the initializer runs, before
                                    ' detail is assigned, so no half-filled detail is kept.
                                    detail = New Entities.UserAdvancedStatsDayDetail() With {.Day = CInt(keyParts(2)), .Month = CInt(keyParts(1)), .Year = CInt(keyParts(0))}
                                Catch ex As Exception
                                    detail = Nothing
                                End Try

                            End If

                        ' A key such as "M 2020", with a space between name and year, gives Month
                        ' "M" and Year 2020. A key with a dash instead of a space has only one
                        ' part and is skipped.
                        Case Entities.UserStatsTimeRange.Month
                            ' Month keys are split on a space. The first part is kept as text for
                            ' Month, and only the second part must be numeric, for Year.
                            Dim keyParts() As String = key.Split(" "c)
                            ' Two spaces in a row give an empty second part. CInt on an empty
                            ' string throws, so such a key is skipped.
                            If keyParts.Count > 1 Then
                                Try
                                    ' Only the Year conversion can throw here, since Month takes
                                    ' the first part unchanged.
                                    detail = New Entities.UserAdvancedStatsMonthDetail() With {.Month = keyParts(0), .Year = CInt(keyParts(1))}
                                Catch ex As Exception
                                    detail = Nothing
                                End Try
                            End If
                        Case Entities.UserStatsTimeRange.Quarter
                            ' Quarter keys are split on '-' as year, then quarter. For example,
                            ' "2020-3" gives Year 2020 and Quarter 3.
                            Dim keyParts() As String = key.Split("-"c)
                            ' At least two parts are required, and a third part, as in "2020-3-x",
                            ' is ignored.
                            If keyParts.Count > 1 Then
                                Try
                                    ' The quarter number is only converted, not range-checked, so
                                    ' a value such as 5 is not rejected here.
                                    detail = New Entities.UserAdvancedStatsQuarterDetail() With {.Quarter = CInt(keyParts(1)), .Year = CInt(keyParts(0))}
                                Catch ex As Exception
                                    detail = Nothing
                                End Try
                            End If
                        ' Year keys must be a bare number. Any separator makes CInt fail, and the
                        ' key is skipped.
                        Case Entities.UserStatsTimeRange.Year
                            ' With no split, the whole key must convert. A day-style key such as
                            ' "2020-05-17" reaching this case fails CInt and is skipped.
                            Try
                                detail = New Entities.UserAdvancedStatsYearDetail() With {.Year = CInt(key)}
                            Catch ex As Exception
                                detail = Nothing
                            End Try
                        Case Entities.UserStatsTimeRange.Week
                            ' Week keys follow the quarter layout: year, '-', week number. For
                            ' example, "2020-12" gives Year 2020 and Week 12.
                            Dim keyParts() As String = key.Split("-"c)
                            ' Count > 1 works as in the quarter case: a key with no dash gives one
                            ' part and is skipped.
                            If keyParts.Count > 1 Then
                                Try
                                    ' As with Quarter, only the CInt conversion decides; no range
                                    ' check on the week number runs here.
                                    detail = New Entities.UserAdvancedStatsWeekDetail() With {.Week = CInt(keyParts(1)), .Year = CInt(keyParts(0))}
                                Catch ex As Exception
                                    detail = Nothing
                                End Try
                            End If

                    End Select

                    ' Only a successfully parsed period gets a value and is added to the list.
                    If Not detail Is Nothing Then
                        'Forcing to en to avoid decimal format that could change based on user region
                        detail.Value = stats.Item1.GetDouble(key, 0, New System.Globalization.CultureInfo("en"))
                        ' Keys are unique within the struct, but two keys can name the same
                        ' period. In Quarter mode, "2020-3" and "2020-03" both give Year 2020 and
                        ' Quarter 3, and they produce two separate details.
                        ret.Add(detail)
                    End If


                Next key

                ' Unlike the deferred collection maps above, this list is filled once, so every
                ' enumeration of Details returns the same detail objects.
                Return ret
            End Function
        End Class

    End Class
End Namespace
