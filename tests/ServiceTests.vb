Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Newtonsoft.Json.Linq
Imports teltatec
Imports StandIn
Imports Xunit

''' <summary>
''' The API as the windows call it, against the service stand-in started on a free loopback port.
''' All in one class: the tests share the module's apiurl and Apkey, so they must not run at once.
''' </summary>
Public Class ServiceTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of this class for each test, so each test gets its own service,
    ''' with its favorites and data fresh from data.json.
    ''' </summary>
    Private ReadOnly service As TvService
    Private ReadOnly apiClient As New API()

    Public Sub New()
        ' The order matters: apiurl must name the new port before the service listens on it and
        ' before Getkey asks it for a key, which goes into the module's Apkey for the calls that
        ' follow.
        apiurl = "http://localhost:" & FreePort() & "/"
        service = New TvService(apiurl, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.json"))
        service.Start()
        Apkey = apiClient.Getkey()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        service.Dispose()
    End Sub

    Private Shared Function FreePort() As Integer
        ' Binding to port 0 makes the system pick an unused port, which is read and then released
        ' for the service to take.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    <Fact>
    Public Sub SignInNeedsTheRightPassword()
        ' A wrong password and an unknown user are both expected to give IsAuthorize False.
        Assert.True(apiClient.GetUserAuthrize("demo", "demo123").IsAuthorize)
        Assert.False(apiClient.GetUserAuthrize("demo", "demo124").IsAuthorize)
        Assert.False(apiClient.GetUserAuthrize("nobody", "demo123").IsAuthorize)
    End Sub

    <Fact>
    Public Sub RequestsWithoutAnIssuedKeyComeBackEmpty()
        ' The service answers 403 to any key it did not issue, and the assertions expect API to
        ' turn that into an empty list, "", an empty profile and 1 from addFavorite, leaving the
        ' ByRef playlist ID at 7.
        Apkey = "made-up"
        Dim pid As Integer = 7
        Assert.Empty(apiClient.GetChannelList("demo"))
        Assert.Equal("", apiClient.GetChannelPlaylist("vtv1", "2", pid))
        Assert.Equal(7, pid)
        Assert.Equal(0, apiClient.GetAdsProfile(1).AdsInterval)
        Assert.Equal(1, apiClient.addFavorite("demo", 12))
    End Sub

    <Fact>
    Public Sub AddFavoriteTogglesTheChannelForThatUserOnly()
        Assert.DoesNotContain(apiClient.GetChannelList("anna"), Function(c) c.IsFavorited)
        ' The service maps playlist ID 13 to vtv1, whose ID it adds to anna's list only, so demo's
        ' list stays as it was.
        Assert.Equal(0, apiClient.addFavorite("anna", 13))
        Assert.Equal({"vtv1"}, apiClient.GetFavorite("anna").Select(Function(f) f.ChannelID))
        Assert.True(apiClient.GetChannelList("anna").FindChannelByID("vtv1").IsFavorited)
        Assert.Equal({"vtv3"}, apiClient.GetFavorite("demo").Select(Function(f) f.ChannelID))
        ' An unknown playlist ID gives -1 and leaves the list as it was.
        Assert.Equal(-1, apiClient.addFavorite("anna", 999))
        Assert.Single(apiClient.GetFavorite("anna"))
        ' Sending the playlist ID of a channel already in the list removes that channel, so the
        ' list ends up empty.
        Assert.Equal(0, apiClient.addFavorite("anna", apiClient.GetFavorite("anna")(0).PlaylistID))
        Assert.Empty(apiClient.GetFavorite("anna"))
        Assert.False(apiClient.GetChannelList("anna").FindChannelByID("vtv1").IsFavorited)
    End Sub

    <Fact>
    Public Sub LivePlaylistHandsBackItsPlaylistID()
        Dim cc As ChannelCollection = apiClient.GetChannelList("demo")
        ' Channels come back in the order of data.json: index 0 is vtv1, whose default bandwidth
        ' and playlist ID are used below.
        Assert.Equal("bayontv", cc(4).ChannelID)
        Dim bc As BandwidthCollection = apiClient.GetChannelBandwidth("vtv1")
        Dim pid As Integer
        Dim url As String = apiClient.GetChannelPlaylist("vtv1", bc.FindBandwidthByID(cc(0).DefaultBandwidthID).BandwidthID, pid)
        Assert.StartsWith(apiurl, url)
        Assert.Equal(cc(0).PlaylistID, pid)
        ' The service has no such bandwidth (404), so the URL is "" and pid keeps its earlier
        ' value.
        Assert.Equal("", apiClient.GetChannelPlaylist("vtv2", "3", pid))
        Assert.Equal(cc(0).PlaylistID, pid)
    End Sub

    <Fact>
    Public Sub ReplayHasThePastSevenDaysAndTheEndedHoursOfToday()
        ' Only channels with at least one bandwidth marked Replay are listed.
        Assert.Equal({"vtv1", "htv7"}, apiClient.GetReplayableChannelList().Select(Function(c) c.ChannelID))
        Dim rbc As BandwidthCollection = apiClient.GetReplayBandwidth("htv7")
        Assert.True(rbc.Count >= 2)
        Dim bid As Integer = rbc.FindBandwidthID("(1.5Mb)")
        Dim yesterday As Date = Date.Today.AddDays(-1)
        Dim hours As Dictionary(Of Date, String) = apiClient.GetReplayTime("htv7", bid, yesterday.ToString("yyyy-MM-dd"))
        ' A past day has all 24 hours, keyed by start time, each shown as "HH:mm".
        Assert.Equal(24, hours.Count)
        Assert.Equal("13:00", hours(yesterday.AddHours(13)))
        ' Today lists only the hours that have ended: at 14:35 that is hours 0 to 13, which is 14,
        ' the value of Date.Now.Hour.
        Assert.Equal(Date.Now.Hour, apiClient.GetReplayTime("htv7", bid, Date.Today.ToString("yyyy-MM-dd")).Count)
        Assert.Empty(apiClient.GetReplayTime("htv7", bid, Date.Today.AddDays(1).ToString("yyyy-MM-dd")))
        ' vtv2 has no replay bandwidth 2, so it gets no hours.
        Assert.Empty(apiClient.GetReplayTime("vtv2", 2, yesterday.ToString("yyyy-MM-dd")))
        Assert.StartsWith(apiurl, apiClient.GetReplayPlaylist("htv7", bid, yesterday, yesterday.AddHours(22)))
        ' The "" expected in these two calls shows that the day comes from the third argument and
        ' only the clock time from the fourth: tomorrow and eight days back are both outside the
        ' seven-day window.
        Assert.Equal("", apiClient.GetReplayPlaylist("htv7", bid, Date.Today.AddDays(1), yesterday.AddHours(10)))
        Assert.Equal("", apiClient.GetReplayPlaylist("htv7", bid, Date.Today.AddDays(-8), yesterday.AddHours(10)))
    End Sub

    <Fact>
    Public Sub AdsFollowProfilePartScreenAndChannel()
        Dim pro As clsAdsProfile = apiClient.GetAdsProfile(apiClient.GetChannelList("demo").FindAdsProfileIDbychannelID("vtv1"))
        ' vtv1's ads profile is expected to start after 5000.
        Assert.Equal(5000, pro.StartIn)
        ' Plain banners are those of part 0 for the given screen size, so another screen size gets
        ' another set.
        Assert.Equal({1, 2}, apiClient.GetBanner("demo", "1920x1080").Select(Function(b) b.Adid))
        Assert.Equal({3}, apiClient.GetBanner("demo", "1366x768").Select(Function(b) b.Adid))
        ' Side banners must match the part and the screen size, and belong either to the channel
        ' or to no channel; with "" as the channel, only the channel-free banner 4 comes back.
        Dim right As clsBannerCollection = apiClient.GetallBanner("demo", "1920x1080", "vtv1", pro.RigthPartID)
        Assert.Equal({5, 6}, right.Select(Function(b) b.Adid))
        ' The service turns the stored paths into full URLs on its own address.
        Assert.StartsWith(apiurl, right.FindFileUrlbyID(5))
        Assert.Equal({4}, apiClient.GetallBanner("demo", "1920x1080", "", pro.LeftPartID).Select(Function(b) b.Adid))
        Dim clips As clsClipCollection = apiClient.GetClips("demo")
        Assert.Single(clips)
        Assert.StartsWith(apiurl, clips(0).URL)
    End Sub

    <Fact>
    Public Sub FreeVideoGoesFromCategoryToPlaylist()
        Dim movies As clsCategory = apiClient.GetFreeVODCategory()(0)
        Assert.Equal("Movies", movies.Categoryname)
        ' A category's videos include those of its direct subcategories: Movies gives 3, of which
        ' its first subcategory holds 2.
        Assert.Equal(3, apiClient.GetFreeVOD(movies.ID).Count)
        Dim comedy As clsSubCategory = apiClient.GetSubCategory(movies.ID)(0)
        Dim fd As clsFreeVODCollection = apiClient.GetFreeVOD(comedy.ID)
        Assert.Equal({101, 102}, fd.Select(Function(v) v.VODID))
        Assert.Equal("(1.5Mb)", apiClient.GetFreeVODBandwith(101)(1).BandwithName)
        Assert.StartsWith(apiurl, apiClient.GetFreeVODPlaylist(101))
        ' For an unknown video the service answers 404, and "" is expected.
        Assert.Equal("", apiClient.GetFreeVODPlaylist(999))
        Assert.StartsWith(apiurl, apiClient.GetEvenplaylist(1, 2))
        ' Event 1 has bandwidth 2 but not 3.
        Assert.Equal("", apiClient.GetEvenplaylist(1, 3))
    End Sub

    <Fact>
    Public Sub UpdateIsNoneOfferedForcedOrRefusedByVersion()
        ' The program is version 1.0.0.0.
        Dim u As JObject = service.Data("update")
        Assert.Equal("", apiClient.update().Linkdownload)
        ' The service reads Data on every call, so changing it here takes effect at once, with no
        ' restart.
        u("Latest") = "1.3.0.0"
        Dim up As clsupdate = apiClient.update()
        Assert.False(up.Status)
        Assert.Equal(0, up.ForceUpdate)
        Using client As New WebClient()
            ' The file is made of generated bytes, as many as the Size in data.json: 1048576,
            ' which is 1 MiB.
            Assert.Equal(1048576, client.DownloadData(up.Linkdownload).Length)
        End Using
        u("Minimum") = "1.1.0.0"
        Assert.Equal(1, apiClient.update().ForceUpdate)
        ' The refused list is checked first, so a refused version gets Status True even when an
        ' update would also be forced.
        CType(u("Refused"), JArray).Add("1.0.0.0")
        Assert.True(apiClient.update().Status)
    End Sub

    <Fact>
    Public Sub SaveIPTakesTheAddressesFromTheService()
        ' The service answers with the caller's address, which is loopback here, and gives its own
        ' base URL as both http and https.
        apiClient.saveIP()
        Assert.True(IPAddress.IsLoopback(IPAddress.Parse(publicIP)))
        Assert.Equal(apiurl, http)
        Assert.Equal(apiurl, https)
    End Sub

    <Fact>
    Public Sub ConnectionIsUpOnlyWhileTheServiceAnswers()
        Assert.True(InternetConnectionCheck.IsInternetConnected())
        Assert.True(pingDomain())
        ' Nothing listens on a port that was just freed, so the connection check fails, calls give
        ' empty results and Getkey gives "".
        apiurl = "http://localhost:" & FreePort() & "/"
        Assert.False(InternetConnectionCheck.IsInternetConnected())
        Assert.Empty(apiClient.GetFreeVODCategory())
        Assert.Equal("", apiClient.Getkey())
    End Sub
End Class
