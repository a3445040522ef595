' Registers AutoMapper maps on the static Mapper that turn JsonObject data into entity objects:
' categories, tags, galleries, colors, countries, media, licenses, images, user data, user
' statistics and gallery themes. DefineMapping has to run before any of these maps is used.
' Collection maps only walk the object's values and call Mapper.Map for each element. So every
' element map must be registered by the time a result is enumerated, not by the time the
' collection map is created. Most member resolvers return Nothing, or an object made from
' defaults, when keys are missing. The advanced statistics maps take a tuple that also carries the
' statistics type and time range, and a nested converter turns the period keys into dated detail
' entries.
Imports AutoMapper
Imports EVROVAN.Entities
Imports EVROVAN.Json
Imports EVROVAN.Utilities
Imports System.Globalization

Namespace Services.Implementations.Rest
    ''' <summary>
    ''' Holds only shared setup code. The maps it creates live in AutoMapper's static configuration,
    ''' not in any instance of this class.
    ''' </summary>
    Friend NotInheritable Class PartnerServiceMapping

        ''' <summary>
        ''' A private constructor with no other constructors keeps callers from creating an
        ''' instance, so DefineMapping is reached only through the class.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Each CreateMap call adds to the global Mapper configuration. Code that maps these types
        ''' sees no map for them until this method has run. The lambdas inside call Mapper.Map only
        ''' when a mapping runs, which is why the element maps may be declared after the collection
        ''' maps that use them.
        ''' </summary>
        Friend Shared Sub DefineMapping()
            'JsonObject to IEnumerable<Category>
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of Category))().ConvertUsing(
                Function(a As JsonObject) As IEnumerable(Of Category)
                    ' The object's keys are ignored and only values that are themselves JsonObject
                    ' become categories. Scalar values are skipped, and an empty object gives an
                    ' empty sequence. The query is deferred, so each Category is built when the
                    ' result is enumerated, and again on every later enumeration.
                    Return (From c In a.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, Category)(c))
                End Function)

            'JsonObject to Category
            Mapper.CreateMap(Of JsonObject, Category)() _
                .ForMember(Function(a As Category) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("id", Nothing))) _
                .ForMember(Function(a As Category) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("name", Nothing))) _
                .ForMember(Function(a As Category) a.NumberOfSubCategory, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("nb_sub_categories", Nothing)))

            'JsonObject to IEnumerable<Tag>
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of Tag))().ConvertUsing(
                Function(a As JsonObject) As IEnumerable(Of Tag)
                    ' Same pattern as categories: each JsonObject value becomes one Tag, built
                    ' lazily, and non-object values are dropped.
                    Return (From c In a.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, Tag)(c))
                End Function)

            'JsonObject to Tag
            Mapper.CreateMap(Of JsonObject, Tag)() _
               .ForMember(Function(a As Tag) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("name", Nothing))) _
               .ForMember(Function(a As Tag) a.Popularity, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("popularity", Nothing)))

            'JsonObject to IEnumerable(Of Gallery)()
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of Gallery))().ConvertUsing(
              Function(a As JsonObject) As IEnumerable(Of Gallery)
                  ' Each JsonObject value becomes a Gallery through the Gallery map below,
                  ' evaluated lazily when the sequence is read.
                  Return (From c In a.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, Gallery)(c))
              End Function)

            'JsonObject to Gallery
            Mapper.CreateMap(Of JsonObject, Gallery)() _
                .ForMember(Function(a As Gallery) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("id", Nothing))) _
                .ForMember(Function(a As Gallery) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("name", Nothing))) _
                .ForMember(Function(a As Gallery) a.NumberOfImages, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("nb_media", Nothing))) _
                .ForMember(Function(a As Gallery) a.Thumbnail, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' The thumbnail is optional. Any one of the four thumbnail keys is enough
                        ' to build an Image, and only when none is present does Thumbnail get
                        ' Nothing.
                        Dim c As Image
                        If (a.ContainsOneOfKey({"thumbnail_height", "thumbnail_html_tag", "thumbnail_url", "thumbnail_width"})) Then
                            ' Height and width pass 0 as the GetValue default here, while the
                            ' Media thumbnails pass -1. Code comparing sizes across entity types
                            ' has to allow for both.
                            c = New Image() With {.Height = a.GetValue(Of Integer)("thumbnail_height", 0),
                                                  .HtmlTag = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_html_tag", Nothing)),
                                                  .Url = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_url", Nothing)),
                                                  .Width = a.GetValue(Of Integer)("thumbnail_width", 0)}
                            Return c
                        End If
                        ' With no thumbnail key at all, no Image is created, instead of an Image
                        ' whose fields are all empty.
                        Return Nothing
                    End Function)) _
               .ForMember(Function(a As Gallery) a.Type, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' A state of 0 maps to Lightbox and 1 maps to Folder. Any
                        ' other state, or no state key at all, falls through to Unknown.
                        If (a.ContainsKey("state")) Then
                            ' Cases not listed in the Select fall out of it and reach the Unknown
                            ' return below, together with the case where no state key exists.
                            Select Case a.GetValue(Of Integer)("state", Nothing)
                                Case 0
                                    Return GalleryType.Lightbox
                                Case 1
                                    Return GalleryType.Folder
                            End Select
                        End If
                        Return GalleryType.Unknown
                    End Function))
            'JsonObject to IEnumerable(Of Color)
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of Color))().ConvertUsing(
                Function(a As JsonObject) As IEnumerable(Of Color)
                    ' Unlike the other collection maps, this one reads a nested "colors" object
                    ' instead of the top-level values.
                    Dim c As JsonObject = a.GetValue(Of JsonObject)("colors", Nothing)
                    If (c IsNot Nothing) Then
                        ' Only object values under "colors" are mapped, one Color each. The
                        ' sequence stays deferred.
                        Dim e As IEnumerable(Of Color) = (From v In c.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, Color)(v))
                        Return e
                    End If
                    ' A missing "colors" key gives Nothing, not an empty sequence, so callers must
                    ' check for Nothing before enumerating.
                    Return Nothing
                End Function)
            'JsonObject to Color
            Mapper.CreateMap(Of JsonObject, Color)() _
                .ForMember(Function(a As Color) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("id", Nothing))) _
                .ForMember(Function(a As Color) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("name", Nothing)))

            'JsonObject to IEnumerable(Of Country)()
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of Country))().ConvertUsing(
                Function(a As JsonObject) As IEnumerable(Of Country)
                    ' Each JsonObject value becomes a Country, built lazily on enumeration.
                    Return (From c In a.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, Country)(c))
                End Function)

            'JsonObject to Country
            Mapper.CreateMap(Of JsonObject, Country)() _
                .ForMember(Function(a As Country) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("id", Nothing))) _
                .ForMember(Function(a As Country) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("name", Nothing)))

            'IEnumerable(Of JsonObject) to IEnumerable(Of Media)
            Mapper.CreateMap(Of IEnumerable(Of JsonObject), IEnumerable(Of Media))().ConvertUsing(
                Function(a As IEnumerable(Of JsonObject)) As IEnumerable(Of Media)
                    ' This map's source is already a sequence of JsonObject, so every element is
                    ' mapped and none is filtered. It is the only collection map here that does
                    ' not start from a JsonObject's values.
                    Return (From c In a Select Mapper.Map(Of JsonObject, Media)(c))
                End Function)

            'JsonObject to Media
            Mapper.CreateMap(Of JsonObject, Media)() _
                .ForMember(Function(a As Media) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("id", Nothing))) _
                .ForMember(Function(a As Media) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("title", Nothing))) _
                .ForMember(Function(a As Media) a.Creator, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' A User is always created, even when neither creator key is present. In
                        ' that case its fields hold whatever GetValue returns for the Nothing
                        ' default.
                        Dim c As New User() With {.Id = a.GetValue(Of Integer)("creator_id", Nothing),
                                                   .Name = a.GetValue(Of String)("creator_name", Nothing)}
                        Return c
                    End Function)) _
                .ForMember(Function(a As Media) a.Licenses, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' The licenses arrive as a list of objects. Each one yields a License with
                        ' only name and price, and any detail is attached in a second pass.
                        Dim licenses = a.GetValue(Of IEnumerable(Of JsonObject))("licenses", Nothing)
                        If (licenses IsNot Nothing) Then
                            ' ToList is needed here. The loop below sets Detail on these License
                            ' objects. A deferred query would rebuild fresh License objects on the
                            ' next enumeration and lose those assignments.
                            Dim e As IEnumerable(Of License) =
                                (From c In licenses Select Mapper.Map(Of JsonObject, License)(c)).ToList()
                            ' The details are keyed by license name, so a license whose Name is N
                            ' takes its detail from the licenses_details entry under N. A license
                            ' with no matching entry keeps Detail unset.
                            If (a.ContainsKey("licenses_details")) Then
                                Dim detailsData As JsonObject = a.GetValue(Of JsonObject)("licenses_details", Nothing)
                                For Each l As License In e
                                    ' This lookup uses the mapped Name as the key. Changing how
                                    ' License.Name is mapped changes which detail entry is found.
                                    Dim detail As JsonObject = detailsData.GetValue(Of JsonObject)(l.Name, Nothing)
                                    If (detail IsNot Nothing) Then
                                        ' The detail is mapped with the LicenseDetail map defined
                                        ' further down this method.
                                        l.Detail = Mapper.Map(Of JsonObject, LicenseDetail)(detail)
                                    End If
                                Next
                            End If
                            Return e
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.MediaTypeId, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Only a present key yields a number. Otherwise Nothing is returned, so an
                        ' absent type stays distinguishable from a type of 0.
                        If (a.ContainsKey("media_type_id")) Then
                            Return a.GetValue(Of Integer)("media_type_id", 0)
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.Thumbnail, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        Dim c As Image
                        ' Same rule as the Gallery thumbnail: any one of the four keys builds an
                        ' Image. Missing sizes here use -1 as the GetValue default instead of 0.
                        If (a.ContainsOneOfKey({"thumbnail_url", "thumbnail_height", "thumbnail_html_tag", "thumbnail_width"})) Then
                            c = New Image() With {.Height = a.GetValue(Of Integer)("thumbnail_height", -1),
                                                  .HtmlTag = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_html_tag", Nothing)),
                                                  .Url = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_url", Nothing)),
                                                  .Width = a.GetValue(Of Integer)("thumbnail_width", -1)}
                            Return c
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.Thumbnail110, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        Dim c As Image
                        ' The 110 variant has no html tag key, so only URL and sizes are read. Any
                        ' of the three keys is enough to create the Image.
                        If (a.ContainsOneOfKey({"thumbnail_110_url", "thumbnail_110_height", "thumbnail_110_width"})) Then
                            c = New Image() With {.Height = a.GetValue(Of Integer)("thumbnail_110_height", -1),
                                                  .Url = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_110_url", Nothing)),
                                                  .Width = a.GetValue(Of Integer)("thumbnail_110_width", -1)}
                            Return c
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.Thumbnail30, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        Dim c As Image
                        ' Same pattern as the 110 thumbnail, using the 30 keys, with -1 as the
                        ' default for missing sizes.
                        If (a.ContainsOneOfKey({"thumbnail_30_url", "thumbnail_30_height", "thumbnail_30_width"})) Then
                            c = New Image() With {.Height = a.GetValue(Of Integer)("thumbnail_30_height", -1),
                                                  .Url = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_30_url", Nothing)),
                                                  .Width = a.GetValue(Of Integer)("thumbnail_30_width", -1)}
                            Return c
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.Thumbnail400, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        Dim c As Image
                        ' Same pattern again, using the 400 keys. Nothing is returned only when
                        ' none of the three keys exists.
                        If (a.ContainsOneOfKey({"thumbnail_400_url", "thumbnail_400_height", "thumbnail_400_width"})) Then
                            c = New Image() With {.Height = a.GetValue(Of Integer)("thumbnail_400_height", -1),
                                                  .Url = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_400_url", Nothing)),
                                                  .Width = a.GetValue(Of Integer)("thumbnail_400_width", -1)}
                            Return c
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.AffiliationLink, Sub(x) x.MapFrom(Function(a) WebHelper.ClearHtml(a.GetValue(Of String)("affiliation_link", Nothing)))) _
                .ForMember(Function(a As Media) a.Views, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' The view count is set only when the key is present. Absence returns
                        ' Nothing, whereas a present key with a zero value returns 0.
                        If (a.ContainsKey("nb_views")) Then
                            Return a.GetValue(Of Integer)("nb_views", 0)
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.Downloads, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Same presence rule as views: a missing nb_downloads key gives Nothing,
                        ' not 0.
                        If (a.ContainsKey("nb_downloads")) Then
                            Return a.GetValue(Of Integer)("nb_downloads", 0)
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.CreationDate, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Only a present key is parsed. Once the key exists, the text has to match
                        ' the format below, or ParseExact throws and the whole Media mapping
                        ' fails.
                        If (a.ContainsKey("creation_date")) Then
                            Dim text As String = a.GetValue(Of String)("creation_date", Nothing)
                            ' Splitting on the dot and keeping the first part drops any
                            ' fractional-seconds suffix, which the format string has no field for.
                            Dim parts As String() = text.Split("."c)
                            ' The single M accepts a month written with one or two digits, but dd
                            ' requires two day digits and HH 24-hour two-digit hours.
                            ' InvariantCulture keeps parsing independent of the thread culture.
                            Return DateTime.ParseExact(parts(0), "yyyy-M-dd HH:mm:ss", CultureInfo.InvariantCulture)
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.ConceptualCategory, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' cat2 feeds ConceptualCategory, while cat1 below feeds
                        ' RepresentativeCategory. Swapping these keys swaps the two meanings.
                        Dim c As JsonObject = a.GetValue(Of JsonObject)("cat2", Nothing)
                        If (c IsNot Nothing) Then
                            Return Mapper.Map(Of JsonObject, Category)(c)
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.RepresentativeCategory, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' cat1 is mapped with the same Category map as cat2. A missing or
                        ' non-object value gives Nothing.
                        Dim c As JsonObject = a.GetValue(Of JsonObject)("cat1", Nothing)
                        If (c IsNot Nothing) Then
                            Return Mapper.Map(Of JsonObject, Category)(c)
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.ConceptualSubCategories, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' The hierarchy list is read once for the Nothing check and again for the
                        ' query. The result is a deferred sequence of Category, one per list
                        ' element.
                        If (a.GetValue(Of IEnumerable(Of JsonObject))("cat2_hierarchy", Nothing) IsNot Nothing) Then
                            Return (From c In a.GetValue(Of IEnumerable(Of JsonObject))("cat2_hierarchy", Nothing) Select Mapper.Map(Of JsonObject, Category)(c))
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.RepresentativeSubCategories, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Mirrors the cat2 hierarchy: cat1_hierarchy elements become
                        ' RepresentativeSubCategories, built lazily.
                        If (a.GetValue(Of IEnumerable(Of JsonObject))("cat1_hierarchy", Nothing) IsNot Nothing) Then
                            Return (From c In a.GetValue(Of IEnumerable(Of JsonObject))("cat1_hierarchy", Nothing) Select Mapper.Map(Of JsonObject, Category)(c))
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.Country, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Either key alone is enough to create a Country. A missing id then takes
                        ' -1 as the GetValue default, and a missing name takes Nothing.
                        If (a.ContainsOneOfKey({"country_id", "country_name"})) Then
                            ' Id is typed from the Integer default -1 here, while the Country map
                            ' above reads "id" as a String. The two paths build Country from
                            ' differently shaped data.
                            Dim id = a.GetValue(Of Integer)("country_id", -1)
                            Dim name As String = a.GetValue(Of String)("country_name", Nothing)
                            Dim c = New Country() With {.Id = id, .Name = name}
                            Return c
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.Width, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' With -1 as the default, a missing width and a width of 0 or below both
                        ' fall through to Nothing. Only positive sizes are kept.
                        Dim v = a.GetValue(Of Integer)("width", -1)
                        If (v > 0) Then
                            Return v
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As Media) a.Height, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Same rule as width: only a positive height is returned, so a height of 0
                        ' becomes Nothing.
                        Dim v = a.GetValue(Of Integer)("height", -1)
                        If (v > 0) Then
                            Return v
                        End If
                        Return Nothing
                    End Function)) _
                  .ForMember(Function(a As Media) a.AvailableForSubscription, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' -1 is treated as "no value". Any other integer becomes a Boolean, for
                        ' example 0 gives False and 1 or 2 give True.
                        Dim v = a.GetValue(Of Integer)("available_for_subscription", -1)
                        If (v <> -1) Then
                            Return v <> 0
                        End If
                        Return Nothing
                    End Function)) _
                  .ForMember(Function(a As Media) a.HasReleases, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Same encoding as subscription availability: -1 gives Nothing, 0 gives
                        ' False and any other value gives True.
                        Dim v = a.GetValue(Of Integer)("has_releases", -1)
                        If (v <> -1) Then
                            Return v <> 0
                        End If
                        Return Nothing
                    End Function)) _
                  .ForMember(Function(a As Media) a.Keywords, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Keywords can arrive in two shapes, a single comma-separated string or a
                        ' list of objects with a name. The branch is chosen by the runtime type of
                        ' the stored value.
                        If (a.ContainsKey("keywords")) Then
                            Dim v = a("keywords")
                            ' Splitting on the comma keeps any spaces around each word. For
                            ' example "red, blue" gives "red" and " blue".
                            If (TypeOf (v) Is String) Then
                                Dim keywords As String = v
                                Dim keywordsArray As String() = keywords.Split(",")
                                Return keywordsArray
                            ElseIf (TypeOf (v) Is IEnumerable(Of JsonObject)) Then
                                ' The value is already known to be a sequence of JsonObject, so
                                ' this assignment only narrows its static type.
                                Dim keywords As IEnumerable(Of JsonObject) = v
                                ' Each keyword object contributes its "name" value. The query is
                                ' deferred and runs when Keywords is enumerated.
                                Dim keywordsArray As IEnumerable(Of String) = From k In keywords Select k.GetValue(Of String)("name", Nothing)
                                Return keywordsArray
                            End If
                            ' A keywords value of any other type is present but unusable, and is
                            ' treated like a missing key.
                            Return Nothing
                        End If
                        Return Nothing
                    End Function))
            'JsonObject to IEnumerable(Of License)
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of License))().ConvertUsing(
                Function(a As JsonObject) As IEnumerable(Of License)
                    ' Each JsonObject value becomes a License with name and price only. Details
                    ' are attached only on the Media path above.
                    Return (From c In a.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, License)(c))
                End Function)

            'JsonObject to License
            Mapper.CreateMap(Of JsonObject, License)() _
                .ForMember(Function(a As License) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("name", Nothing))) _
                .ForMember(Function(a As License) a.Price, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("price", Nothing)))

            'JsonObject to LicenseDetail
            Mapper.CreateMap(Of JsonObject, LicenseDetail)() _
                .ForMember(Function(a As LicenseDetail) a.DisplayAbbreviation, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("dimensions", Nothing))) _
                .ForMember(Function(a As LicenseDetail) a.DisplayAbbreviationLocal, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("dimensions_local", Nothing))) _
                .ForMember(Function(a As LicenseDetail) a.Dpi, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Dpi is set only when the key exists, so an absent dpi returns Nothing
                        ' instead of 0.
                        If (a.ContainsKey("dpi")) Then
                            Return a.GetValue(Of Integer)("dpi", Nothing)
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As LicenseDetail) a.Height, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Height arrives as text and is parsed with InvariantCulture, so "1.5"
                        ' reads as 1.5 under any thread culture. A missing or non-numeric value
                        ' makes Double.Parse throw and fails the whole LicenseDetail mapping.
                        Dim s As String = a.GetValue(Of String)("height", Nothing)
                        Return Double.Parse(s, CultureInfo.InvariantCulture)
                    End Function)) _
                .ForMember(Function(a As LicenseDetail) a.Phrase, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("phrase", Nothing))) _
                .ForMember(Function(a As LicenseDetail) a.Ratio, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Ratio is parsed the same way as height. Unlike dpi, it has no presence
                        ' check before parsing.
                        Dim s As String = a.GetValue(Of String)("ratio", Nothing)
                        Return Double.Parse(s, CultureInfo.InvariantCulture)
                    End Function)) _
                .ForMember(Function(a As LicenseDetail) a.Width, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Width follows the same text-to-Double rule, with the dot as the decimal
                        ' separator.
                        Dim s As String = a.GetValue(Of String)("width", Nothing)
                        Return Double.Parse(s, CultureInfo.InvariantCulture)
                    End Function))

            'JsonObject to IEnumerable(Of Image)
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of Image))().ConvertUsing(
                Function(a As JsonObject) As IEnumerable(Of Image)
                    ' Each JsonObject value becomes an Image through the Image map below, lazily.
                    Return (From c In a.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, Image)(c))
                End Function)

            'JsonObject to Image
            Mapper.CreateMap(Of JsonObject, Image)() _
                .ForMember(Function(a As Image) a.Url, Sub(x) x.MapFrom(Function(a) WebHelper.ClearHtml(a.GetValue(Of String)("url", Nothing)))) _
                .ForMember(Function(a As Image) a.Height, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("height", 0))) _
                .ForMember(Function(a As Image) a.Width, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("width", 0))) _
                .ForMember(Function(a As Image) a.HtmlTag, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("htmltag", Nothing)))

            'JsonObject to IEnumerable(Of HomeImage)
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of HomeImage))().ConvertUsing(
                Function(a As JsonObject) As IEnumerable(Of HomeImage)
                    ' Each JsonObject value becomes a HomeImage, lazily, with non-object values
                    ' skipped.
                    Return (From c In a.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, HomeImage)(c))
                End Function)

            'JsonObject to HomeImage
            Mapper.CreateMap(Of JsonObject, HomeImage)() _
                .ForMember(Function(a As HomeImage) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("id", Nothing))) _
                .ForMember(Function(a As HomeImage) a.Url, Sub(x) x.MapFrom(Function(a) WebHelper.ClearHtml(a.GetValue(Of String)("url", Nothing)))) _
                .ForMember(Function(a As HomeImage) a.Src, Sub(x) x.MapFrom(Function(a) WebHelper.ClearHtml(a.GetValue(Of String)("src", Nothing))))

            'JsonObject to UserData
            Mapper.CreateMap(Of JsonObject, UserData)() _
                .ForMember(Function(a As UserData) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("id", Nothing))) _
                .ForMember(Function(a As UserData) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("firstname", Nothing))) _
                .ForMember(Function(a As UserData) a.PreferredVideoFormat, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("preferred_video_format", Nothing))) _
                .ForMember(Function(a As UserData) a.NumberOfCreditsLocalized, Sub(x) x.ResolveUsing(
                        Function(a As JsonObject) As Object
                            ' The localized credit count can use a comma as the decimal mark. It
                            ' is normalised before parsing, so "12,5" becomes "12.5" and parses to
                            ' 12.5.
                            Dim s As String = a.GetValue(Of String)("nb_credits_localized", Nothing)
                            ' Without this replacement, InvariantCulture would read the comma as a
                            ' group separator and "12,5" would parse as 125.
                            s = s.Replace(",", ".")
                            Return Double.Parse(s, CultureInfo.InvariantCulture)
                        End Function)) _
                .ForMember(Function(a As UserData) a.NumberOfCredits, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' The plain credit count is parsed as is with InvariantCulture, so it is
                        ' expected to use a dot for decimals.
                        Dim s As String = a.GetValue(Of String)("nb_credits", Nothing)
                        Return Double.Parse(s, CultureInfo.InvariantCulture)
                    End Function)) _
                .ForMember(Function(a As UserData) a.LastName, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("lastname", Nothing))) _
                .ForMember(Function(a As UserData) a.Language, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Either language key alone creates a Language. The id is read as an
                        ' Integer and the name as a String.
                        If (a.ContainsOneOfKey({"language_id", "language_name"})) Then
                            Dim id As Integer = a.GetValue(Of Integer)("language_id", Nothing)
                            Dim name As String = a.GetValue(Of String)("language_name", Nothing)
                            Dim c As New Language() With {.Id = id, .Name = name}
                            Return c
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As UserData) a.HasSubscription, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Boolean)("has_subscription", Nothing))) _
                .ForMember(Function(a As UserData) a.Currency, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' Either currency key alone creates a Currency, with the other field left
                        ' at what GetValue returns for its Nothing default.
                        If (a.ContainsOneOfKey({"currency_name", "currency_symbol"})) Then
                            Dim symbol As String = a.GetValue(Of String)("currency_symbol", Nothing)
                            Dim name As String = a.GetValue(Of String)("currency_name", Nothing)
                            ' The symbol is stored in the Simbol property of Currency.
                            Dim c As New Currency() With {.Simbol = symbol, .Name = name}
                            Return c
                        End If
                        Return Nothing
                    End Function)) _
                .ForMember(Function(a As UserData) a.CreditValue, Sub(x) x.ResolveUsing(
                    Function(a As JsonObject) As Object
                        ' The credit value is text parsed with InvariantCulture, with no comma
                        ' normalisation, unlike nb_credits_localized.
                        Dim s As String = a.GetValue(Of String)("credit_value", Nothing)
                        Return Double.Parse(s, CultureInfo.InvariantCulture)
                    End Function))

            'JsonObject to UserStats
            Mapper.CreateMap(Of JsonObject, UserStats)() _
                .ForMember(Function(a As UserStats) a.RankingRelative, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("ranking_relative", Nothing))) _
                .ForMember(Function(a As UserStats) a.RankingAbsolute, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("ranking_absolute", Nothing))) _
                .ForMember(Function(a As UserStats) a.MediaUploaded, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("nb_media_uploaded", Nothing))) _
                .ForMember(Function(a As UserStats) a.MediaSold, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("nb_media_sold", Nothing))) _
                .ForMember(Function(a As UserStats) a.MediaPurchased, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("nb_media_purchased", Nothing))) _
                .ForMember(Function(a As UserStats) a.MediaAccepted, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("nb_media_accepted", Nothing)))

            ' The source tuple carries the JSON together with the requested statistics type and
            ' time range. The type picks which members get filled, and the range is passed down to
            ' the period-key converter.
            Mapper.CreateMap(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStats)() _
                .ForMember(Function(a As UserAdvancedStats) a.MemberViewedPhotos, Sub(x) x.ResolveUsing(
                    Function(a As Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)) As Object
                        ' For All, the JSON holds one section per statistic, so the matching
                        ' section is pulled out and wrapped in a new tuple with the same type and
                        ' range.
                        Select Case a.Item2
                            Case UserStatsType.All
                                ' Indexing Item1 with the section name and assigning the result
                                ' into the tuple's JsonObject slot takes that section as the JSON
                                ' for this statistic.
                                Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(
                                    New Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)(a.Item1("member_viewed_photos"), a.Item2, a.Item3))
                            Case UserStatsType.MemberViewedPhotos
                                ' When only this statistic was requested, the JSON is already that
                                ' section, so the tuple is passed through unchanged.
                                Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(a)
                            ' Any other requested type leaves this member Nothing. Each of the
                            ' four members therefore comes back filled only for All or for its own
                            ' type.
                            Case Else
                                Return Nothing
                        End Select
                    End Function)) _
                .ForMember(Function(a As UserAdvancedStats) a.MemberEarnedCredits, Sub(x) x.ResolveUsing(
                    Function(a As Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)) As Object
                        ' Same selection as viewed photos, using the member_earned_credits section
                        ' when the type is All.
                        Select Case a.Item2
                            Case UserStatsType.All
                                Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(
                                    New Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)(a.Item1("member_earned_credits"), a.Item2, a.Item3))
                            Case UserStatsType.MemberEarnedCredits
                                Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(a)
                            Case Else
                                Return Nothing
                        End Select
                    End Function)) _
                .ForMember(Function(a As UserAdvancedStats) a.MemberDownloadedPhotos, Sub(x) x.ResolveUsing(
                    Function(a As Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)) As Object
                        ' Same selection as viewed photos, using the member_downloaded_photos
                        ' section for All.
                        Select Case a.Item2
                            Case UserStatsType.All
                                Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(
                                    New Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)(a.Item1("member_downloaded_photos"), a.Item2, a.Item3))
                            Case UserStatsType.MemberDownloadedPhotos
                                Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(a)
                            Case Else
                                Return Nothing
                        End Select
                    End Function)) _
                .ForMember(Function(a As UserAdvancedStats) a.MemberBoughtPhotos, Sub(x) x.ResolveUsing(
                    Function(a As Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)) As Object
                        ' Same selection as viewed photos, using the member_bought_photos section
                        ' for All.
                        Select Case a.Item2
                            Case UserStatsType.All
                                Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(
                                    New Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)(a.Item1("member_bought_photos"), a.Item2, a.Item3))
                            Case UserStatsType.MemberBoughtPhotos
                                Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)(a)
                            Case Else
                                Return Nothing
                        End Select
                    End Function))

            ' Maps one statistics section. ToBeGenerated comes straight from the JSON, and the
            ' per-period values are built by the converter registered below.
            Mapper.CreateMap(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), UserAdvancedStatsData)() _
                .ForMember(Function(a As UserAdvancedStatsData) a.ToBeGenerated, Sub(x) x.MapFrom(Function(a) a.Item1.GetValue(Of Boolean)("to_be_generated", Nothing))) _
                .ForMember(Function(a As UserAdvancedStatsData) a.Details, Sub(x) x.ResolveUsing(
                    Function(a As Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange)) As Object
                        ' The whole tuple is passed on because the converter needs the time range
                        ' to know how to read each key.
                        Return Mapper.Map(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), IEnumerable(Of UserAdvancedStatsDetail))(a)
                    End Function))

            ' The collection of details uses a converter class instead of a lambda. Each JSON key
            ' there names a period and its value is the amount for that period.
            Mapper.CreateMap(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), IEnumerable(Of UserAdvancedStatsDetail))().ConvertUsing(Of JsonObjectToEnumerableDetailsConverter)()

            'JsonObject to IEnumerable(Of GalleryTheme)
            Mapper.CreateMap(Of JsonObject, IEnumerable(Of GalleryTheme))().ConvertUsing(
                Function(a As JsonObject) As IEnumerable(Of GalleryTheme)
                    ' Each JsonObject value becomes a GalleryTheme, lazily.
                    Return (From c In a.Values.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, GalleryTheme)(c))
                End Function)
            ' Id is configured twice. The second rule reads theme_id and passes the value of id as
            ' the GetValue default.
            Mapper.CreateMap(Of JsonObject, GalleryTheme)() _
            .ForMember(Function(a As GalleryTheme) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("id", Nothing))) _
            .ForMember(Function(a As GalleryTheme) a.Id, Sub(x) x.MapFrom(Function(a) a.GetValue(Of Integer)("theme_id", a.GetValue(Of Integer)("id", Nothing)))) _
            .ForMember(Function(a As GalleryTheme) a.Name, Sub(x) x.MapFrom(Function(a) a.GetValue(Of String)("name", Nothing))) _
            .ForMember(Function(a As GalleryTheme) a.Galleries, Sub(x) x.ResolveUsing(
                Function(a As JsonObject) As Object
                    ' Galleries are mapped only when the key exists. The value is then taken as a
                    ' sequence, and only its JsonObject items become Gallery objects.
                    If (a.ContainsKey("galleries")) Then
                        ' This assignment converts the stored value to IEnumerable(Of JsonObject)
                        ' at run time, and throws if the value is of another kind.
                        Dim c As IEnumerable(Of JsonObject) = a.Item("galleries")
                        Return (From v In c.OfType(Of JsonObject) Select Mapper.Map(Of JsonObject, Gallery)(v))
                    End If
                    Return Nothing
                End Function)) _
            .ForMember(Function(a As GalleryTheme) a.Thumbnail, Sub(x) x.ResolveUsing(
                   Function(a As JsonObject) As Object
                       Dim c As Image
                       ' The theme thumbnail follows the Gallery rule: any one of the four keys
                       ' builds an Image, and missing sizes use 0 as the default.
                       If (a.ContainsOneOfKey({"thumbnail_height", "thumbnail_html_tag", "thumbnail_url", "thumbnail_width"})) Then
                           c = New Image() With {.Height = a.GetValue(Of Integer)("thumbnail_height", 0),
                                                 .HtmlTag = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_html_tag", Nothing)),
                                                 .Url = WebHelper.ClearHtml(a.GetValue(Of String)("thumbnail_url", Nothing)),
                                                 .Width = a.GetValue(Of Integer)("thumbnail_width", 0)}
                           Return c
                       End If
                       Return Nothing
                   End Function))

        End Sub

        ''' <summary>
        ''' Turns one statistics section into a list of dated detail entries. The time range decides
        ''' how each key is split into year and period fields.
        ''' </summary>
        Private Class JsonObjectToEnumerableDetailsConverter
            Implements ITypeConverter(Of Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange), IEnumerable(Of UserAdvancedStatsDetail))

            ''' <summary>
            ''' Builds and returns a fully filled List instead of a deferred query, so each entry is
            ''' created once.
            ''' </summary>
            Public Function Convert(ByVal context As ResolutionContext) As System.Collections.Generic.IEnumerable(Of UserAdvancedStatsDetail) Implements Global.AutoMapper.ITypeConverter(Of System.Tuple(Of EVROVAN.Json.JsonObject, EVROVAN.Entities.UserStatsType, EVROVAN.Entities.UserStatsTimeRange), System.Collections.Generic.IEnumerable(Of EVROVAN.Entities.UserAdvancedStatsDetail)).Convert
                ' The source value is the same tuple passed in by the UserAdvancedStatsData map,
                ' so Item1 is the section JSON and Item3 the time range.
                Dim source As Tuple(Of JsonObject, UserStatsType, UserStatsTimeRange) = context.SourceValue
                ' Entries are added in the order the keys are enumerated. Keys that cannot be read
                ' are left out, so the list can be shorter than the key count.
                Dim details As New List(Of UserAdvancedStatsDetail)
                ' Only String keys are considered. Each key is parsed as a period label, and its
                ' value becomes the entry's Value.
                For Each key As String In source.Item1.Keys.OfType(Of String)()
                    ' A key that fails to split or convert leaves detail as Nothing, so that period is
                    ' dropped instead of aborting the whole mapping. A time range not listed below
                    ' also yields no entries, which gives an empty list.
                    Dim detail As UserAdvancedStatsDetail = Nothing
                    ' Each case keeps its own split and bounds check, because the label formats
                    ' differ by range.
                    Select Case source.Item3
                        Case UserStatsTimeRange.Day
                            ' A day label is split on hyphens into year, month and day. A key of
                            ' the form Y-M-D fills Year from Y, Month from M and Day from D.
                            Dim keyParts As String() = key.Split("-")
                            ' Fewer than three parts means no day entry. Extra parts beyond the
                            ' third are ignored.
                            If (keyParts.Count > 2) Then
                                Try
                                    detail = New UserAdvancedStatsDayDetail With {.Day = CType(keyParts(2), Integer),
                                                                             .Month = CType(keyParts(1), Integer),
                                                                             .Year = CType(keyParts(0), Integer)}
                                Catch ex As Exception
                                    detail = Nothing
                                End Try
                            End If
                        Case UserStatsTimeRange.Month
                            ' A month label is split on a space. The first part is kept as text
                            ' for Month, and the second is converted to the Integer year.
                            Dim keyParts As String() = key.Split(" ")
                            If (keyParts.Count > 1) Then
                                Try
                                    ' Only the year conversion can fail here, since Month takes
                                    ' the first part as a String unchanged.
                                    detail = New UserAdvancedStatsMonthDetail With {.Month = keyParts(0),
                                   .Year = CType(keyParts(1), Integer)}
                                Catch ex As Exception
                                    detail = Nothing
                                End Try
                            End If
                        Case UserStatsTimeRange.Quarter
                            ' A quarter label is year-hyphen-quarter, so a key of the form Y-Q
                            ' gives Year Y and Quarter Q.
                            Dim keyParts As String() = key.Split("-")
                            If (keyParts.Count > 1) Then
                                Try
                                    detail = New UserAdvancedStatsQuarterDetail With {.Quarter = CType(keyParts(1), Integer),
                                    .Year = CType(keyParts(0), Integer)}
                                Catch ex As Exception
                                    detail = Nothing
                                End Try
                            End If
                        Case UserStatsTimeRange.Week
                            ' A week label has the same year-hyphen-number shape as a quarter,
                            ' with the second part going to Week.
                            Dim keyParts As String() = key.Split("-")
                            If (keyParts.Count > 1) Then
                                Try
                                    detail = New UserAdvancedStatsWeekDetail With {.Week = CType(keyParts(1), Integer),
                                    .Year = CType(keyParts(0), Integer)}
                                Catch ex As Exception
                                    detail = Nothing
                                End Try
                            End If
                        ' A year label is the whole key converted to Integer, with no split.
                        ' Conversion errors are caught in the same way as the other ranges.
                        Case UserStatsTimeRange.Year
                            Try
                                ' CType to Integer throws on a key that is not a number. The Catch
                                ' below then drops that key.
                                detail = New UserAdvancedStatsYearDetail With {.Year = CType(key, Integer)}
                            Catch ex As Exception
                                detail = Nothing
                            End Try
                    End Select
                    ' Only keys that produced a detail get a value and enter the list.
                    If (detail IsNot Nothing) Then
                        ' The value is read as text with "0" as the GetValue default and parsed
                        ' with the English culture. A value that is not numeric throws here, since
                        ' no Try surrounds this parse.
                        detail.Value = Double.Parse(source.Item1.GetValue(Of String)(key, "0"), New CultureInfo("en"))
                        details.Add(detail)
                    End If
                Next
                ' An empty section, or one where no key matched the range format, gives an empty
                ' list rather than Nothing.
                Return details
            End Function
        End Class

    End Class
End Namespace
