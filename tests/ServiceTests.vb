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

    Private ReadOnly service As TvService
    Private ReadOnly a As New API()

    Public Sub New()
        apiurl = "http://localhost:" & FreePort() & "/"
        service = New TvService(apiurl, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.json"))
        service.Start()
        Apkey = a.Getkey()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        service.Dispose()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    <Fact>
    Public Sub SignInNeedsTheRightPassword()
        Assert.True(a.GetUserAuthrize("demo", "demo123").IsAuthorize)
        Assert.False(a.GetUserAuthrize("demo", "demo124").IsAuthorize)
        Assert.False(a.GetUserAuthrize("nobody", "demo123").IsAuthorize)
    End Sub

    <Fact>
    Public Sub RequestsWithoutAnIssuedKeyComeBackEmpty()
        Apkey = "made-up"
        Dim pid As Integer = 7
        Assert.Empty(a.GetChannelList("demo"))
        Assert.Equal("", a.GetChannelPlaylist("vtv1", "2", pid))
        Assert.Equal(7, pid)
        Assert.Equal(0, a.GetAdsProfile(1).AdsInterval)
        Assert.Equal(1, a.addFavorite("demo", 12))
    End Sub

    <Fact>
    Public Sub AddFavoriteTogglesTheChannelForThatUserOnly()
        Assert.DoesNotContain(a.GetChannelList("anna"), Function(c) c.IsFavorited)
        Assert.Equal(0, a.addFavorite("anna", 13))
        Assert.Equal({"vtv1"}, a.GetFavorite("anna").Select(Function(f) f.ChannelID))
        Assert.True(a.GetChannelList("anna").FindChannelByID("vtv1").IsFavorited)
        Assert.Equal({"vtv3"}, a.GetFavorite("demo").Select(Function(f) f.ChannelID))
        Assert.Equal(-1, a.addFavorite("anna", 999))
        Assert.Single(a.GetFavorite("anna"))
        Assert.Equal(0, a.addFavorite("anna", a.GetFavorite("anna")(0).PlaylistID))
        Assert.Empty(a.GetFavorite("anna"))
        Assert.False(a.GetChannelList("anna").FindChannelByID("vtv1").IsFavorited)
    End Sub

    <Fact>
    Public Sub LivePlaylistHandsBackItsPlaylistID()
        Dim cc As ChannelCollection = a.GetChannelList("demo")
        Assert.Equal("bayontv", cc(4).ChannelID)
        Dim bc As BandwidthCollection = a.GetChannelBandwidth("vtv1")
        Dim pid As Integer
        Dim url As String = a.GetChannelPlaylist("vtv1", bc.FindBandwidthByID(cc(0).DefaultBandwidthID).BandwidthID, pid)
        Assert.StartsWith(apiurl, url)
        Assert.Equal(cc(0).PlaylistID, pid)
        Assert.Equal("", a.GetChannelPlaylist("vtv2", "3", pid))
        Assert.Equal(cc(0).PlaylistID, pid)
    End Sub

    <Fact>
    Public Sub ReplayHasThePastSevenDaysAndTheEndedHoursOfToday()
        Assert.Equal({"vtv1", "htv7"}, a.GetReplayableChannelList().Select(Function(c) c.ChannelID))
        Dim rbc As BandwidthCollection = a.GetReplayBandwidth("htv7")
        Assert.True(rbc.Count >= 2)
        Dim bid As Integer = rbc.FindBandwidthID("(1.5Mb)")
        Dim yesterday As Date = Date.Today.AddDays(-1)
        Dim hours As Dictionary(Of Date, String) = a.GetReplayTime("htv7", bid, yesterday.ToString("yyyy-MM-dd"))
        Assert.Equal(24, hours.Count)
        Assert.Equal("13:00", hours(yesterday.AddHours(13)))
        Assert.Equal(Date.Now.Hour, a.GetReplayTime("htv7", bid, Date.Today.ToString("yyyy-MM-dd")).Count)
        Assert.Empty(a.GetReplayTime("htv7", bid, Date.Today.AddDays(1).ToString("yyyy-MM-dd")))
        Assert.Empty(a.GetReplayTime("vtv2", 2, yesterday.ToString("yyyy-MM-dd")))
        Assert.StartsWith(apiurl, a.GetReplayPlaylist("htv7", bid, yesterday, yesterday.AddHours(22)))
        Assert.Equal("", a.GetReplayPlaylist("htv7", bid, Date.Today.AddDays(1), yesterday.AddHours(10)))
        Assert.Equal("", a.GetReplayPlaylist("htv7", bid, Date.Today.AddDays(-8), yesterday.AddHours(10)))
    End Sub

    <Fact>
    Public Sub AdsFollowProfilePartScreenAndChannel()
        Dim pro As clsAdsProfile = a.GetAdsProfile(a.GetChannelList("demo").FindAdsProfileIDbychannelID("vtv1"))
        Assert.Equal(5000, pro.StartIn)
        Assert.Equal({1, 2}, a.GetBanner("demo", "1920x1080").Select(Function(b) b.Adid))
        Assert.Equal({3}, a.GetBanner("demo", "1366x768").Select(Function(b) b.Adid))
        Dim right As clsBannerCollection = a.GetallBanner("demo", "1920x1080", "vtv1", pro.RigthPartID)
        Assert.Equal({5, 6}, right.Select(Function(b) b.Adid))
        Assert.StartsWith(apiurl, right.FindFileUrlbyID(5))
        Assert.Equal({4}, a.GetallBanner("demo", "1920x1080", "", pro.LeftPartID).Select(Function(b) b.Adid))
        Dim clips As clsClipCollection = a.GetClips("demo")
        Assert.Single(clips)
        Assert.StartsWith(apiurl, clips(0).URL)
    End Sub

    <Fact>
    Public Sub FreeVideoGoesFromCategoryToPlaylist()
        Dim movies As clsCategory = a.GetFreeVODCategory()(0)
        Assert.Equal("Movies", movies.Categoryname)
        Assert.Equal(3, a.GetFreeVOD(movies.ID).Count)
        Dim comedy As clsSubCategory = a.GetSubCategory(movies.ID)(0)
        Dim fd As clsFreeVODCollection = a.GetFreeVOD(comedy.ID)
        Assert.Equal({101, 102}, fd.Select(Function(v) v.VODID))
        Assert.Equal("(1.5Mb)", a.GetFreeVODBandwith(101)(1).BandwithName)
        Assert.StartsWith(apiurl, a.GetFreeVODPlaylist(101))
        Assert.Equal("", a.GetFreeVODPlaylist(999))
        Assert.StartsWith(apiurl, a.GetEvenplaylist(1, 2))
        Assert.Equal("", a.GetEvenplaylist(1, 3))
    End Sub

    <Fact>
    Public Sub UpdateIsNoneOfferedForcedOrRefusedByVersion()
        ' The program is version 1.0.0.0.
        Dim u As JObject = service.Data("update")
        Assert.Equal("", a.update().Linkdownload)
        u("Latest") = "1.3.0.0"
        Dim up As clsupdate = a.update()
        Assert.False(up.Status)
        Assert.Equal(0, up.ForceUpdate)
        Using client As New WebClient()
            Assert.Equal(1048576, client.DownloadData(up.Linkdownload).Length)
        End Using
        u("Minimum") = "1.1.0.0"
        Assert.Equal(1, a.update().ForceUpdate)
        CType(u("Refused"), JArray).Add("1.0.0.0")
        Assert.True(a.update().Status)
    End Sub

    <Fact>
    Public Sub SaveIPTakesTheAddressesFromTheService()
        a.saveIP()
        Assert.True(IPAddress.IsLoopback(IPAddress.Parse(publicIP)))
        Assert.Equal(apiurl, http)
        Assert.Equal(apiurl, https)
    End Sub

    <Fact>
    Public Sub ConnectionIsUpOnlyWhileTheServiceAnswers()
        Assert.True(InternetConnectionCheck.IsInternetConnected())
        Assert.True(pingDomain())
        apiurl = "http://localhost:" & FreePort() & "/"
        Assert.False(InternetConnectionCheck.IsInternetConnected())
        Assert.Empty(a.GetFreeVODCategory())
        Assert.Equal("", a.Getkey())
    End Sub
End Class
