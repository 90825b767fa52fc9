Imports System.Net
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' The TV service's calls. Each is GET {apiurl}{endpoint}?{parameters}&amp;key={Apkey} and answers JSON.
''' No call throws: when the service can't be reached or refuses, the answer is empty.
''' </summary>
Public Class API

    ''' <summary>
    ''' Asks the service and reads its JSON answer as T; Nothing when there is no answer.
    ''' </summary>
    Private Function Ask(Of T)(ByVal endpoint As String, ByVal ParamArray parameters() As Object) As T
        ' The one Try covers building the query, downloading and parsing. An unreachable host, an
        ' HTTP error status or JSON that does not fit T therefore all end in the same Nothing.
        Try
            Dim query As New StringBuilder()
            ' parameters is read as name, value pairs, and the Length - 2 bound with Step 2 drops
            ' an unpaired last element. For example ("channelid", "7", "bandwidthid", 3) gives i =
            ' 0 and 2 and builds "channelid=7&bandwidthid=3&".
            For i As Integer = 0 To parameters.Length - 2 Step 2
                ' Only values are escaped; names go in as given. CStr lets Integer values such as
                ' bandwidthid take the same path as strings.
                query.Append(parameters(i)).Append("=").Append(Uri.EscapeDataString(CStr(parameters(i + 1)))).Append("&")
            Next
            ' Every pair already ends with "&", so key is always the last field and the query
            ' never ends with a dangling separator.
            query.Append("key=").Append(Uri.EscapeDataString(If(Apkey, "")))
            Using client As New WebClient()
                client.Encoding = Encoding.UTF8
                ' Using disposes the client whether this line returns or throws.
                Return JsonConvert.DeserializeObject(Of T)(client.DownloadString(apiurl & endpoint & "?" & query.ToString()))
            End Using
        Catch ex As Exception
            ' For a value type T, Nothing becomes that type's default, which is why addFavorite
            ' asks for Integer? rather than Integer.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Never returns Nothing, so results such as the channel and favourite lists can be looped over
    ''' without a null check.
    ''' </summary>
    Private Function AskNew(Of T As New)(ByVal endpoint As String, ByVal ParamArray parameters() As Object) As T
        Dim answer As T = Ask(Of T)(endpoint, parameters)
        ' This covers both a failed call and an answer of JSON null; either gives a freshly
        ' constructed T.
        If answer Is Nothing Then Return New T()
        Return answer
    End Function

    ''' <summary>
    ''' Gives "" in place of Nothing, so callers can pass the text on without a null check.
    ''' </summary>
    Private Function AskText(ByVal endpoint As String, ByVal ParamArray parameters() As Object) As String
        Return If(Ask(Of String)(endpoint, parameters), "")
    End Function

    Public Function Getkey() As String
        Return AskText("getkey")
    End Function

    ''' <summary>
    ''' Fills publicIP, http and https from the service.
    ''' </summary>
    Public Sub saveIP()
        ' A failed call gives an empty dictionary. TryGetValue then sets each of the three targets
        ' to Nothing, so earlier values are not kept.
        Dim ip As Dictionary(Of String, String) = AskNew(Of Dictionary(Of String, String))("ip")
        ip.TryGetValue("publicIP", publicIP)
        ip.TryGetValue("http", http)
        ip.TryGetValue("https", https)
    End Sub

    Public Function update() As clsupdate
        ' The version sent belongs to the assembly that holds API, in Version.ToString form such
        ' as 1.2.0.0.
        Return AskNew(Of clsupdate)("update", "version", GetType(API).Assembly.GetName().Version.ToString())
    End Function

    Public Function GetUserAuthrize(ByVal user As String, ByVal password As String) As User
        Return AskNew(Of User)("login", "username", user, "password", password)
    End Function

    Public Function GetChannelList(ByVal user As String) As ChannelCollection
        Return AskNew(Of ChannelCollection)("channels", "username", user)
    End Function

    Public Function GetReplayableChannelList() As ChannelCollection
        Return AskNew(Of ChannelCollection)("replaychannels")
    End Function

    Public Function GetChannelBandwidth(ByVal channelid As String) As BandwidthCollection
        Return AskNew(Of BandwidthCollection)("bandwidths", "channelid", channelid)
    End Function

    Public Function GetReplayBandwidth(ByVal channelid As String) As BandwidthCollection
        Return AskNew(Of BandwidthCollection)("replaybandwidths", "channelid", channelid)
    End Function

    ''' <summary>
    ''' The URL of the channel's live stream at that bandwidth; playlistid is set to its playlist.
    ''' </summary>
    Public Function GetChannelPlaylist(ByVal channelid As String, ByVal bandwidthid As String, ByRef playlistid As Integer) As String
        Dim p As Dictionary(Of String, String) = AskNew(Of Dictionary(Of String, String))("playlist", "channelid", channelid, "bandwidthid", bandwidthid)
        ' Without a URL in the answer, playlistid keeps the value the caller passed and "" is
        ' returned.
        If Not p.ContainsKey("URL") Then Return ""
        ' PlaylistID arrives as text in the same answer and is converted with CInt.
        playlistid = CInt(p("PlaylistID"))
        Return p("URL")
    End Function

    ''' <summary>
    ''' The recorded hours of day (yyyy-MM-dd): the hour's date, and its time as HH:mm.
    ''' </summary>
    Public Function GetReplayTime(ByVal channelid As String, ByVal bandwidthid As Integer, ByVal day As String) As Dictionary(Of Date, String)
        ' Json.NET turns each JSON property name into a Date key, and the value is that hour's
        ' HH:mm text.
        Return AskNew(Of Dictionary(Of Date, String))("replaytimes", "channelid", channelid, "bandwidthid", bandwidthid, "day", day)
    End Function

    Public Function GetReplayPlaylist(ByVal channelid As String, ByVal bandwidthid As Integer, ByVal day As Date, ByVal time As Date) As String
        ' Only the date part of day and the hour and minute of time are sent. A time at half past
        ' two in the afternoon goes as "14:30", because HH is the 24-hour clock.
        Return AskText("replayplaylist", "channelid", channelid, "bandwidthid", bandwidthid, "date", day.ToString("yyyy-MM-dd"), "time", time.ToString("HH:mm"))
    End Function

    Public Function GetFavorite(ByVal user As String) As FavoriteCollection
        Return AskNew(Of FavoriteCollection)("favorites", "username", user)
    End Function

    ''' <summary>
    ''' Adds the channel of that playlist to the user's favourites, or takes it out: 0 done, -1 no
    ''' such playlist, 1 no answer.
    ''' </summary>
    Public Function addFavorite(ByVal user As String, ByVal playlistid As Integer) As Integer
        ' Integer? keeps a missing answer apart from a real 0.
        Dim result As Integer? = Ask(Of Integer?)("addfavorite", "username", user, "playlistid", playlistid)
        ' No answer maps to 1, which leaves 0 and -1 for the service's own results.
        Return If(result, 1)
    End Function

    Public Function GetAdsProfile(ByVal id As Integer) As clsAdsProfile
        Return AskNew(Of clsAdsProfile)("adsprofile", "id", id)
    End Function

    Public Function GetBanner(ByVal user As String, ByVal screensize As String) As clsBannerCollection
        Return AskNew(Of clsBannerCollection)("banners", "username", user, "screensize", screensize)
    End Function

    Public Function GetallBanner(ByVal user As String, ByVal screensize As String, ByVal channelid As String, ByVal partid As Integer) As clsBannerCollection
        Return AskNew(Of clsBannerCollection)("allbanners", "username", user, "screensize", screensize, "channelid", channelid, "partid", partid)
    End Function

    Public Function GetClips(ByVal user As String) As clsClipCollection
        Return AskNew(Of clsClipCollection)("clips", "username", user)
    End Function

    Public Function GetFreeVODCategory() As clsCategoryCollection
        Return AskNew(Of clsCategoryCollection)("vodcategories")
    End Function

    Public Function GetSubCategory(ByVal id As Integer) As clsSubCategoryCollection
        Return AskNew(Of clsSubCategoryCollection)("vodsubcategories", "id", id)
    End Function

    Public Function GetFreeVOD(ByVal id As Integer) As clsFreeVODCollection
        Return AskNew(Of clsFreeVODCollection)("vods", "id", id)
    End Function

    Public Function GetFreeVODBandwith(ByVal id As Integer) As clsFreeVODBandwithCollection
        Return AskNew(Of clsFreeVODBandwithCollection)("vodbandwidths", "id", id)
    End Function

    Public Function GetFreeVODPlaylist(ByVal id As Integer) As String
        Return AskText("vodplaylist", "id", id)
    End Function

    Public Function GetEvenplaylist(ByVal id As Integer, ByVal ban As Integer) As String
        Return AskText("eventplaylist", "id", id, "ban", ban)
    End Function
End Class
