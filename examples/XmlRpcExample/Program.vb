Imports EVROVAN.Entities
Imports EVROVAN.Services.Implementations.XmlRpc

''' <summary>
''' Calls each job of the XML-RPC edition once against the stand-in server and prints the result.
''' </summary>
Module Program
    Sub Main()
        ' The constructor has the same shape as in the REST edition, but here each job returns its
        ' result directly instead of raising a Completed event.
        Dim service As New PartnerService("PARTNER-KEY-0001", New MemoryCache())
        Console.WriteLine("Test: {0}", service.Test())
        Dim data = service.GetData()
        Console.WriteLine("GetData: {0} media, languages {1}", data.NumberOfMedia, String.Join(", ", data.Languages.Select(Function(l) l.Name)))
        Console.WriteLine("Representative categories: {0}", String.Join(", ", service.GetRepresentativeCategories(Languages.EnglishUS).Select(Function(c) c.Name)))
        Console.WriteLine("Conceptual categories: {0}", String.Join(", ", service.GetConceptualCategories(Languages.French).Select(Function(c) c.Name)))
        Console.WriteLine("Tags: {0}", String.Join(", ", service.GetTags(Languages.EnglishUS, TagType.Used).Select(Function(t) t.Name & " " & t.Popularity)))
        Console.WriteLine("Galleries: {0}", String.Join(", ", service.GetGalleries(Languages.EnglishUS).Select(Function(g) g.Name & " (" & g.NumberOfImages & ")")))
        Console.WriteLine("Colors: {0}", String.Join(", ", service.GetColors().Select(Function(c) c.Name)))
        Console.WriteLine("Countries: {0}", String.Join(", ", service.GetCountries(Languages.French).Select(Function(c) c.Name)))

        Dim total As Integer
        ' total is passed ByRef and filled by the call. ToList gathers the results into a fixed
        ' list before they are printed.
        Dim found = service.GetSearchResults(New SearchRequest() With {.Words = "dog", .ResultsOrderCriteria = SearchResultsOrder.ViewNumbers}, total).ToList()
        Console.WriteLine("Search 'dog': {0} results: {1}", total, String.Join(", ", found.Select(Function(m) m.Id & " " & m.Name)))
        Dim media = service.GetMediaData(1001, Languages.French, SearchThumbnailSize.Size400)
        Console.WriteLine("Media 1001: {0} by {1}, {2} licences, thumbnail {3}", media.Name, media.Creator.Name, media.Licenses.Count(), media.Thumbnail.Url)
        Console.WriteLine("Media 1001 galleries: {0}", String.Join(", ", service.GetMediaGalleries(1001, Languages.EnglishUS, SearchThumbnailSize.Size110).Select(Function(g) g.Name)))
        ' comp.Url feeds GetMediaCompFromMediaUrl below, which returns the image as a byte array;
        ' its Length is printed.
        Dim comp = service.GetMediaComp(1001)
        Console.WriteLine("Comp: {0} {1}x{2}", comp.Url, comp.Width, comp.Height)
        Console.WriteLine("Comp bytes: {0}", service.GetMediaCompFromMediaUrl(comp.Url).Length)

        ' The session id from LoginUser is sent with every user call below and is closed by
        ' LogoutUser at the very end.
        Dim sessionId = service.LoginUser("jdoe", "secret")
        Console.WriteLine("Login: session {0}", sessionId)
        Dim user = service.GetUserData(sessionId)
        Console.WriteLine("User: {0}, {1}, {2} credits, {3}", user.Id, user.Language.Name, user.NumberOfCredits, user.Currency.Name)
        Dim stats = service.GetUserStats(sessionId)
        Console.WriteLine("Stats: uploaded {0}, sold {1}, ranking {2}", stats.MediaUploaded, stats.MediaSold, stats.RankingAbsolute)
        Dim advanced = service.GetUserAdvancedStats(sessionId, UserStatsType.All, UserStatsTimeRange.Day, UserStatsDatePeriod.OneWeek)
        ' A Day range was asked for, so each detail is cast to UserAdvancedStatsDayDetail to reach
        ' its Date. A Week range yields UserAdvancedStatsWeekDetail instead.
        Console.WriteLine("Views per day, last week: {0}", String.Join(", ", advanced.MemberViewedPhotos.Details.Select(Function(d) CType(d, UserAdvancedStatsDayDetail).Date.Value.ToString("yyyy-MM-dd") & "=" & d.Value)))
        ' The date-range overload: yearly earned credits from three years ago up to today.
        Dim byDates = service.GetUserAdvancedStats(sessionId, UserStatsType.MemberEarnedCredits, UserStatsTimeRange.Year, Date.Today.AddYears(-3), Date.Today)
        Console.WriteLine("Credits per year: {0}", String.Join(", ", byDates.MemberEarnedCredits.Details.Select(Function(d) d.Year & "=" & d.Value)))

        Dim galleryId = service.CreateUserGallery(sessionId, "Example")
        Console.WriteLine("Created gallery {0}", galleryId)
        ' Arguments are evaluated left to right, so 1003, 1004 and 1005 are added in that order
        ' before the line prints.
        Console.WriteLine("Add 1003, 1004, 1005: {0} {1} {2}", service.AddToUserGallery(sessionId, 1003, galleryId), service.AddToUserGallery(sessionId, 1004, galleryId), service.AddToUserGallery(sessionId, 1005, galleryId))
        ' The three moves also run left to right, each one working on the order left by the one
        ' before.
        Console.WriteLine("Move 1005 up: {0}; 1003 down: {1}; 1005 to top: {2}", service.MoveUpMediaInUserGallery(sessionId, 1005, galleryId), service.MoveDownMediaInUserGallery(sessionId, 1003, galleryId), service.MoveMediaToTopInUserGallery(sessionId, 1005, galleryId))
        Console.WriteLine("Remove 1004: {0}", service.RemoveFromUserGallery(sessionId, 1004, galleryId))
        Dim count As Integer
        ' count is filled ByRef, as total is in the search.
        Dim inGallery = service.GetUserGalleryMedias(sessionId, galleryId, count).ToList()
        Console.WriteLine("Gallery media ({0}): {1}", count, String.Join(", ", inGallery.Select(Function(m) m.Id)))
        Console.WriteLine("User galleries: {0}", String.Join(", ", service.GetUserGalleries(sessionId).Select(Function(g) g.Name & " (" & g.NumberOfImages & ")")))
        Console.WriteLine("Delete gallery: {0}", service.DeleteUserGallery(sessionId, galleryId))

        ' A ManualResetEvent stays set once signalled. It lets Main wait for the handler, which
        ' runs when the async call completes.
        Dim done As New Threading.ManualResetEvent(False)
        ' Attached before GetTagsAsync starts, so the event cannot be missed.
        AddHandler service.GetTagsCompleted, Sub(sender, e)
                                                Console.WriteLine("GetTagsAsync: {0} tags, error {1}", e.Tags.Count(), If(e.Error Is Nothing, "none", e.Error.Code))
                                                done.Set()
                                            End Sub
        service.GetTagsAsync(Languages.French, TagType.Searched, Nothing)
        ' Waits at most 10000 ms and goes on either way; LogoutUser runs after that.
        done.WaitOne(10000)
        Console.WriteLine("Logout: {0}", service.LogoutUser(sessionId))
    End Sub
End Module
