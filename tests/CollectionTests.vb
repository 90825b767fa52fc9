Imports teltatec
Imports Xunit

''' <summary>
''' Each test builds its own small collections in memory, with no service, so the tests share no
''' state and can run in any order.
''' </summary>
Public Class CollectionTests

    ''' <summary>
    ''' The two channels get different ProfileIDs (2 and 3), so the profile lookup below shows which
    ''' channel was found.
    ''' </summary>
    Private Shared Function Channels() As ChannelCollection
        Dim cc As New ChannelCollection
        cc.Add(New Channel With {.ChannelID = "news", .ChannelName = "News", .ProfileID = 2})
        cc.Add(New Channel With {.ChannelID = "sport", .ChannelName = "Sport", .ProfileID = 3})
        Return cc
    End Function

    <Fact>
    Public Sub ChannelsAreFoundByIDAndSelection()
        Dim cc As ChannelCollection = Channels()
        Assert.Equal("Sport", cc.FindChannelByID("sport").ChannelName)
        Assert.Null(cc.FindChannelByID("none"))
        ' For an unknown channel the assertions expect a profile ID of 0, while FindChannelByID
        ' gives Nothing.
        Assert.Equal(3, cc.FindAdsProfileIDbychannelID("sport"))
        Assert.Equal(0, cc.FindAdsProfileIDbychannelID("none"))
        ' SelectedChannel is expected to be Nothing until SelectedChannelID is set, and to go back
        ' to Nothing once the ID names no channel.
        Assert.Null(cc.SelectedChannel)
        cc.SelectedChannelID = "news"
        Assert.Equal("News", cc.SelectedChannel.ChannelName)
        cc.SelectedChannelID = "none"
        Assert.Null(cc.SelectedChannel)
    End Sub

    <Fact>
    Public Sub BandwidthsAreFoundByIDNameAndChannel()
        Dim bc As New BandwidthCollection
        bc.Add(New Bandwidth With {.BandwidthID = "7", .BandwidthName = "(512k)", .ChannelID = "news"})
        bc.Add(New Bandwidth With {.BandwidthID = "8", .BandwidthName = "(1.5Mb)", .ChannelID = "news"})
        bc.Add(New Bandwidth With {.BandwidthID = "9", .BandwidthName = "(256k)", .ChannelID = "sport"})
        Assert.Equal("(1.5Mb)", bc.FindBandwidthByID("8").BandwidthName)
        Assert.Null(bc.FindBandwidthByID("1"))
        ' FindBandwidthID looks a bandwidth up by name and is expected to give its ID as an
        ' integer ("9" becomes 9), or -1 when no name matches.
        Assert.Equal(9, bc.FindBandwidthID("(256k)"))
        Assert.Equal(-1, bc.FindBandwidthID("(2Mb)"))
        ' "news" has two bandwidths, and the first one added ("7") is expected back.
        Assert.Equal("7", bc.FindBanwithbychid("news").BandwidthID)
        Assert.Null(bc.FindBanwithbychid("movies"))
    End Sub

    <Fact>
    Public Sub BannersAndVideosAreFoundByID()
        Dim ban As New clsBannerCollection
        ban.Add(New clsBanner With {.Adid = 4, .FileUrl = "http://localhost/a.png"})
        ban.Add(New clsBanner With {.Adid = 5, .FileUrl = "http://localhost/b.png"})
        Assert.Equal("http://localhost/b.png", ban.FindFileUrlbyID(5))
        ' An unknown Adid is expected to give an empty string, not Nothing.
        Assert.Equal("", ban.FindFileUrlbyID(6))
        Dim fd As New clsFreeVODCollection
        fd.Add(New clsFreeVOD With {.VODID = 11, .Title1 = "First"})
        fd.Add(New clsFreeVOD With {.VODID = 12, .Title1 = "Second"})
        Assert.Equal("Second", fd.FindVODbyid(12).Title1)
        Assert.Null(fd.FindVODbyid(13))
    End Sub

    <Fact>
    Public Sub RememberedLoginComesBackAsTyped()
        ' As LoginForm keeps it in user.Dat: Base64 of the UTF-8 text and a five-letter tail.
        Dim line As String = ToBase64(System.Text.Encoding.UTF8.GetBytes("Trần Văn #1")) + "AZyy1"
        ' The tail is cut off by length, so the test holds whatever its letters are; the accented
        ' text checks that the name survives as UTF-8.
        Dim stored As String = Strings.Left(line, Len(line) - 5)
        Assert.Equal("Trần Văn #1", System.Text.Encoding.UTF8.GetString(FromBase64(stored)))
    End Sub
End Class
