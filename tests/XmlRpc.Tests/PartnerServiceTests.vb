Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Implementations
Imports EVROVAN.Services.Implementations.XmlRpc
Imports Xunit

''' <summary>Each job of the XML-RPC PartnerService against the stand-in server.</summary>
<Collection("server")>
Public Class PartnerServiceTests
    ''' <summary>
    ''' xUnit builds a new instance of this class for every test, so each test gets its own
    ''' PartnerService with the valid key. The field is initialised only after the "server"
    ''' collection fixture has started and pointed the service addresses at its port.
    ''' </summary>
    Private ReadOnly _Service As New PartnerService(StandInServer.ApiKey)

    ''' <summary>
    ''' Runs the call and requires it to throw exactly a TelrolinException; any other outcome fails
    ''' the test. The fault code is returned as a string, so server faults are compared as "11",
    ''' "101" and so on.
    ''' </summary>
    Private Shared Function Fault(ByVal call_ As Action) As String
        Return Assert.Throws(Of TelrolinException)(call_).Code
    End Function

    ''' <summary>
    ''' A wrong key shows both error paths. The synchronous call throws with code "11". The
    ''' asynchronous form throws nothing and instead reports Result False, the fault code, the
    ''' message and the caller's user state in its Completed event arguments.
    ''' </summary>
    <Fact>
    Public Sub TestChecksTheKey()
        Assert.True(_Service.Test())
        ' Call is needed in VB to invoke a method directly on a New expression used as a
        ' statement.
        Assert.Equal("11", Fault(Sub() Call New PartnerService("WRONG-KEY").Test()))

        Dim badKey As New PartnerService("WRONG-KEY")
        Dim done As New Completion(Of TestCompletedEventArgs)
        ' The handler is attached before the call starts, so the event cannot be raised before
        ' anyone listens. Wait then blocks for up to 15 seconds.
        AddHandler badKey.TestCompleted, AddressOf done.Handler
        badKey.TestAsync("state")
        Dim e = done.Wait()
        Assert.False(e.Result)
        Assert.Equal("11", e.Error.Code)
        Assert.Contains("Invalid API Key", e.Error.Message)
        Assert.Equal("state", e.UserState)
    End Sub

    ''' <summary>
    ''' Languages are sorted before comparing because only their set is checked, not the order the
    ''' server returns them in.
    ''' </summary>
    <Fact>
    Public Sub GetDataCountsMediaAndLanguages()
        Dim data = _Service.GetData()
        Assert.Equal(20, data.NumberOfMedia)
        Assert.Equal({"English", "Français"}, data.Languages.Select(Function(l) l.Name).OrderBy(Function(n) n))

        Dim done As New Completion(Of GetDataCompletedEventArgs)
        AddHandler _Service.GetDataCompleted, AddressOf done.Handler
        _Service.GetDataAsync(Nothing)
        Assert.Equal(20, done.Wait().TelrolinData.NumberOfMedia)
    End Sub

    ''' <summary>
    ''' Root categories are compared as a sorted set, but the children of parent 1 are asserted in
    ''' the exact order Dogs, Cats, Birds.
    ''' </summary>
    <Fact>
    Public Sub CategoriesComeFromTheTreeInTheLanguage()
        Dim roots = _Service.GetRepresentativeCategories(Languages.EnglishUS).ToList()
        Assert.Equal({"Animals", "Cities", "Nature", "People"}, roots.Select(Function(c) c.Name).OrderBy(Function(n) n))
        Assert.Equal(3, roots.Single(Function(c) c.Name = "Animals").NumberOfSubCategory)
        Assert.Equal({"Dogs", "Cats", "Birds"}, _Service.GetRepresentativeCategories(Languages.EnglishUS, 1).Select(Function(c) c.Name))

        Dim done As New Completion(Of GetConceptualCategoriesCompletedEventArgs)
        AddHandler _Service.GetConceptualCategoriesCompleted, AddressOf done.Handler
        _Service.GetConceptualCategoriesAsync(Languages.French, 102, Nothing)
        Assert.Equal({"Voyage"}, done.Wait().Categories.Select(Function(c) c.Name))

        ' A lone 0 is rejected with an ArgumentException rather than a TelrolinException. An
        ' unknown conceptual id 9, by contrast, comes back as server fault "2001".
        Assert.Throws(Of ArgumentException)(Sub() _Service.GetRepresentativeCategories(0))
        Assert.Equal("2001", Fault(Sub() _Service.GetConceptualCategories(9)))
    End Sub

    ''' <summary>
    ''' The expected tags are listed in exact order, so these checks pin down the popularity order
    ''' for each language and TagType.
    ''' </summary>
    <Fact>
    Public Sub TagsOfEachTypeByPopularity()
        Assert.Equal({"dog", "cat", "sea", "mountain", "party"}, _Service.GetTags(Languages.EnglishUS, TagType.Used).Select(Function(t) t.Name))

        Dim done As New Completion(Of GetTagsCompletedEventArgs)
        AddHandler _Service.GetTagsCompleted, AddressOf done.Handler
        _Service.GetTagsAsync(Languages.French, TagType.Searched, Nothing)
        Assert.Equal({"plage", "paris", "coucher de soleil"}, done.Wait().Tags.Select(Function(t) t.Name))
    End Sub

    ''' <summary>
    ''' Five galleries come back. The one with id g-calm is a Folder with five images, and its
    ''' thumbnail URL ends with the _110 file name.
    ''' </summary>
    <Fact>
    Public Sub GalleriesColorsAndCountries()
        Dim galleries = _Service.GetGalleries(Languages.EnglishUS).ToList()
        Assert.Equal(5, galleries.Count)
        Dim zen = galleries.Single(Function(g) g.Id = "g-calm")
        Assert.Equal(5, zen.NumberOfImages)
        Assert.Equal(GalleryType.Folder, zen.Type)
        Assert.EndsWith("/thumbs/1002_110.png", zen.Thumbnail.Url)

        Assert.Equal({"red", "green", "blue", "white"}, _Service.GetColors().Select(Function(c) c.Name))
        Dim done As New Completion(Of GetColorsCompletedEventArgs)
        AddHandler _Service.GetColorsCompleted, AddressOf done.Handler
        ' With an argument of 1, the async call returns only dark red and pink, not the four
        ' colours of the call without one.
        _Service.GetColorsAsync(1, Nothing)
        Assert.Equal({"dark red", "pink"}, done.Wait().Colors.Select(Function(c) c.Name))

        Assert.Contains("Allemagne", _Service.GetCountries(Languages.French).Select(Function(c) c.Name))
        ' Completion.On hooks the handler by reflection from the event's name, so the string must
        ' match a Completed event of the service exactly. As with AddHandler, it is attached
        ' before the async call starts.
        Dim countries = Completion(Of GetCountriesCompletedEventArgs).On(_Service, "GetCountriesCompleted")
        _Service.GetCountriesAsync(Languages.EnglishUS, Nothing)
        Assert.Contains("Germany", countries.Wait().Countries.Select(Function(c) c.Name))
        Dim frenchGalleries = Completion(Of GetGalleriesCompletedEventArgs).On(_Service, "GetGalleriesCompleted")
        _Service.GetGalleriesAsync(Languages.French, Nothing)
        Assert.Contains("Voyages", frenchGalleries.Wait().Galleries.Select(Function(g) g.Name))
    End Sub

    ''' <summary>
    ''' With Creation order the three cat results come back as 1002, 1019, 1009. With Offset 1 and
    ''' MaximumResult 1 the page shrinks to the second of them, 1019, yet total stays 3 because it
    ''' counts every match, not just the page.
    ''' </summary>
    <Fact>
    Public Sub SearchFiltersOrdersAndPages()
        Dim total As Integer
        Dim request As New SearchRequest() With {.Words = "cat", .ResultsOrderCriteria = SearchResultsOrder.Creation}
        Assert.Equal({1002, 1019, 1009}, _Service.GetSearchResults(request, total).Select(Function(m) m.Id))
        Assert.Equal(3, total)

        request.Offset = 1
        request.MaximumResult = 1
        Assert.Equal({1019}, _Service.GetSearchResults(request, total).Select(Function(m) m.Id))
        Assert.Equal(3, total)

        ' Every result must have MediaTypeId 1 and a thumbnail taller than it is wide, which
        ' checks the Photo and Vertical filters together.
        Dim vertical As New SearchRequest() With {.Filters = New SearchFilters() With {.Orientation = SearchOrientation.Vertical, .ContentType = SearchResultsContentType.Photo}}
        Dim media = _Service.GetSearchResults(vertical, total, SearchResultsColumns.All).ToList()
        Assert.Equal(3, total)
        Assert.All(media, Sub(m) Assert.True(m.MediaTypeId = 1 AndAlso m.Thumbnail.Height > m.Thumbnail.Width))

        ' ContentType is a flag value, so Or asks for both kinds at once. The ids are sorted
        ' because this request sets no order criterion.
        Dim videoAndVector As New SearchRequest() With {.Filters = New SearchFilters() With {.ContentType = SearchResultsContentType.Video Or SearchResultsContentType.Vector}}
        Assert.Equal({1009, 1010, 1013, 1019}, _Service.GetSearchResults(videoAndVector, total).Select(Function(m) m.Id).OrderBy(Function(i) i))

        ' Category and age filters combine: category 1 limited to the last month leaves 1001,
        ' 1002, 1003 and 1019.
        Dim recent As New SearchRequest() With {.RepresentativeCategoryId = 1, .Filters = New SearchFilters() With {.Age = SearchResultsAge.OneMonth}}
        Assert.Equal({1001, 1002, 1003, 1019}, _Service.GetSearchResults(recent, total).Select(Function(m) m.Id).OrderBy(Function(i) i))

        Dim done As New Completion(Of GetSearchResultsCompletedEventArgs)
        AddHandler _Service.GetSearchResultsCompleted, AddressOf done.Handler
        ' The async form reports the total beside the list. Both are 3 here, so the returned page
        ' held every pink match.
        _Service.GetSearchResultsAsync(New SearchRequest() With {.ColorName = "pink"}, Nothing)
        Dim e = done.Wait()
        Assert.Equal(3, e.NumberOfResults)
        Assert.Equal(3, e.MediaList.Count())
    End Sub

    ''' <summary>
    ''' The name, keywords and category names come back in French, and the thumbnail URL carries the
    ''' requested 400 size. The creation date is checked against the day the test runs, three days
    ''' back.
    ''' </summary>
    <Fact>
    Public Sub MediaDataInTheLanguageAndSize()
        Dim media = _Service.GetMediaData(1001, Languages.French, SearchThumbnailSize.Size400)
        Assert.Equal("Chien heureux sur la plage", media.Name)
        Assert.Equal("anna", media.Creator.Name)
        Assert.EndsWith("/thumbs/1001_400.png", media.Thumbnail.Url)
        Assert.Equal({"chien", "plage", "heureux"}, media.Keywords)
        Assert.Equal("Chiens", media.RepresentativeCategory.Name)
        Assert.Equal({"Animaux", "Chiens"}, media.RepresentativeSubCategories.Select(Function(c) c.Name))
        Assert.Equal(300, media.Licenses.Single(Function(l) l.Name = "XL").Detail.Dpi)
        Assert.Equal(Date.Today.AddDays(-3), media.CreationDate.Value.Date)
        ' An unknown media id fails with fault "101".
        Assert.Equal("101", Fault(Sub() _Service.GetMediaData(99, Languages.French, SearchThumbnailSize.Size30)))

        Dim done As New Completion(Of GetMediaDataCompletedEventArgs)
        AddHandler _Service.GetMediaDataCompleted, AddressOf done.Handler
        _Service.GetMediaDataAsync(1002, Languages.EnglishUS, SearchThumbnailSize.Size30, Nothing)
        Assert.EndsWith("/thumbs/1002_30.png", done.Wait().Media.Thumbnail.Url)
    End Sub

    ''' <summary>
    ''' Media 1001 and 1002 share Animal friends but differ in their second gallery, so each gallery
    ''' list is tied to its own media.
    ''' </summary>
    <Fact>
    Public Sub MediaGalleriesAndComps()
        Assert.Equal({"Animal friends", "Summer"}, _Service.GetMediaGalleries(1001, Languages.EnglishUS, SearchThumbnailSize.Size110).Select(Function(g) g.Name))

        Dim mediaGalleries = Completion(Of GetMediaGalleriesCompletedEventArgs).On(_Service, "GetMediaGalleriesCompleted")
        _Service.GetMediaGalleriesAsync(1002, Languages.EnglishUS, SearchThumbnailSize.Size110, Nothing)
        Assert.Equal({"Animal friends", "Zen"}, mediaGalleries.Wait().Galleries.Select(Function(g) g.Name))

        ' The synchronous and asynchronous comp calls must give the same URL, and the comp must
        ' measure 500 by 166 pixels.
        Dim comp = _Service.GetMediaComp(1003)
        Dim compAsync = Completion(Of GetMediaCompCompletedEventArgs).On(_Service, "GetMediaCompCompleted")
        _Service.GetMediaCompAsync(1003, Nothing)
        Assert.Equal(comp.Url, compAsync.Wait().Image.Url)
        Assert.EndsWith("/comps/1003.png", comp.Url)
        Assert.Equal({500, 166}, {comp.Width, comp.Height})
        ' The comp is downloaded as raw bytes and only its first four are checked. They are
        ' converted to Integer so both sides of Assert.Equal are integer sequences.
        Assert.Equal({&H89, &H50, &H4E, &H47}, _Service.GetMediaCompFromMediaUrl(comp.Url).Take(4).Select(Function(b) CInt(b)))
        ' Swapping 1003 for 99 in the URL makes the download fail with "101", so the media id is
        ' taken from the URL itself. The async form below reports the same fault, with the exact
        ' message Invalid Media ID and Result False.
        Assert.Equal("101", Fault(Sub() _Service.GetMediaCompFromMediaUrl(comp.Url.Replace("1003", "99"))))

        Dim done As New Completion(Of GetMediaCompFromMediaUrlCompletedEventArgs)
        AddHandler _Service.GetMediaCompFromMediaUrlCompleted, AddressOf done.Handler
        _Service.GetMediaCompFromMediaUrlAsync(comp.Url.Replace("1003", "99"), Nothing)
        Dim e = done.Wait()
        Assert.False(e.Result)
        Assert.Equal("101", e.Error.Code)
        Assert.Equal("Invalid Media ID", e.Error.Message)
    End Sub

    ''' <summary>
    ''' A wrong password fails with "4002". After LogoutUser returns True, the same session id fails
    ''' with "21", so a logged-out session cannot be reused.
    ''' </summary>
    <Fact>
    Public Sub LoginUserDataStatsAndLogout()
        Assert.Equal("4002", Fault(Sub() _Service.LoginUser("jdoe", "wrong")))
        Dim sessionId = _Service.LoginUser("jdoe", "secret")
        Dim user = _Service.GetUserData(sessionId)
        Assert.Equal(7001, user.Id)
        Assert.Equal(42.5, user.NumberOfCredits)
        Assert.Equal("EUR", user.Currency.Id)
        Dim stats = _Service.GetUserStats(sessionId)
        ' Packing the four counters into arrays checks them in one assertion, in the order
        ' uploaded, accepted, purchased, sold.
        Assert.Equal({5, 3, 4, 6}, {stats.MediaUploaded, stats.MediaAccepted, stats.MediaPurchased, stats.MediaSold})

        Assert.True(_Service.LogoutUser(sessionId))
        Assert.Equal("21", Fault(Sub() _Service.GetUserStats(sessionId)))

        Dim done As New Completion(Of LoginUserCompletedEventArgs)
        AddHandler _Service.LoginUserCompleted, AddressOf done.Handler
        _Service.LoginUserAsync("msmith", "p4ss", Nothing)
        ' A Session counts as logged once it holds a session id. The bare Session checked at the
        ' end has none and reports False.
        Dim session As New Session() With {.SessionId = done.Wait().SessionId}
        Assert.True(session.IsLogged())
        Dim data = Completion(Of GetUserDataCompletedEventArgs).On(_Service, "GetUserDataCompleted")
        _Service.GetUserDataAsync(session.SessionId, Nothing)
        Assert.Equal(7002, data.Wait().UserData.Id)
        Dim userStats = Completion(Of GetUserStatsCompletedEventArgs).On(_Service, "GetUserStatsCompleted")
        _Service.GetUserStatsAsync(session.SessionId, Nothing)
        Assert.Equal(88, userStats.Wait().UserStats.RankingRelative)
        Dim logout = Completion(Of LogoutUserCompletedEventArgs).On(_Service, "LogoutUserCompleted")
        _Service.LogoutUserAsync(session.SessionId, Nothing)
        Assert.True(logout.Wait().Result)
        Assert.False(New Session().IsLogged())
    End Sub

    ''' <summary>
    ''' ToDictionary would throw on a repeated date, so each day of the week appears at most once.
    ''' Views exist for three days, 5 today and 8 yesterday, and the download detail six days back
    ''' is found with Single.
    ''' </summary>
    <Fact>
    Public Sub AdvancedStatsAreSummedPerRange()
        Dim sessionId = _Service.LoginUser("jdoe", "secret")
        Dim week = _Service.GetUserAdvancedStats(sessionId, UserStatsType.All, UserStatsTimeRange.Day, UserStatsDatePeriod.OneWeek)
        Dim views = week.MemberViewedPhotos.Details.Cast(Of UserAdvancedStatsDayDetail)().ToDictionary(Function(d) d.Date.Value, Function(d) d.Value)
        Assert.Equal(5.0, views(Date.Today))
        Assert.Equal(8.0, views(Date.Today.AddDays(-1)))
        Assert.Equal(3, views.Count)
        Assert.Equal(2.0, week.MemberDownloadedPhotos.Details.Single(Function(d) CType(d, UserAdvancedStatsDayDetail).Date = Date.Today.AddDays(-6)).Value)

        ' Only the requested statistic type is filled, so MemberViewedPhotos is Nothing. The
        ' yearly details over the last three years add up to 17 earned credits.
        Dim years = _Service.GetUserAdvancedStats(sessionId, UserStatsType.MemberEarnedCredits, UserStatsTimeRange.Year, Date.Today.AddYears(-3), Date.Today)
        Assert.Null(years.MemberViewedPhotos)
        Assert.Equal(17.0, years.MemberEarnedCredits.Details.Sum(Function(d) d.Value))

        Dim done As New Completion(Of GetUserAdvancedStatsCompletedEventArgs)
        AddHandler _Service.GetUserAdvancedStatsCompleted, AddressOf done.Handler
        ' The monthly bought-photo details over the whole period add up to 3.
        _Service.GetUserAdvancedStatsAsync(sessionId, UserStatsType.MemberBoughtPhotos, UserStatsTimeRange.Month, UserStatsDatePeriod.All, Nothing)
        Assert.Equal(3.0, done.Wait().UserStats.MemberBoughtPhotos.Details.Sum(Function(d) d.Value))
    End Sub

    ''' <summary>
    ''' Order trace: after adding, the gallery is [1003, 1004, 1005]. Moving 1005 up gives [1003,
    ''' 1005, 1004], moving 1003 down gives [1005, 1003, 1004], and moving 1004 to the top gives
    ''' [1004, 1005, 1003]. Removing 1003 leaves [1004, 1005], which the count and the gallery's
    ''' NumberOfImages both confirm.
    ''' </summary>
    <Fact>
    Public Sub UserGalleriesChangeAndKeepTheirOrder()
        Dim sessionId = _Service.LoginUser("jdoe", "secret")
        Dim galleryId = _Service.CreateUserGallery(sessionId, "Tests")
        For Each mediaId In {1003, 1004, 1005}
            Assert.True(_Service.AddToUserGallery(sessionId, mediaId, galleryId))
        Next
        Assert.True(_Service.MoveUpMediaInUserGallery(sessionId, 1005, galleryId))
        Assert.True(_Service.MoveDownMediaInUserGallery(sessionId, 1003, galleryId))
        Assert.True(_Service.MoveMediaToTopInUserGallery(sessionId, 1004, galleryId))
        Assert.True(_Service.RemoveFromUserGallery(sessionId, 1003, galleryId))
        Dim count As Integer
        Assert.Equal({1004, 1005}, _Service.GetUserGalleryMedias(sessionId, galleryId, count).Select(Function(m) m.Id))
        Assert.Equal(2, count)
        Assert.Equal(2, _Service.GetUserGalleries(sessionId).Single(Function(g) g.Id = galleryId).NumberOfImages)

        Dim done As New Completion(Of GetUserGalleryMediasCompletedEventArgs)
        AddHandler _Service.GetUserGalleryMediasCompleted, AddressOf done.Handler
        ' This page holds only 1005, the second item, while NumberOfResults still counts both
        ' media of the gallery. Its thumbnail follows the requested 400 size.
        _Service.GetUserGalleryMediasAsync(sessionId, galleryId, Nothing, 2, 1, SearchThumbnailSize.Size400)
        Dim e = done.Wait()
        Assert.Equal(2, e.NumberOfResults)
        Assert.EndsWith("/thumbs/1005_400.png", e.MediaList.Single().Thumbnail.Url)

        ' Once deleted, the gallery is no longer listed, and adding to it fails with fault "2401".
        Assert.True(_Service.DeleteUserGallery(sessionId, galleryId))
        Assert.DoesNotContain(galleryId, _Service.GetUserGalleries(sessionId).Select(Function(g) g.Id))
        Assert.Equal("2401", Fault(Sub() _Service.AddToUserGallery(sessionId, 1001, galleryId)))
    End Sub

    ''' <summary>
    ''' Order trace: [1006, 1007] after adding. Moving 1007 up gives [1007, 1006], moving it down
    ''' restores [1006, 1007], and moving it to the top gives [1007, 1006] again.
    ''' </summary>
    <Fact>
    Public Sub UserGalleriesChangeThroughTheAsyncForms()
        Dim sessionId = _Service.LoginUser("jdoe", "secret")
        Dim created = Completion(Of CreateUserGalleryCompletedEventArgs).On(_Service, "CreateUserGalleryCompleted")
        _Service.CreateUserGalleryAsync(sessionId, "Async", Nothing)
        Dim galleryId = created.Wait().GalleryId
        For Each mediaId In {1006, 1007}
            ' A new Completion is needed for each call because its event stays set after the first
            ' Completed event, so a reused one would return at once with stale arguments. Earlier
            ' handlers stay attached and simply receive later events too.
            Dim added = Completion(Of AddToUserGalleryCompletedEventArgs).On(_Service, "AddToUserGalleryCompleted")
            _Service.AddToUserGalleryAsync(sessionId, mediaId, galleryId, Nothing)
            Assert.True(added.Wait().Result)
        Next
        Dim up = Completion(Of MoveUpMediaInUserGalleryCompletedEventArgs).On(_Service, "MoveUpMediaInUserGalleryCompleted")
        _Service.MoveUpMediaInUserGalleryAsync(sessionId, 1007, galleryId, Nothing)
        Assert.True(up.Wait().Result)
        Dim down = Completion(Of MoveDownMediaInUserGalleryCompletedEventArgs).On(_Service, "MoveDownMediaInUserGalleryCompleted")
        _Service.MoveDownMediaInUserGalleryAsync(sessionId, 1007, galleryId, Nothing)
        Assert.True(down.Wait().Result)
        Dim top = Completion(Of MoveMediaToTopInUserGalleryCompletedEventArgs).On(_Service, "MoveMediaToTopInUserGalleryCompleted")
        _Service.MoveMediaToTopInUserGalleryAsync(sessionId, 1007, galleryId, Nothing)
        Assert.True(top.Wait().Result)
        Dim count As Integer
        Assert.Equal({1007, 1006}, _Service.GetUserGalleryMedias(sessionId, galleryId, count).Select(Function(m) m.Id))

        Dim removed = Completion(Of RemoveFromUserGalleryCompletedEventArgs).On(_Service, "RemoveFromUserGalleryCompleted")
        _Service.RemoveFromUserGalleryAsync(sessionId, 1006, galleryId, Nothing)
        Assert.True(removed.Wait().Result)
        Dim galleries = Completion(Of GetUserGalleriesCompletedEventArgs).On(_Service, "GetUserGalleriesCompleted")
        _Service.GetUserGalleriesAsync(sessionId, Nothing)
        Assert.Equal(1, galleries.Wait().Galleries.Single(Function(g) g.Id = galleryId).NumberOfImages)
        Dim deleted = Completion(Of DeleteUserGalleryCompletedEventArgs).On(_Service, "DeleteUserGalleryCompleted")
        _Service.DeleteUserGalleryAsync(sessionId, galleryId, Nothing)
        Assert.True(deleted.Wait().Result)
        ' Deleting the same gallery a second time is reported through the event's Error with
        ' "2401" rather than thrown.
        Dim gone = Completion(Of DeleteUserGalleryCompletedEventArgs).On(_Service, "DeleteUserGalleryCompleted")
        _Service.DeleteUserGalleryAsync(sessionId, galleryId, Nothing)
        Assert.Equal("2401", gone.Wait().Error.Code)
    End Sub

    ''' <summary>
    ''' XmlRpcUrl is swapped only while the service is constructed, and the test expects this
    ''' instance to keep failing afterwards, so the service takes the address when it is built. The
    ''' restored setting keeps the other tests, which share the server, on the right address.
    ''' </summary>
    <Fact>
    Public Sub ANetworkFailureIsReportedThroughTheCompletedEvents()
        Dim url = Global.EVROVAN.My.MySettings.Default.XmlRpcUrl
        Global.EVROVAN.My.MySettings.Default("XmlRpcUrl") = "http://127.0.0.1:1/Xmlrpc/rpc"
        Dim unreachable As PartnerService
        Try
            unreachable = New PartnerService(StandInServer.ApiKey)
        Finally
            ' Restoring in Finally keeps the setting right even if the constructor throws.
            Global.EVROVAN.My.MySettings.Default("XmlRpcUrl") = url
        End Try
        ' All four calls are started before any result is awaited, and each Completion is hooked
        ' before its call.
        Dim data = Completion(Of GetDataCompletedEventArgs).On(unreachable, "GetDataCompleted")
        unreachable.GetDataAsync(Nothing)
        Dim user = Completion(Of GetUserDataCompletedEventArgs).On(unreachable, "GetUserDataCompleted")
        unreachable.GetUserDataAsync("session", Nothing)
        Dim down = Completion(Of MoveDownMediaInUserGalleryCompletedEventArgs).On(unreachable, "MoveDownMediaInUserGalleryCompleted")
        unreachable.MoveDownMediaInUserGalleryAsync("session", 1001, "", Nothing)
        Dim top = Completion(Of MoveMediaToTopInUserGalleryCompletedEventArgs).On(unreachable, "MoveMediaToTopInUserGalleryCompleted")
        unreachable.MoveMediaToTopInUserGalleryAsync("session", 1001, "", Nothing)
        ' A transport failure is reported like a server fault but with an empty Code, a non-empty
        ' Message and Result False. The shared BaseCompletedEventArgs base lets one loop check all
        ' four event types.
        For Each e As Global.EVROVAN.Services.EventArgs.BaseCompletedEventArgs In {data.Wait(), user.Wait(), down.Wait(), top.Wait()}
            Assert.False(e.Result)
            Assert.Equal("", e.Error.Code)
            Assert.NotEmpty(e.Error.Message)
        Next
    End Sub

    ''' <summary>
    ''' CountingCache counts only answered lookups, not misses. The first GetCountries misses and
    ''' leaves Hits at 0, and the repeat is served from the cache, raising it to 1 with the same
    ''' names.
    ''' </summary>
    <Fact>
    Public Sub RepeatedCallsAreAnsweredFromTheCallersCache()
        Dim cache As New CountingCache()
        Dim service As New PartnerService(StandInServer.ApiKey, cache)
        Dim first = service.GetCountries(Languages.EnglishUS).ToList()
        Assert.Equal(0, cache.Hits)
        Assert.Equal(first.Select(Function(c) c.Name), service.GetCountries(Languages.EnglishUS).Select(Function(c) c.Name))
        Assert.Equal(1, cache.Hits)

        ' Across the login and the two gallery-media calls, exactly one more lookup is answered
        ' from the cache, bringing Hits to 2. The async call, made second with the same session
        ' and gallery, still reports 3 results.
        Dim sessionId = service.LoginUser("jdoe", "secret")
        Dim count As Integer
        service.GetUserGalleryMedias(sessionId, "u7001-1", count)
        Dim done As New Completion(Of GetUserGalleryMediasCompletedEventArgs)
        AddHandler service.GetUserGalleryMediasCompleted, AddressOf done.Handler
        service.GetUserGalleryMediasAsync(sessionId, "u7001-1", Nothing)
        Assert.Equal(3, done.Wait().NumberOfResults)
        Assert.Equal(2, cache.Hits)

        ' The same holds for French categories: a synchronous call followed by the async one adds
        ' exactly one further hit, and the async result still lists four categories.
        Dim categories As New Completion(Of GetRepresentativeCategoriesCompletedEventArgs)
        AddHandler service.GetRepresentativeCategoriesCompleted, AddressOf categories.Handler
        service.GetRepresentativeCategories(Languages.French)
        service.GetRepresentativeCategoriesAsync(Languages.French, Nothing)
        Assert.Equal(4, categories.Wait().Categories.Count())
        Assert.Equal(3, cache.Hits)
    End Sub
End Class
