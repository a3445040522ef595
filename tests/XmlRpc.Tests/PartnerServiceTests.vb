Imports EVROVAN.Entities
Imports EVROVAN.Exceptions
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Implementations
Imports EVROVAN.Services.Implementations.XmlRpc
Imports Xunit

<CollectionDefinition("server")>
Public Class ServerCollection
    Implements ICollectionFixture(Of StandInServer)
End Class

''' <summary>Each job of the XML-RPC PartnerService against the stand-in server.</summary>
<Collection("server")>
Public Class PartnerServiceTests
    Private ReadOnly _Service As New PartnerService(StandInServer.ApiKey)

    Private Shared Function Fault(ByVal call_ As Action) As String
        Return Assert.Throws(Of TelrolinException)(call_).Code
    End Function

    <Fact>
    Public Sub TestChecksTheKey()
        Assert.True(_Service.Test())
        Assert.Equal("11", Fault(Sub() Call New PartnerService("WRONG-KEY").Test()))

        Dim badKey As New PartnerService("WRONG-KEY")
        Dim completion As New Completion(Of TestCompletedEventArgs)
        AddHandler badKey.TestCompleted, AddressOf completion.Handler
        badKey.TestAsync("state")
        Dim e = completion.Wait()
        Assert.False(e.Result)
        Assert.Equal("11", e.Error.Code)
        Assert.Contains("Invalid API Key", e.Error.Message)
        Assert.Equal("state", e.UserState)
    End Sub

    <Fact>
    Public Sub GetDataCountsMediaAndLanguages()
        Dim data = _Service.GetData()
        Assert.Equal(20, data.NumberOfMedia)
        Assert.Equal({"English", "Français"}, data.Languages.Select(Function(l) l.Name).OrderBy(Function(n) n))

        Dim completion As New Completion(Of GetDataCompletedEventArgs)
        AddHandler _Service.GetDataCompleted, AddressOf completion.Handler
        _Service.GetDataAsync(Nothing)
        Assert.Equal(20, completion.Wait().TelrolinData.NumberOfMedia)
    End Sub

    <Fact>
    Public Sub CategoriesComeFromTheTreeInTheLanguage()
        Dim roots = _Service.GetRepresentativeCategories(Languages.EnglishUS).ToList()
        Assert.Equal({"Animals", "Cities", "Nature", "People"}, roots.Select(Function(c) c.Name).OrderBy(Function(n) n))
        Assert.Equal(3, roots.Single(Function(c) c.Name = "Animals").NumberOfSubCategory)
        Assert.Equal({"Dogs", "Cats", "Birds"}, _Service.GetRepresentativeCategories(Languages.EnglishUS, 1).Select(Function(c) c.Name))

        Dim completion As New Completion(Of GetConceptualCategoriesCompletedEventArgs)
        AddHandler _Service.GetConceptualCategoriesCompleted, AddressOf completion.Handler
        _Service.GetConceptualCategoriesAsync(Languages.French, 102, Nothing)
        Assert.Equal({"Voyage"}, completion.Wait().Categories.Select(Function(c) c.Name))

        Assert.Throws(Of ArgumentException)(Sub() _Service.GetRepresentativeCategories(0))
        Assert.Equal("2001", Fault(Sub() _Service.GetConceptualCategories(9)))
    End Sub

    <Fact>
    Public Sub TagsOfEachTypeByPopularity()
        Assert.Equal({"dog", "cat", "sea", "mountain", "party"}, _Service.GetTags(Languages.EnglishUS, TagType.Used).Select(Function(t) t.Name))

        Dim completion As New Completion(Of GetTagsCompletedEventArgs)
        AddHandler _Service.GetTagsCompleted, AddressOf completion.Handler
        _Service.GetTagsAsync(Languages.French, TagType.Searched, Nothing)
        Assert.Equal({"plage", "paris", "coucher de soleil"}, completion.Wait().Tags.Select(Function(t) t.Name))
    End Sub

    <Fact>
    Public Sub GalleriesColorsAndCountries()
        Dim galleries = _Service.GetGalleries(Languages.EnglishUS).ToList()
        Assert.Equal(5, galleries.Count)
        Dim zen = galleries.Single(Function(g) g.Id = "g-calm")
        Assert.Equal(5, zen.NumberOfImages)
        Assert.Equal(GalleryType.Folder, zen.Type)
        Assert.EndsWith("/thumbs/1002_110.png", zen.Thumbnail.Url)

        Assert.Equal({"red", "green", "blue", "white"}, _Service.GetColors().Select(Function(c) c.Name))
        Dim completion As New Completion(Of GetColorsCompletedEventArgs)
        AddHandler _Service.GetColorsCompleted, AddressOf completion.Handler
        _Service.GetColorsAsync(1, Nothing)
        Assert.Equal({"dark red", "pink"}, completion.Wait().Colors.Select(Function(c) c.Name))

        Assert.Contains("Allemagne", _Service.GetCountries(Languages.French).Select(Function(c) c.Name))
    End Sub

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

        Dim vertical As New SearchRequest() With {.Filters = New SearchFilters() With {.Orientation = SearchOrientation.Vertical, .ContentType = SearchResultsContentType.Photo}}
        Dim media = _Service.GetSearchResults(vertical, total, SearchResultsColumns.All).ToList()
        Assert.Equal(3, total)
        Assert.All(media, Sub(m) Assert.True(m.MediaTypeId = 1 AndAlso m.Thumbnail.Height > m.Thumbnail.Width))

        Dim recent As New SearchRequest() With {.RepresentativeCategoryId = 1, .Filters = New SearchFilters() With {.Age = SearchResultsAge.OneMonth}}
        Assert.Equal({1001, 1002, 1003, 1019}, _Service.GetSearchResults(recent, total).Select(Function(m) m.Id).OrderBy(Function(i) i))

        Dim completion As New Completion(Of GetSearchResultsCompletedEventArgs)
        AddHandler _Service.GetSearchResultsCompleted, AddressOf completion.Handler
        _Service.GetSearchResultsAsync(New SearchRequest() With {.ColorName = "pink"}, Nothing)
        Dim e = completion.Wait()
        Assert.Equal(3, e.NumberOfResults)
        Assert.Equal(3, e.MediaList.Count())
    End Sub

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
        Assert.Equal("101", Fault(Sub() _Service.GetMediaData(99, Languages.French, SearchThumbnailSize.Size30)))

        Dim completion As New Completion(Of GetMediaDataCompletedEventArgs)
        AddHandler _Service.GetMediaDataCompleted, AddressOf completion.Handler
        _Service.GetMediaDataAsync(1002, Languages.EnglishUS, SearchThumbnailSize.Size30, Nothing)
        Assert.EndsWith("/thumbs/1002_30.png", completion.Wait().Media.Thumbnail.Url)
    End Sub

    <Fact>
    Public Sub MediaGalleriesAndComps()
        Assert.Equal({"Animal friends", "Summer"}, _Service.GetMediaGalleries(1001, Languages.EnglishUS, SearchThumbnailSize.Size110).Select(Function(g) g.Name))

        Dim comp = _Service.GetMediaComp(1003)
        Assert.EndsWith("/comps/1003.png", comp.Url)
        Assert.Equal({500, 166}, {comp.Width, comp.Height})
        Assert.Equal({&H89, &H50, &H4E, &H47}, _Service.GetMediaCompFromMediaUrl(comp.Url).Take(4).Select(Function(b) CInt(b)))
        Assert.Equal("101", Fault(Sub() _Service.GetMediaCompFromMediaUrl(comp.Url.Replace("1003", "99"))))

        Dim completion As New Completion(Of GetMediaCompFromMediaUrlCompletedEventArgs)
        AddHandler _Service.GetMediaCompFromMediaUrlCompleted, AddressOf completion.Handler
        _Service.GetMediaCompFromMediaUrlAsync(comp.Url.Replace("1003", "99"), Nothing)
        Dim e = completion.Wait()
        Assert.False(e.Result)
        Assert.Equal("101", e.Error.Code)
        Assert.Equal("Invalid Media ID", e.Error.Message)
    End Sub

    <Fact>
    Public Sub LoginUserDataStatsAndLogout()
        Assert.Equal("4002", Fault(Sub() _Service.LoginUser("jdoe", "wrong")))
        Dim sessionId = _Service.LoginUser("jdoe", "secret")
        Dim user = _Service.GetUserData(sessionId)
        Assert.Equal(7001, user.Id)
        Assert.Equal(42.5, user.NumberOfCredits)
        Assert.Equal("EUR", user.Currency.Id)
        Dim stats = _Service.GetUserStats(sessionId)
        Assert.Equal({5, 3, 4, 6}, {stats.MediaUploaded, stats.MediaAccepted, stats.MediaPurchased, stats.MediaSold})

        Assert.True(_Service.LogoutUser(sessionId))
        Assert.Equal("21", Fault(Sub() _Service.GetUserStats(sessionId)))

        Dim completion As New Completion(Of LoginUserCompletedEventArgs)
        AddHandler _Service.LoginUserCompleted, AddressOf completion.Handler
        _Service.LoginUserAsync("msmith", "p4ss", Nothing)
        Dim session As New Session() With {.SessionId = completion.Wait().SessionId}
        Assert.True(session.IsLogged())
        Assert.Equal(7002, _Service.GetUserData(session.SessionId).Id)
        Assert.False(New Session().IsLogged())
    End Sub

    <Fact>
    Public Sub AdvancedStatsAreSummedPerRange()
        Dim sessionId = _Service.LoginUser("jdoe", "secret")
        Dim week = _Service.GetUserAdvancedStats(sessionId, UserStatsType.All, UserStatsTimeRange.Day, UserStatsDatePeriod.OneWeek)
        Dim views = week.MemberViewedPhotos.Details.Cast(Of UserAdvancedStatsDayDetail)().ToDictionary(Function(d) d.Date.Value, Function(d) d.Value)
        Assert.Equal(5.0, views(Date.Today))
        Assert.Equal(8.0, views(Date.Today.AddDays(-1)))
        Assert.Equal(3, views.Count)
        Assert.Equal(2.0, week.MemberDownloadedPhotos.Details.Single(Function(d) CType(d, UserAdvancedStatsDayDetail).Date = Date.Today.AddDays(-6)).Value)

        Dim years = _Service.GetUserAdvancedStats(sessionId, UserStatsType.MemberEarnedCredits, UserStatsTimeRange.Year, Date.Today.AddYears(-3), Date.Today)
        Assert.Null(years.MemberViewedPhotos)
        Assert.Equal(17.0, years.MemberEarnedCredits.Details.Sum(Function(d) d.Value))

        Dim completion As New Completion(Of GetUserAdvancedStatsCompletedEventArgs)
        AddHandler _Service.GetUserAdvancedStatsCompleted, AddressOf completion.Handler
        _Service.GetUserAdvancedStatsAsync(sessionId, UserStatsType.MemberBoughtPhotos, UserStatsTimeRange.Month, UserStatsDatePeriod.All, Nothing)
        Assert.Equal(3.0, completion.Wait().UserStats.MemberBoughtPhotos.Details.Sum(Function(d) d.Value))
    End Sub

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

        Dim completion As New Completion(Of GetUserGalleryMediasCompletedEventArgs)
        AddHandler _Service.GetUserGalleryMediasCompleted, AddressOf completion.Handler
        _Service.GetUserGalleryMediasAsync(sessionId, galleryId, Nothing, 2, 1, SearchThumbnailSize.Size400)
        Dim e = completion.Wait()
        Assert.Equal(2, e.NumberOfResults)
        Assert.EndsWith("/thumbs/1005_400.png", e.MediaList.Single().Thumbnail.Url)

        Assert.True(_Service.DeleteUserGallery(sessionId, galleryId))
        Assert.DoesNotContain(galleryId, _Service.GetUserGalleries(sessionId).Select(Function(g) g.Id))
        Assert.Equal("2401", Fault(Sub() _Service.AddToUserGallery(sessionId, 1001, galleryId)))
    End Sub

    <Fact>
    Public Sub RepeatedCallsAreAnsweredFromTheCallersCache()
        Dim cache As New CountingCache()
        Dim service As New PartnerService(StandInServer.ApiKey, cache)
        Dim first = service.GetCountries(Languages.EnglishUS).ToList()
        Assert.Equal(0, cache.Hits)
        Assert.Equal(first.Select(Function(c) c.Name), service.GetCountries(Languages.EnglishUS).Select(Function(c) c.Name))
        Assert.Equal(1, cache.Hits)

        Dim sessionId = service.LoginUser("jdoe", "secret")
        Dim count As Integer
        service.GetUserGalleryMedias(sessionId, "u7001-1", count)
        Dim completion As New Completion(Of GetUserGalleryMediasCompletedEventArgs)
        AddHandler service.GetUserGalleryMediasCompleted, AddressOf completion.Handler
        service.GetUserGalleryMediasAsync(sessionId, "u7001-1", Nothing)
        Assert.Equal(3, completion.Wait().NumberOfResults)
        Assert.Equal(2, cache.Hits)

        Dim categories As New Completion(Of GetRepresentativeCategoriesCompletedEventArgs)
        AddHandler service.GetRepresentativeCategoriesCompleted, AddressOf categories.Handler
        service.GetRepresentativeCategories(Languages.French)
        service.GetRepresentativeCategoriesAsync(Languages.French, Nothing)
        Assert.Equal(4, categories.Wait().Categories.Count())
        Assert.Equal(3, cache.Hits)
    End Sub
End Class
