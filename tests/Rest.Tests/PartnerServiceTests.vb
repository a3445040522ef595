Imports EVROVAN.Entities
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Implementations.Rest
Imports Xunit

''' <summary>Each job of the REST PartnerService against the stand-in server.</summary>
<Collection("server")>
Public Class PartnerServiceTests
    ''' <summary>
    ''' xUnit makes a new instance of the class for each Fact, so every test gets its own service
    ''' and cache. The server collection keeps the tests in it from running in parallel.
    ''' </summary>
    Private ReadOnly _Service As New PartnerService(StandInServer.ApiKey, New CountingCache())

    ''' <summary>Hooks a Completion to the named event of the service and returns it.</summary>
    Private Function Completed(Of T)(ByVal eventName As String) As Completion(Of T)
        ' Call this before starting the async call, so the handler is already hooked when the
        ' Completed event fires; every test below keeps that order.
        Return Completion(Of T).On(_Service, eventName)
    End Function

    Private Function Login(Optional ByVal user As String = "jdoe", Optional ByVal password As String = "secret") As LoginUserCompletedEventArgs
        ' Hooked before LoginUserAsync for the same reason. The default arguments give a login the
        ' server accepts, and a test passes another password to see it fail.
        Dim c = Completed(Of LoginUserCompletedEventArgs)("LoginUserCompleted")
        _Service.LoginUserAsync(user, password, Nothing)
        Return c.Wait()
    End Function

    <Fact>
    Public Sub TestAndGetData()
        Dim test = Completed(Of TestCompletedEventArgs)("TestCompleted")
        ' The user state passed in here comes back unchanged on the event args.
        _Service.TestAsync("state")
        Dim e = test.Wait()
        Assert.True(e.Result)
        Assert.Equal("state", e.UserState)

        Dim data = Completed(Of GetDataCompletedEventArgs)("GetDataCompleted")
        _Service.GetDataAsync(Nothing)
        Dim d = data.Wait().TelrolinData
        Assert.Equal(20, d.NumberOfMedia)
        ' Assert.Equal compares sequences element by element, so order counts here, as it does in
        ' every sequence check below.
        Assert.Equal({"Français", "English"}, d.Languages.Select(Function(l) l.Name))
    End Sub

    <Fact>
    Public Sub AWrongKeyIsReportedAsError11()
        ' A second service with no cache argument and a key the server refuses. Its Completion is
        ' wired by hand because Completed only hooks _Service.
        Dim service As New PartnerService("WRONG-KEY")
        Dim done As New Completion(Of TestCompletedEventArgs)
        AddHandler service.TestCompleted, AddressOf done.Handler
        service.TestAsync(Nothing)
        Dim e = done.Wait()
        Assert.False(e.Result)
        ' A refused key still raises TestCompleted, with Result False and the error carried in
        ' e.Error rather than thrown.
        Assert.Equal("11", e.Error.Code)
        Assert.Equal("Invalid API Key", e.Error.Message)
        ' The constructor rejects an empty key or a Nothing cache with ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Function() New PartnerService(""))
        Assert.Throws(Of ArgumentNullException)(Function() New PartnerService(StandInServer.ApiKey, Nothing))
    End Sub

    <Fact>
    Public Sub CategoriesTagsAndCountries()
        Dim representative = Completed(Of GetRepresentativeCategoriesCompletedEventArgs)("GetRepresentativeCategoriesCompleted")
        ' With 2 passed after the language, exactly two categories come back.
        _Service.GetRepresentativeCategoriesAsync(Languages.EnglishUS, 2, Nothing)
        Assert.Equal({"Mountains", "Sea"}, representative.Wait().Categories.Select(Function(c) c.Name))

        Dim conceptual = Completed(Of GetConceptualCategoriesCompletedEventArgs)("GetConceptualCategoriesCompleted")
        _Service.GetConceptualCategoriesAsync(Languages.French, Nothing)
        Dim roots = conceptual.Wait().Categories.ToList()
        Assert.Equal({"Bonheur", "Liberté", "Calme"}, roots.Select(Function(c) c.Name))
        Assert.Equal({1, 1, 0}, roots.Select(Function(c) c.NumberOfSubCategory))

        Dim tags = Completed(Of GetTagsCompletedEventArgs)("GetTagsCompleted")
        _Service.GetTagsAsync(Languages.EnglishUS, TagType.Searched, Nothing)
        Assert.Equal({"beach", "paris", "sunset"}, tags.Wait().Tags.Select(Function(t) t.Name))

        Dim countries = Completed(Of GetCountriesCompletedEventArgs)("GetCountriesCompleted")
        _Service.GetCountriesAsync(Languages.EnglishUS, Nothing)
        Assert.Equal(5, countries.Wait().Countries.Count())

        Dim badLanguage = Completed(Of GetTagsCompletedEventArgs)("GetTagsCompleted")
        ' 9 is passed where a Languages value goes; the server answers with error 2001 through the
        ' same Completed event.
        _Service.GetTagsAsync(9, TagType.Used, Nothing)
        Assert.Equal("2001", badLanguage.Wait().Error.Code)
    End Sub

    <Fact>
    Public Sub GalleriesAndSeasonalGalleries()
        Dim galleries = Completed(Of GetGalleriesCompletedEventArgs)("GetGalleriesCompleted")
        _Service.GetGalleriesAsync(Languages.EnglishUS, GalleryThumbnailSize.Size160, Nothing)
        Dim all = galleries.Wait().Galleries.ToList()
        Assert.Equal(5, all.Count)
        ' The HTML tag is built from the thumbnail Url together with the 160 width of
        ' GalleryThumbnailSize.Size160.
        Assert.Equal("<img src=""" & all(0).Thumbnail.Url & """ width=""160"" />", all(0).Thumbnail.HtmlTag)
        ' Where keeps the list order, so the expected types follow the order in which the two
        ' galleries appear in the reply.
        Assert.Equal({GalleryType.Folder, GalleryType.Lightbox}, all.Where(Function(g) g.Id = "g-animals" OrElse g.Id = "g-calm").Select(Function(g) g.Type).ToArray())

        Dim seasonal = Completed(Of GetSeasonalGalleriesCompletedEventArgs)("GetSeasonalGalleriesCompleted")
        ' Passing 2 as the theme argument returns only that theme, which is why Single is used.
        _Service.GetSeasonalGalleriesAsync(Languages.EnglishUS, GalleryThumbnailSize.Size110, 2, Nothing)
        Dim theme = seasonal.Wait().GalleryThemes.Single()
        Assert.Equal(2, theme.Id)
        Assert.Equal("Summer", theme.Name)
        Assert.Equal({"Summer", "Travel"}, theme.Galleries.Select(Function(g) g.Name))
    End Sub

    <Fact>
    Public Sub SearchFiltersAndPages()
        Dim search = Completed(Of GetSearchResultsCompletedEventArgs)("GetSearchResultsCompleted")
        ' Worked numbers: two illustrations match, so NumberOfResults is 2. Offset 1 skips the
        ' first one, and MaximumResult 2 leaves room for the one that is left, so MediaList holds
        ' 1.
        Dim request As New SearchRequest() With {.ResultsOrderCriteria = SearchResultsOrder.DownloadNumbers, .MaximumResult = 2, .Offset = 1,
                                                 .Filters = New SearchFilters() With {.ContentType = SearchResultsContentType.Illustration}}
        _Service.GetSearchResultsAsync(request, Nothing)
        Dim e = search.Wait()
        Assert.Equal(2, e.NumberOfResults)
        Assert.Equal(1, e.MediaList.Count())
        Assert.Equal(2, e.MediaList.Single().MediaTypeId)

        Dim horizontal = Completed(Of GetSearchResultsCompletedEventArgs)("GetSearchResultsCompleted")
        ' The country, orientation and licence filters combine, and only 1001 passes all three.
        _Service.GetSearchResultsAsync(New SearchRequest() With {.CountryId = 33, .Filters = New SearchFilters() With {.Orientation = SearchOrientation.Horizontal, .Licenses = SearchResultsLicense.X}}, Nothing)
        Assert.Equal({1001}, horizontal.Wait().MediaList.Select(Function(m) m.Id).OrderBy(Function(i) i))

        Dim videoAndVector = Completed(Of GetSearchResultsCompletedEventArgs)("GetSearchResultsCompleted")
        ' SearchResultsContentType values combine with Or, so one request asks for both kinds. The
        ' ids are sorted before comparing, so the order of the reply is not checked.
        _Service.GetSearchResultsAsync(New SearchRequest() With {.Filters = New SearchFilters() With {.ContentType = SearchResultsContentType.Video Or SearchResultsContentType.Vector}}, Nothing)
        Assert.Equal({1009, 1010, 1013, 1019}, videoAndVector.Wait().MediaList.Select(Function(m) m.Id).OrderBy(Function(i) i))
        ' Builds the URL without calling the server: the space becomes %20 and the & becomes %26,
        ' so the words cannot split the query string.
        Assert.Contains("search_parameters[words]=cats%20%26%20dogs", Global.EVROVAN.Utilities.RequestUrlHelper.GetSearchResultsUrl(New SearchRequest() With {.Words = "cats & dogs"}, SearchResultsColumns.All))
    End Sub

    <Fact>
    Public Sub MediaDataBulkGalleriesAndComps()
        Dim data = Completed(Of GetMediaDataCompletedEventArgs)("GetMediaDataCompleted")
        _Service.GetMediaDataAsync(1005, Languages.French, SearchThumbnailSize.Size400, Nothing)
        Dim media = data.Wait().Media
        Assert.Equal("Mer agitée", media.Name)
        Assert.Equal({"Mer", "Calme"}, {media.RepresentativeCategory.Name, media.ConceptualCategory.Name})
        Assert.Equal({"Nature", "Mer"}, media.RepresentativeSubCategories.Select(Function(c) c.Name))
        Assert.Equal("Italie", media.Country.Name)
        Assert.Equal(6, media.Licenses.Count())
        Assert.Equal(375.0, media.Licenses.First().Detail.Height)
        ' Only the Date part is compared, so the time of day in CreationDate does not matter.
        Assert.Equal(Date.Today.AddDays(-90), media.CreationDate.Value.Date)

        Dim bulk = Completed(Of GetBulkMediaDataCompletedEventArgs)("GetBulkMediaDataCompleted")
        _Service.GetBulkMediaDataAsync({1001, 1002, 1003}, Languages.EnglishUS, SearchThumbnailSize.Size30, Nothing)
        ' Bulk results come back in the order of the ids asked for.
        Assert.Equal({1001, 1002, 1003}, bulk.Wait().Medias.Select(Function(m) m.Id))

        Dim galleries = Completed(Of GetMediaGalleriesCompletedEventArgs)("GetMediaGalleriesCompleted")
        _Service.GetMediaGalleriesAsync(1002, Languages.EnglishUS, SearchThumbnailSize.Size110, Nothing)
        Assert.Equal({"Animal friends", "Zen"}, galleries.Wait().Galleries.Select(Function(g) g.Name))

        Dim comp = Completed(Of GetMediaCompCompletedEventArgs)("GetMediaCompCompleted")
        _Service.GetMediaCompAsync(1002, Nothing)
        Dim image = comp.Wait().Image
        Assert.Equal({500, 666}, {image.Width, image.Height})
        Dim bytes = Completed(Of GetMediaCompFromMediaUrlCompletedEventArgs)("GetMediaCompFromMediaUrlCompleted")
        _Service.GetMediaCompFromMediaUrlAsync(image.Url, Nothing)
        Assert.Equal(&H89, CInt(bytes.Wait().ImageArray(0)))
        Dim bad = Completed(Of GetMediaCompFromMediaUrlCompletedEventArgs)("GetMediaCompFromMediaUrlCompleted")
        ' Swapping 1002 for 77 in the URL points at a media the server does not know, which gives
        ' the same code 101 that GetMediaData gives for 77.
        _Service.GetMediaCompFromMediaUrlAsync(image.Url.Replace("1002", "77"), Nothing)
        Assert.Equal("101", bad.Wait().Error.Code)

        Dim unknown = Completed(Of GetMediaDataCompletedEventArgs)("GetMediaDataCompleted")
        _Service.GetMediaDataAsync(77, Languages.French, SearchThumbnailSize.Size110, Nothing)
        Dim e = unknown.Wait()
        Assert.False(e.Result)
        Assert.Equal({"101", "Invalid Media ID"}, {e.Error.Code, e.Error.Message})

        Dim home = Completed(Of GetHomePageImagesCompletedEventArgs)("GetHomePageImagesCompleted")
        _Service.GetHomePageImagesAsync(Languages.EnglishUS, Nothing)
        Assert.Equal({1, 2, 3}, home.Wait().Images.Select(Function(i) i.Id))
    End Sub

    <Fact>
    Public Sub LoginUserDataAndStats()
        ' A wrong password gives code 4002 on the LoginUserCompleted args.
        Assert.Equal("4002", Login("jdoe", "wrong").Error.Code)
        Dim sessionId = Login().SessionId

        Dim data = Completed(Of GetUserDataCompletedEventArgs)("GetUserDataCompleted")
        _Service.GetUserDataAsync(sessionId, Nothing)
        Dim user = data.Wait().UserData
        Assert.Equal({"John", "Doe", "EUR"}, {user.Name, user.LastName, user.Currency.Simbol})
        Assert.Equal(42.5, user.NumberOfCredits)

        Dim stats = Completed(Of GetUserStatsCompletedEventArgs)("GetUserStatsCompleted")
        _Service.GetUserStatsAsync(sessionId, Nothing)
        Assert.Equal(6, stats.Wait().UserStats.MediaSold)

        Dim badSession = Completed(Of GetUserStatsCompletedEventArgs)("GetUserStatsCompleted")
        _Service.GetUserStatsAsync("no-such-session", Nothing)
        ' An unknown session gives code 021, which is kept as text with its leading zero.
        Assert.Equal({"021", "Invalid Session Token"}, {badSession.Wait().Error.Code, badSession.Wait().Error.Message})
    End Sub

    <Fact>
    Public Sub AdvancedStatsByPeriodAndDates()
        Dim sessionId = Login().SessionId
        Dim byPeriod = Completed(Of GetUserAdvancedStatsCompletedEventArgs)("GetUserAdvancedStatsCompleted")
        _Service.GetUserAdvancedStatsAsync(sessionId, UserStatsType.All, UserStatsTimeRange.Day, UserStatsDatePeriod.ThreeDays, Nothing)
        Dim stats = byPeriod.Wait().UserStats
        ' ThreeDays with a Day range: the viewed-photo values over those days add up to 16.
        Assert.Equal(16.0, stats.MemberViewedPhotos.Details.Sum(Function(d) d.Value))
        ' Only one earned-credits entry falls in the period, and it is dated two days before
        ' today.
        Assert.Equal(Date.Today.AddDays(-2), CType(stats.MemberEarnedCredits.Details.Single(), UserAdvancedStatsDayDetail).Date.Value)

        Dim byDates = Completed(Of GetUserAdvancedStatsCompletedEventArgs)("GetUserAdvancedStatsCompleted")
        ' A Week range from 200 to 5 days ago gives two weekly entries, summing to 6.
        _Service.GetUserAdvancedStatsAsync(sessionId, UserStatsType.MemberDownloadedPhotos, UserStatsTimeRange.Week, Date.Today.AddDays(-200), Date.Today.AddDays(-5), Nothing)
        ' The cast to UserAdvancedStatsWeekDetail holds because a Week range was asked for.
        Dim weeks = byDates.Wait().UserStats.MemberDownloadedPhotos.Details.Cast(Of UserAdvancedStatsWeekDetail)().ToList()
        Assert.Equal(6.0, weeks.Sum(Function(w) w.Value))
        Assert.Equal(2, weeks.Count)
    End Sub

    <Fact>
    Public Sub UserGalleriesChangeAndKeepTheirOrder()
        Dim sessionId = Login().SessionId
        ' Each call of names makes a new request, so it shows the galleries as they stand at that
        ' moment.
        Dim names = Function() As IEnumerable(Of String)
                        Dim galleries = Completed(Of GetUserGalleriesCompletedEventArgs)("GetUserGalleriesCompleted")
                        _Service.GetUserGalleriesAsync(sessionId, Nothing)
                        Return galleries.Wait().Galleries.Select(Function(g) g.Name)
                    End Function
        Assert.DoesNotContain("Sea & sun", names())
        Dim created = Completed(Of CreateUserGalleryCompletedEventArgs)("CreateUserGalleryCompleted")
        _Service.CreateUserGalleryAsync(sessionId, "Sea & sun", Nothing)
        Dim galleryId = created.Wait().GalleryId
        Assert.Contains("Sea & sun", names())
        ' Each pass hooks its own Completion before its call and waits for it before the next add.
        For Each mediaId In {1003, 1004, 1005}
            Dim added = Completed(Of AddToUserGalleryCompletedEventArgs)("AddToUserGalleryCompleted")
            _Service.AddToUserGalleryAsync(sessionId, mediaId, galleryId, Nothing)
            Assert.True(added.Wait().Result)
        Next
        ' Worked order: after the adds the gallery holds 1003, 1004, 1005. Moving 1005 up gives
        ' 1003, 1005, 1004. Moving 1003 down gives 1005, 1003, 1004. Moving 1004 to the top gives
        ' 1004, 1005, 1003. Removing 1003 leaves 1004, 1005, as checked below.
        Dim up = Completed(Of MoveUpMediaInUserGalleryCompletedEventArgs)("MoveUpMediaInUserGalleryCompleted")
        _Service.MoveUpMediaInUserGalleryAsync(sessionId, 1005, galleryId, Nothing)
        Assert.True(up.Wait().Result)
        Dim down = Completed(Of MoveDownMediaInUserGalleryCompletedEventArgs)("MoveDownMediaInUserGalleryCompleted")
        _Service.MoveDownMediaInUserGalleryAsync(sessionId, 1003, galleryId, Nothing)
        Assert.True(down.Wait().Result)
        Dim top = Completed(Of MoveMediaToTopInUserGalleryCompletedEventArgs)("MoveMediaToTopInUserGalleryCompleted")
        _Service.MoveMediaToTopInUserGalleryAsync(sessionId, 1004, galleryId, Nothing)
        Assert.True(top.Wait().Result)
        Dim removed = Completed(Of RemoveFromUserGalleryCompletedEventArgs)("RemoveFromUserGalleryCompleted")
        _Service.RemoveFromUserGalleryAsync(sessionId, 1003, galleryId, Nothing)
        Assert.True(removed.Wait().Result)

        Dim medias = Completed(Of GetUserGalleryMediasCompletedEventArgs)("GetUserGalleryMediasCompleted")
        _Service.GetUserGalleryMediasAsync(sessionId, galleryId, Nothing)
        Dim e = medias.Wait()
        Assert.Equal({1004, 1005}, e.MediaList.Select(Function(m) m.Id))
        Assert.Equal(2, e.NumberOfResults)

        Dim deleted = Completed(Of DeleteUserGalleryCompletedEventArgs)("DeleteUserGalleryCompleted")
        _Service.DeleteUserGalleryAsync(sessionId, galleryId, Nothing)
        Assert.True(deleted.Wait().Result)
        ' Once the new gallery is deleted, the first two galleries are the ones that existed
        ' before it.
        Assert.Equal({"Favourites", "To buy"}, names().Take(2))
        Assert.DoesNotContain("Sea & sun", names())

        Dim gone = Completed(Of AddToUserGalleryCompletedEventArgs)("AddToUserGalleryCompleted")
        ' galleryId still holds the deleted id, so adding to it now fails with 2401.
        _Service.AddToUserGalleryAsync(sessionId, 1001, galleryId, Nothing)
        Assert.Equal("2401", gone.Wait().Error.Code)
    End Sub

    <Fact>
    Public Sub RepeatedCallsAreAnsweredFromTheCallersCache()
        ' This test uses its own CountingCache and service, so Hits counts only the calls made
        ' here.
        Dim cache As New CountingCache()
        Dim service As New PartnerService(StandInServer.ApiKey, cache)
        For attempt = 1 To 2
            Dim done As New Completion(Of GetMediaDataCompletedEventArgs)
            ' The handler is added before each call and removed after it, so the second event
            ' reaches only the second Completion.
            AddHandler service.GetMediaDataCompleted, AddressOf done.Handler
            service.GetMediaDataAsync(1001, Languages.EnglishUS, SearchThumbnailSize.Size110, Nothing)
            Assert.Equal("Happy dog on the beach", done.Wait().Media.Name)
            RemoveHandler service.GetMediaDataCompleted, AddressOf done.Handler
        Next
        ' Two identical requests give one hit: the first fills the cache and the second is
        ' answered from it.
        Assert.Equal(1, cache.Hits)
    End Sub
End Class

''' <summary>The parser rules the REST replies rest on.</summary>
Public Class JsonParserTests
    <Fact>
    Public Sub ArraysKeepEveryElementAndNestingIsKept()
        Dim parser As New JsonParser()
        ' Three objects go in and three ids come out in order, each id read back as a string.
        Assert.Equal({"1", "2", "3"}, parser.ParseIntoArrayObjects("[{""id"":1},{""id"":2},{""id"":3}]").Select(Function(o) o("id")))
        ' The comma and the colon inside string values must not be taken as separators.
        Dim obj = parser.ParseIntoSingleObject("{""a"":[{""n"":""x,y""},{""n"":""z""}],""b"":{""c"":""d:e""}}")
        ' An array value comes back as IEnumerable(Of JsonObject) and a nested object as
        ' JsonObject, so both are cast before indexing.
        Assert.Equal({"x,y", "z"}, CType(obj("a"), IEnumerable(Of EVROVAN.Json.JsonObject)).Select(Function(o) o("n")))
        Assert.Equal("d:e", CType(obj("b"), EVROVAN.Json.JsonObject)("c"))
    End Sub

    <Fact>
    Public Sub SpacesEscapesAndNestedObjectsInArrayElementsAreRead()
        ' One input combines spaces after colons and commas, a line feed, escaped quotes, and an
        ' object nested inside an array element.
        Dim obj = New JsonParser().ParseIntoSingleObject("{ ""a"": { ""b"": ""c"" }," & vbLf & " ""list"": [ {""id"": 1, ""cat"": {""id"": 2}} ], ""s"": ""say \""hi\"", ok"" }")
        Assert.Equal("c", CType(obj("a"), EVROVAN.Json.JsonObject)("b"))
        Dim element = CType(obj("list"), IEnumerable(Of EVROVAN.Json.JsonObject)).Single()
        Assert.Equal("1", element("id"))
        Assert.Equal("2", CType(element("cat"), EVROVAN.Json.JsonObject)("id"))
        ' The escaped quotes come back unescaped, and the comma after them stays part of the
        ' value.
        Assert.Equal("say ""hi"", ok", obj("s"))
    End Sub
End Class
