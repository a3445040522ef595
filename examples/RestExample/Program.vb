Imports EVROVAN.Entities
Imports EVROVAN.Services.EventArgs
Imports EVROVAN.Services.Implementations.Rest

''' <summary>
''' Calls each job of the REST edition once against the stand-in server, waits for its Completed
''' event and prints what came back.
''' </summary>
Module Program
    ''' <summary>
    ''' Starts unsignalled. Each Set releases exactly one WaitOne and then resets at once, so Run
    ''' lets only one call be outstanding at a time.
    ''' </summary>
    Private ReadOnly Done As New Threading.AutoResetEvent(False)

    ''' <summary>Prints one result line (or the error) and lets the next call start.</summary>
    Private Sub Show(name As String, e As BaseCompletedEventArgs, text As Func(Of String))
        ' If evaluates text only when e.Result is True, so lambdas that read e.Media or e.UserData
        ' never run after a failed call. A failure prints the error code and message instead, or ?
        ' when Error is Nothing.
        Console.WriteLine("{0}: {1}", name, If(e.Result, text(), "error " & If(e.Error Is Nothing, "?", e.Error.Code & " " & e.Error.Message)))
        ' Set comes only after the line is written, so output from one call never mixes with the
        ' next.
        Done.Set()
    End Sub

    Private Sub Run(start As Action)
        ' start begins the async call and returns at once; the Completed handler calls Show later,
        ' on its own.
        start()
        ' Waits at most 15000 ms, then goes on regardless. An event that arrives after the timeout
        ' still calls Set, and the next WaitOne then consumes that signal at once.
        If Not Done.WaitOne(15000) Then Console.WriteLine("(no Completed event)")
    End Sub

    Sub Main()
        ' The second argument is the caller's cache, here the MemoryCache from the examples.
        Dim service As New PartnerService("PARTNER-KEY-0001", New MemoryCache())
        ' These three locals are captured by handlers: one call fills each, and later Run lines
        ' read it. The order of the Run calls below must therefore stay as it is.
        Dim sessionId As String = Nothing
        Dim galleryId As String = Nothing
        Dim compUrl As String = Nothing
        ' Every handler is attached before the first call, so no Completed event fires without
        ' one.
        AddHandler service.TestCompleted, Sub(s, e) Show("Test", e, Function() "key accepted")
        AddHandler service.GetDataCompleted, Sub(s, e) Show("GetData", e, Function() e.TelrolinData.NumberOfMedia & " media, languages " & String.Join(", ", e.TelrolinData.Languages.Select(Function(l) l.Name)))
        AddHandler service.GetRepresentativeCategoriesCompleted, Sub(s, e) Show("Representative categories", e, Function() String.Join(", ", e.Categories.Select(Function(c) c.Name)))
        AddHandler service.GetConceptualCategoriesCompleted, Sub(s, e) Show("Conceptual categories", e, Function() String.Join(", ", e.Categories.Select(Function(c) c.Name)))
        AddHandler service.GetTagsCompleted, Sub(s, e) Show("Tags", e, Function() String.Join(", ", e.Tags.Select(Function(t) t.Name & " " & t.Popularity)))
        AddHandler service.GetGalleriesCompleted, Sub(s, e) Show("Galleries", e, Function() String.Join(", ", e.Galleries.Select(Function(g) g.Name & " (" & g.NumberOfImages & ")")))
        AddHandler service.GetSeasonalGalleriesCompleted, Sub(s, e) Show("Seasonal galleries", e, Function() String.Join("; ", e.GalleryThemes.Select(Function(t) t.Name & ": " & String.Join(", ", t.Galleries.Select(Function(g) g.Name)))))
        AddHandler service.GetCountriesCompleted, Sub(s, e) Show("Countries", e, Function() String.Join(", ", e.Countries.Select(Function(c) c.Name)))
        AddHandler service.GetSearchResultsCompleted, Sub(s, e) Show("Search 'sea'", e, Function() e.NumberOfResults & " results: " & String.Join(", ", e.MediaList.Select(Function(m) m.Id & " " & m.Name)))
        ' CreationDate is read with .Value, so a successful reply must carry a date for this line
        ' to print.
        AddHandler service.GetMediaDataCompleted, Sub(s, e) Show("Media", e, Function() e.Media.Name & " by " & e.Media.Creator.Name & ", " & e.Media.Country.Name & ", " & e.Media.Width & "x" & e.Media.Height & ", " & e.Media.RepresentativeCategory.Name & ", created " & e.Media.CreationDate.Value.ToString("yyyy-MM-dd"))
        AddHandler service.GetBulkMediaDataCompleted, Sub(s, e) Show("Bulk media", e, Function() String.Join(", ", e.Medias.Select(Function(m) m.Id & " " & m.Name)))
        AddHandler service.GetMediaGalleriesCompleted, Sub(s, e) Show("Media galleries", e, Function() String.Join(", ", e.Galleries.Select(Function(g) g.Name)))
        AddHandler service.GetMediaCompCompleted, Sub(s, e)
                                                       ' compUrl stays Nothing when the call failed, and
                                                       ' the following comp-bytes call passes it on
                                                       ' unchanged.
                                                       compUrl = If(e.Result, e.Image.Url, Nothing)
                                                       Show("Comp", e, Function() e.Image.Url & " " & e.Image.Width & "x" & e.Image.Height)
                                                   End Sub
        AddHandler service.GetMediaCompFromMediaUrlCompleted, Sub(s, e) Show("Comp bytes", e, Function() e.ImageArray.Length.ToString())
        AddHandler service.GetHomePageImagesCompleted, Sub(s, e) Show("Home page images", e, Function() String.Join(", ", e.Images.Select(Function(i) i.Src)))
        AddHandler service.LoginUserCompleted, Sub(s, e)
                                                   ' sessionId is taken whether or not the login
                                                   ' succeeded. Every user call below sends it.
                                                   sessionId = e.SessionId
                                                   Show("Login", e, Function() "session " & e.SessionId)
                                               End Sub
        AddHandler service.GetUserDataCompleted, Sub(s, e) Show("User", e, Function() e.UserData.Name & " " & e.UserData.LastName & ", " & e.UserData.NumberOfCredits & " credits, " & e.UserData.Currency.Name)
        AddHandler service.GetUserStatsCompleted, Sub(s, e) Show("Stats", e, Function() "uploaded " & e.UserStats.MediaUploaded & ", sold " & e.UserStats.MediaSold & ", ranking " & e.UserStats.RankingAbsolute)
        ' The printed name includes e.Range, which tells the two advanced stats calls apart.
        AddHandler service.GetUserAdvancedStatsCompleted, Sub(s, e) Show("Advanced stats " & e.Range.ToString(), e, Function() String.Join(", ", e.UserStats.MemberViewedPhotos.Details.Select(Function(d) d.Year & "=" & d.Value)))
        AddHandler service.CreateUserGalleryCompleted, Sub(s, e)
                                                           galleryId = e.GalleryId
                                                           Show("Created gallery", e, Function() e.GalleryId)
                                                       End Sub
        AddHandler service.AddToUserGalleryCompleted, Sub(s, e) Show("Add", e, Function() "done")
        AddHandler service.MoveUpMediaInUserGalleryCompleted, Sub(s, e) Show("Move up", e, Function() "done")
        AddHandler service.MoveDownMediaInUserGalleryCompleted, Sub(s, e) Show("Move down", e, Function() "done")
        AddHandler service.MoveMediaToTopInUserGalleryCompleted, Sub(s, e) Show("Move to top", e, Function() "done")
        AddHandler service.RemoveFromUserGalleryCompleted, Sub(s, e) Show("Remove", e, Function() "done")
        AddHandler service.GetUserGalleryMediasCompleted, Sub(s, e) Show("Gallery media", e, Function() e.NumberOfResults & ": " & String.Join(", ", e.MediaList.Select(Function(m) m.Id)))
        AddHandler service.GetUserGalleriesCompleted, Sub(s, e) Show("User galleries", e, Function() String.Join(", ", e.Galleries.Select(Function(g) g.Name & " (" & g.NumberOfImages & ")")))
        AddHandler service.DeleteUserGalleryCompleted, Sub(s, e) Show("Delete gallery", e, Function() "done")

        Run(Sub() service.TestAsync(Nothing))
        Run(Sub() service.GetDataAsync(Nothing))
        Run(Sub() service.GetRepresentativeCategoriesAsync(Languages.EnglishUS, Nothing))
        Run(Sub() service.GetConceptualCategoriesAsync(Languages.French, Nothing))
        Run(Sub() service.GetTagsAsync(Languages.EnglishUS, TagType.Used, Nothing))
        Run(Sub() service.GetGalleriesAsync(Languages.EnglishUS, GalleryThumbnailSize.Size160, Nothing))
        ' The tests pass 2 as the third argument and get back only the theme whose Id is 2.
        ' Nothing here leaves that argument unset.
        Run(Sub() service.GetSeasonalGalleriesAsync(Languages.French, GalleryThumbnailSize.Size110, Nothing, Nothing))
        Run(Sub() service.GetCountriesAsync(Languages.EnglishUS, Nothing))
        Run(Sub() service.GetSearchResultsAsync(New SearchRequest() With {.Words = "sea"}, Nothing))
        Run(Sub() service.GetMediaDataAsync(1005, Languages.French, SearchThumbnailSize.Size400, Nothing))
        ' Three ids go in one request; the tests expect the media back in that same order.
        Run(Sub() service.GetBulkMediaDataAsync({1001, 1002, 1003}, Languages.EnglishUS, SearchThumbnailSize.Size30, Nothing))
        Run(Sub() service.GetMediaGalleriesAsync(1002, Languages.EnglishUS, SearchThumbnailSize.Size110, Nothing))
        Run(Sub() service.GetMediaCompAsync(1002, Nothing))
        ' This runs only after GetMediaCompAsync has completed, so compUrl is already set.
        Run(Sub() service.GetMediaCompFromMediaUrlAsync(compUrl, Nothing))
        Run(Sub() service.GetHomePageImagesAsync(Languages.EnglishUS, Nothing))
        Run(Sub() service.LoginUserAsync("jdoe", "secret", Nothing))
        Run(Sub() service.GetUserDataAsync(sessionId, Nothing))
        Run(Sub() service.GetUserStatsAsync(sessionId, Nothing))
        ' There are two overloads: this one takes a preset UserStatsDatePeriod, and the next takes
        ' an explicit from and to date, here the last three months.
        Run(Sub() service.GetUserAdvancedStatsAsync(sessionId, UserStatsType.All, UserStatsTimeRange.Year, UserStatsDatePeriod.All, Nothing))
        Run(Sub() service.GetUserAdvancedStatsAsync(sessionId, UserStatsType.MemberViewedPhotos, UserStatsTimeRange.Month, Date.Today.AddMonths(-3), Date.Today, Nothing))
        Run(Sub() service.CreateUserGalleryAsync(sessionId, "Example", Nothing))
        ' Run invokes the lambda before the loop moves on, so each call sees the mediaId of its
        ' own pass.
        For Each mediaId In {1003, 1004, 1005}
            Run(Sub() service.AddToUserGalleryAsync(sessionId, mediaId, galleryId, Nothing))
        Next
        ' The order matters: add three media, move and remove them, list the gallery, and delete
        ' it last, so galleryId stays valid for every step.
        Run(Sub() service.MoveUpMediaInUserGalleryAsync(sessionId, 1005, galleryId, Nothing))
        Run(Sub() service.MoveDownMediaInUserGalleryAsync(sessionId, 1003, galleryId, Nothing))
        Run(Sub() service.MoveMediaToTopInUserGalleryAsync(sessionId, 1003, galleryId, Nothing))
        Run(Sub() service.RemoveFromUserGalleryAsync(sessionId, 1004, galleryId, Nothing))
        Run(Sub() service.GetUserGalleryMediasAsync(sessionId, galleryId, Nothing))
        Run(Sub() service.GetUserGalleriesAsync(sessionId, Nothing))
        Run(Sub() service.DeleteUserGalleryAsync(sessionId, galleryId, Nothing))
    End Sub
End Module
